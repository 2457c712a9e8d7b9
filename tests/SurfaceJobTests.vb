Imports SurfaceComponents.SurfaceComponents

''' <summary>The surface jobs, each run through its component's solve as the editor runs it, and the rules they rest on.</summary>
Public Class SurfaceJobTests

  ''' <summary>
  ''' Short helper for building points inline in the tests.
  ''' </summary>
  Private Shared Function P(ByVal x As Double, ByVal y As Double, ByVal z As Double) As On3dPoint
    Return New On3dPoint(x, y, z)
  End Function

  ''' <summary>A polyline through points given as x, y, z triples.</summary>
  Private Shared Function Poly(ByVal ParamArray xyz As Double()) As OnCurve
    ' Reads xyz three values at a time, so its length must be a multiple of three, or the index
    ' runs past the end.
    Dim pts As New List(Of On3dPoint)
    For i As Integer = 0 To xyz.Length - 1 Step 3
      pts.Add(P(xyz(i), xyz(i + 1), xyz(i + 2)))
    Next
    Return New OnCurve(pts)
  End Function

  Private Shared Function Square(ByVal x0 As Double, ByVal y0 As Double, ByVal z As Double, ByVal s As Double) As OnCurve
    ' Five points, the last repeating the first, so the square is a closed outline of side s at
    ' height z, with its corner at (x0, y0).
    Return Poly(x0, y0, z, x0 + s, y0, z, x0 + s, y0 + s, z, x0, y0 + s, z, x0, y0, z)
  End Function

  Private Shared Function Circle(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double) As OnCurve
    ' The circle's plane has normal +z, so it lies flat at height z.
    Return New OnArcCurve(New OnCircle(New OnPlane(P(x, y, z), New On3dVector(0, 0, 1)), r))
  End Function

  Private Shared Function Box(ByVal s As Double) As OnBrep
    Return New GH_Box(P(0, 0, 0), P(s, s, s)).BrepForm()
  End Function

  Private Shared Function PlaneSrf(ByVal z As Double, ByVal x0 As Double, ByVal x1 As Double) As OnBrep
    Dim s As New OnPlaneSurface(New OnPlane(P(0, 0, z), New On3dVector(0, 0, 1)))
    ' Both directions get the same interval, so the result is a square from x0 to x1 in x and y at
    ' height z, e.g. PlaneSrf(0, 0, 10) spans 0 to 10 in both.
    s.SetExtents(0, New OnInterval(x0, x1)) : s.SetExtents(1, New OnInterval(x0, x1))
    Return s.BrepForm()
  End Function

  Private Shared Function Planar(ByVal c As OnCurve) As OnBrep
    Dim b As OnBrep() = Nothing
    ' Only the first brep made from the curve is returned; if the call makes none, indexing b
    ' fails.
    RhUtil.RhinoMakePlanarBreps({c}, b)
    Return b(0)
  End Function

  Private Shared Function Out(ByVal c As GH_Component, Optional ByVal k As Integer = 0) As List(Of IGH_Goo)
    ' Output k's volatile data, filled by the last solve.
    Return c.Params.Output(k).VolatileData
  End Function

  ''' <summary>The brep of a surface or brep goo (output k, item i).</summary>
  Private Shared Function BrepOut(ByVal c As GH_Component, Optional ByVal i As Integer = 0, Optional ByVal k As Integer = 0) As OnBrep
    Dim g As IGH_Goo = Out(c, k)(i)
    If TypeOf g Is GH_Surface Then Return CType(g, GH_Surface).BRep
    ' Any goo that is not a surface must be a brep, or the cast throws.
    Return CType(g, GH_Brep).BRep
  End Function

  Private Shared Function Errors(ByVal c As GH_Component) As String
    ' Joins all error messages with "|", so the result is the empty string when the component
    ' raised none.
    Return String.Join("|", c.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Function

  ''' <summary>The z of the first face's normal at its middle, as the face is turned.</summary>
  Private Shared Function NormalZ(ByVal b As OnBrep) As Double
    Dim f As OnBrepFace = b.m_F(0)
    ' Evaluates at the midpoint of both parameter domains; the sign is flipped for a reversed
    ' face, so the value follows the face's orientation, not the underlying surface's.
    Dim n As On3dVector = f.NormalAt(f.Domain(0).Mid(), f.Domain(1).Mid())
    Return If(f.m_bRev, -n.z, n.z)
  End Function

  Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double, Optional ByVal tol As Double = 0.001)
    ' Default tolerance 0.001; tests with tessellated or approximate areas pass a wider one.
    Assert.True(Math.Abs(expected - actual) <= tol, String.Format("expected {0}, got {1}", expected, actual))
  End Sub

  Private Shared Sub BoxIs(ByVal b As OnBrep, ByVal lo As On3dPoint, ByVal hi As On3dPoint)
    Dim bb As OnBoundingBox = b.BoundingBox()
    ' Both bounding-box corners must lie within 0.001 of the expected ones; the box is printed
    ' when they do not.
    Assert.True(bb.m_min.DistanceTo(lo) < 0.001 AndAlso bb.m_max.DistanceTo(hi) < 0.001, bb.ToString())
  End Sub

  <Fact>
  Public Sub Corners_QuadOrTriangle()
    ' A 10 by 10 square gives area 100; with the fourth corner left as Nothing, the three
    ' remaining corners make a triangle of area 50.
    Near(100, BrepOut(Solver.Run(New Component_Corners(), P(0, 0, 0), P(10, 0, 0), P(10, 10, 0), P(0, 10, 0))).Area())
    Near(50, BrepOut(Solver.Run(New Component_Corners(), P(0, 0, 0), P(10, 0, 0), P(10, 10, 0), Nothing)).Area())
  End Sub

  <Fact>
  Public Sub PlanarSurfaces_OnePerOutlineHolesInside_OpenFails()
    ' A square and a circle that do not overlap give two surfaces, the first being the square with
    ' area 100.
    Dim c As GH_Component = Solver.Run(New Component_PlanarSurfaces(), New List(Of OnCurve) From {Square(0, 0, 0, 10), Circle(20, 0, 0, 5)})
    Assert.Equal(2, Out(c).Count)
    Near(100, BrepOut(c).Area())
    ' A 2 by 2 square inside the 10 by 10 one becomes a hole: one surface of area 100 − 4 = 96.
    c = Solver.Run(New Component_PlanarSurfaces(), New List(Of OnCurve) From {Square(0, 0, 0, 10), Square(4, 4, 0, 2)})
    Assert.Equal(1, Out(c).Count)
    Near(96, BrepOut(c).Area())
    ' Three points that do not close into an outline produce no surface, only the error.
    c = Solver.Run(New Component_PlanarSurfaces(), New List(Of OnCurve) From {Poly(0, 0, 0, 10, 0, 0, 10, 10, 0)})
    Assert.Empty(Out(c))
    Assert.Equal("Planar surface routine failed", Errors(c))
  End Sub

  <Fact>
  Public Sub PointGridSurface_UCountLaysRows()
    ' Nine points in rows of three with x varying fastest; only the middle point (5, 5) is raised
    ' to z = 2.
    Dim pts As New List(Of On3dPoint)
    For j As Integer = 0 To 2
      For i As Integer = 0 To 2
        pts.Add(P(i * 5, j * 5, If(i = 1 AndAlso j = 1, 2, 0)))
      Next
    Next
    Dim s As OnSurface = CType(Out(Solver.Run(New Component_PointGridSurface(), pts, 3, False))(0), GH_Surface).Surface
    Assert.Equal(3, s.PointCount(0)) : Assert.Equal(3, s.PointCount(1))
    ' With UCount 3, grid(1, 0) is the second point of the first row, (5, 0, 0), and grid(1, 1) is
    ' the raised middle point.
    Assert.Equal(P(5, 0, 0).ToString(), s.m_grid(1, 0).ToString())
    Assert.Equal(P(5, 5, 2).ToString(), s.m_grid(1, 1).ToString())
    ' Nine points do not fill rows of four, and the test expects no surface and a UCount error.
    Dim c As GH_Component = Solver.Run(New Component_PointGridSurface(), pts, 4, False)
    Assert.Empty(Out(c))
    Assert.StartsWith("The UCount value is not valid", Errors(c))
  End Sub

  <Fact>
  Public Sub BRepExplode_Box()
    Dim c As GH_Component = Solver.Run(New Component_BRepExplode(), Box(10))
    ' A box explodes into 6 faces, 12 edges and 8 vertices on outputs 0, 1 and 2.
    Assert.Equal(6, Out(c, 0).Count) : Assert.Equal(12, Out(c, 1).Count) : Assert.Equal(8, Out(c, 2).Count)
  End Sub

  <Fact>
  Public Sub Sweep2_BetweenRails_OpenClosedMismatchFails()
    ' Rails run along y at x = 0 and x = 10, the second rising to z = 5, and the section spans
    ' them at y = 0, so the result fills 0 to 10 in x and y and 0 to 5 in z.
    Dim c As GH_Component = Solver.Run(New Component_Sweep2Surface(), Poly(0, 0, 0, 0, 10, 0), Poly(10, 0, 0, 10, 10, 5), {Poly(0, 0, 0, 10, 0, 0)}, False)
    Dim b As OnBrep = BrepOut(c)
    BoxIs(b, P(0, 0, 0), P(10, 10, 5))
    ' An open rail paired with a closed square rail gives no output, only the error.
    c = Solver.Run(New Component_Sweep2Surface(), Poly(0, 0, 0, 0, 10, 0), Square(10, 0, 0, 10), {Poly(0, 0, 0, 10, 0, 0)}, False)
    Assert.Empty(Out(c))
    Assert.Equal("Rail curves must either both be open or closed", Errors(c))
  End Sub

  <Fact>
  Public Sub Sweep1_CircleAlongLine_IsTube()
    Dim c As GH_Component = Solver.Run(New Component_Sweep1Surface(), Poly(0, 0, 0, 0, 0, 10), {Circle(0, 0, 0, 2)}, True)
    Dim b As OnBrep = BrepOut(c)
    BoxIs(b, P(-2, -2, 0), P(2, 2, 10))
    ' Lateral area of a radius-2, height-10 tube is 2π·2·10 ≈ 125.7; a tolerance of 0.5 allows for
    ' the approximate result.
    Near(2 * Math.PI * 2 * 10, b.Area(), 0.5)
  End Sub

  <Fact>
  Public Sub Loft_ThroughCircles_OptionsChangeResult()
    Dim secs As OnCurve() = {Circle(0, 0, 0, 5), Circle(0, 0, 10, 3)}
    Dim c As GH_Component = Solver.Run(New Component_LoftSurface(), secs, New GH_LoftOptions())
    Assert.Single(Out(c))
    Dim b As OnBrep = BrepOut(c)
    ' Default options loft the two circles into one face, bounded by the larger radius 5 and the
    ' heights 0 and 10.
    BoxIs(b, P(-5, -5, 0), P(5, 5, 10))
    Assert.Equal(1, b.m_F.Count)
    Dim opt As GH_Component = Solver.Run(New Component_LoftOptions(), True, False, 10, 0.0, 2)
    ' The output of Component_LoftOptions is fed straight in as the loft's options input.
    b = BrepOut(Solver.Run(New Component_LoftSurface(), secs, Out(opt)(0)))
    Assert.True(b.m_F.Count > 1)
    ' Every edge has exactly two trims, so each edge is shared by two faces and the result has no
    ' naked edges.
    For Each e As OnBrepEdge In b.m_E
      Assert.Equal(2, e.m_ti.Count)
    Next
  End Sub

  <Fact>
  Public Sub LoftObsolete_SurfaceOrNothing()
    Dim c As GH_Component = Solver.Run(New Component_LoftSurface_OBSOLETE(), {Circle(0, 0, 0, 5), Circle(0, 0, 10, 3)}, False, False)
    Assert.IsType(Of GH_Surface)(Assert.Single(Out(c)))
    ' A single section cannot loft: the test expects an empty output with no warning and no error.
    c = Solver.Run(New Component_LoftSurface_OBSOLETE(), {Circle(0, 0, 0, 5)}, False, False)
    Assert.Empty(Out(c))
    Assert.Empty(c.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
    Assert.Equal("", Errors(c))
  End Sub

  <Fact>
  Public Sub LoftObsoleteAsWell_OneBrepPerFace()
    ' Two squares 10 apart loft into four sides, each sent as its own brep; the fourth side is 10
    ' by 10, so its area is 100.
    Dim c As GH_Component = Solver.Run(New Component_LoftSurface_OBSOLETE_ASWELL(), {Square(0, 0, 0, 10), Square(0, 0, 10, 10)}, New GH_LoftOptions())
    Assert.Equal(4, Out(c).Count)
    Near(100, BrepOut(c, 3).Area())
  End Sub

  <Fact>
  Public Sub Wireframe_EdgesPlusIsocurves()
    ' A radius of −1 gives only the box's 12 edges; 2 adds 2 curves in each of the 2 directions on
    ' each of the 6 faces: 12 + 24 = 36.
    Assert.Equal(12, Out(Solver.Run(New Component_BRepWireframe(), Box(10), -1)).Count)
    Assert.Equal(12 + 6 * 2 * 2, Out(Solver.Run(New Component_BRepWireframe(), Box(10), 2)).Count)
  End Sub

  <Fact>
  Public Sub BrepJoin_ExplodedBoxFacesCloseAgain()
    ' The six faces from exploding a box are joined back together.
    Dim faces As List(Of IGH_Goo) = Out(Solver.Run(New Component_BRepExplode(), Box(10)))
    Dim c As GH_Component = Solver.Run(New Component_BrepJoin(), faces)
    Assert.Single(Out(c, 0))
    Assert.True(CType(Out(c, 1)(0), GH_Boolean).Value)
    ' Joined back into one closed brep, the 10-unit box encloses 10³ = 1000.
    Near(1000, BrepOut(c).Volume())
  End Sub

  <Fact>
  Public Sub CopyTrims_CircleLoopOnTarget()
    ' A disk of radius 2 at z = 0 gives its trim to a 10 by 10 plane at z = 3.
    Dim c As GH_Component = Solver.Run(New Component_CopyTrims(), Planar(Circle(0, 0, 0, 2)), PlaneSrf(3, -5, 5))
    Dim b As OnBrep = BrepOut(c)
    Assert.True(b.m_F(0).m_loops.Count > 0)
    ' The copied trim keeps the disk's area π·2² ≈ 12.57 and sits on the target at z = 3.
    Near(4 * Math.PI, b.Area(), 0.05)
    Near(3, b.BoundingBox().m_min.z)
  End Sub

  <Fact>
  Public Sub ReTrim_CircleProjectedOnTarget()
    ' A disk of radius 2 centred at (1, 1) is projected onto the plane at z = 4, and the trimmed
    ' result keeps area 4π.
    Dim c As GH_Component = Solver.Run(New Component_ReTrim(), Planar(Circle(1, 1, 0, 2)), PlaneSrf(4, -5, 5))
    Dim b As OnBrep = BrepOut(c)
    Near(4, b.BoundingBox().m_min.z)
    Near(4 * Math.PI, b.Area(), 0.05)
  End Sub

  <Fact>
  Public Sub ExtrudeLinear_CurveGivesTube_SurfaceGivesSolid()
    Dim axis As New OnLine(P(0, 0, 0), P(0, 0, 10))
    ' Extruding the circle 10 along z gives an open tube spanning radius 2 and heights 0 to 10.
    Dim b As OnBrep = BrepOut(Solver.Run(New Component_ExtrudeLinear(), Circle(0, 0, 0, 2), New OnPlane(), axis, Nothing))
    BoxIs(b, P(-2, -2, 0), P(2, 2, 10))
    Assert.False(b.IsSolid())
    ' A 4 by 4 planar surface extruded 10 gives a closed solid with orientation 1 and volume
    ' 4·4·10 = 160.
    b = BrepOut(Solver.Run(New Component_ExtrudeLinear(), PlaneSrf(0, 0, 4), New OnPlane(), axis, Nothing))
    Assert.True(b.IsSolid())
    Assert.Equal(1, b.SolidOrientation())
    Near(160, b.Volume())
  End Sub

  <Fact>
  Public Sub ExtrudeToPoint_PyramidSidesAndSolid()
    Dim tip As On3dPoint = P(5, 5, 10)
    ' A curve outline gives only the four triangular sides, with no base.
    Dim b As OnBrep = BrepOut(Solver.Run(New Component_ExtrudeToPoint(), Square(0, 0, 0, 10), tip))
    Assert.Equal(4, b.m_F.Count)
    ' A planar surface adds its base, so the result is a solid pyramid of volume ⅓·100·10 ≈ 333.3.
    b = BrepOut(Solver.Run(New Component_ExtrudeToPoint(), Planar(Square(0, 0, 0, 10)), tip))
    Assert.True(b.IsSolid())
    Near(1000 / 3.0, b.Volume())
  End Sub

  <Fact>
  Public Sub FlipSurface_AloneFlips_SameGuideKeeps()
    Dim s As OnBrep = PlaneSrf(0, 0, 1)
    ' With no guide the surface is flipped: its +z normal turns down, and output 1 reports true.
    Dim c As GH_Component = Solver.Run(New Component_FlipSurface(), s, Nothing)
    Assert.True(NormalZ(BrepOut(c)) < 0)
    Assert.True(CType(Out(c, 1)(0), GH_Boolean).Value)
    ' With the surface itself as the guide, the normals already agree, so it is kept and output 1
    ' reports false.
    c = Solver.Run(New Component_FlipSurface(), s, s)
    Assert.True(NormalZ(BrepOut(c)) > 0)
    Assert.False(CType(Out(c, 1)(0), GH_Boolean).Value)
  End Sub

  <Fact>
  Public Sub OffsetSurface_AlongNormal_ZeroCopies()
    Dim c As GH_Component = Solver.Run(New Component_OffsetSurface(), PlaneSrf(0, 0, 10), 2.0, True)
    ' The plane at z = 0 with a +z normal, offset 2, lands at z = 2 with the same 10 by 10 extent.
    BoxIs(BrepOut(c), P(0, 0, 2), P(10, 10, 2))
    ' An offset of zero gives an unchanged copy at z = 0.
    c = Solver.Run(New Component_OffsetSurface(), PlaneSrf(0, 0, 10), 0.0, True)
    BoxIs(BrepOut(c), P(0, 0, 0), P(10, 10, 0))
  End Sub

  <Fact>
  Public Sub Pipe_CapsRadiusAndCapErrors()
    Dim line As OnCurve = Poly(0, 0, 0, 10, 0, 0)
    ' Cap type 1 closes the ends flat: a solid of volume π·1²·10 ≈ 31.4, within 0.2.
    Dim b As OnBrep = BrepOut(Solver.Run(New Component_PipeSurface(), line, 1.0, 1))
    Assert.True(b.IsSolid())
    Near(10 * Math.PI, b.Volume(), 0.2)
    b = BrepOut(Solver.Run(New Component_PipeSurface(), line, 1.0, 2))
    ' Cap type 2 still gives a solid, and its box reaching x = −1 and x = 11 shows the ends
    ' reaching one radius past the line's ends.
    BoxIs(b, P(-1, -1, -1), P(11, 1, 1))
    Assert.True(b.IsSolid())
    ' A zero radius gives no output, only the radius error.
    Dim c As GH_Component = Solver.Run(New Component_PipeSurface(), line, 0.0, 1)
    Assert.Empty(Out(c))
    Assert.Equal("Invalid radius value", Errors(c))
    c = Solver.Run(New Component_PipeSurface(), line, 1.0, 5)
    ' An unknown cap type gives an error, yet a pipe is still produced, left open.
    Assert.StartsWith("Invalid cap type", Errors(c))
    Assert.False(BrepOut(c).IsSolid())
  End Sub

  <Fact>
  Public Sub PipeObsolete_OpenPipe()
    ' The obsolete pipe is open and stops at the line's ends, so its box spans only 0 to 10 in x.
    Dim b As OnBrep = BrepOut(Solver.Run(New Component_PipeSurface_OBSOLETE(), Poly(0, 0, 0, 10, 0, 0), 1.0))
    Assert.False(b.IsSolid())
    BoxIs(b, P(0, -1, -1), P(10, 1, 1))
  End Sub

  <Fact>
  Public Sub Revolve_Cylinder_ObsoleteAddsError()
    ' A line at x = 5 from z = 0 to 10, revolved about the z axis through 0 to about 2π, makes a
    ' cylinder of area 2π·5·10 ≈ 314.
    Dim args As Object() = {Poly(5, 0, 0, 5, 0, 10), New OnLine(P(0, 0, 0), P(0, 0, 1)), New OnInterval(0, 6.283185)}
    Dim c As GH_Component = Solver.Run(New Component_RevSurface(), args)
    Near(314, BrepOut(c).Area(), 1)
    Assert.Equal(1, BrepOut(c).m_F.Count)
    ' The obsolete component gets the same arguments and adds an error, yet still gives the same
    ' cylinder.
    c = Solver.Run(New Component_RevSurface_OBSOLETE(), args)
    Assert.NotEmpty(Errors(c))
    Near(314, BrepOut(c).Area(), 1)
  End Sub

  <Fact>
  Public Sub RailRevolve_FollowsRail_ScaleMeetsRadius()
    Dim axis As New OnLine(P(0, 0, 0), P(0, 0, 1))
    Dim rail As OnCurve = Circle(0, 0, 0, 8)
    ' The profile runs from (2, 0, 10) to (4, 0, 0); without scaling, following the radius-8 rail
    ' keeps it within radius 4.
    Dim b As OnBrep = BrepOut(Solver.Run(New Component_RevRailSurface(), Poly(2, 0, 10, 4, 0, 0), rail, axis, False))
    BoxIs(b, P(-4, -4, 0), P(4, 4, 10))
    ' With scaling on, the profile is stretched so that its far end reaches the rail's radius of
    ' 8.
    b = BrepOut(Solver.Run(New Component_RevRailSurface(), Poly(2, 0, 10, 4, 0, 0), rail, axis, True))
    BoxIs(b, P(-8, -8, 0), P(8, 8, 10))
    ' The obsolete version with scaling adds an error, yet gives the same box as the scaled
    ' result.
    Dim c As GH_Component = Solver.Run(New Component_RevRailSurface_OBSOLETE(), Poly(2, 0, 10, 4, 0, 0), rail, axis, True)
    Assert.NotEmpty(Errors(c))
    BoxIs(BrepOut(c), P(-8, -8, 0), P(8, 8, 10))
  End Sub

  <Fact>
  Public Sub SubSurface_PieceOrZeroDomainError()
    ' The plane's parameters match x and y here, so the interval 2–4 by 3–8 gives the piece
    ' spanning x 2 to 4 and y 3 to 8.
    Dim c As GH_Component = Solver.Run(New Component_SubSurface(), PlaneSrf(0, 0, 10), New GH_Interval2D(New OnInterval(2, 4), New OnInterval(3, 8)))
    BoxIs(BrepOut(c), P(2, 3, 0), P(4, 8, 0))
    ' A u interval of 12 to 15 lies outside the surface's 0 to 10, so no piece is made and the
    ' test expects the subsurface error.
    c = Solver.Run(New Component_SubSurface(), PlaneSrf(0, 0, 10), New GH_Interval2D(New OnInterval(12, 15), New OnInterval(0, 1)))
    Assert.Empty(Out(c))
    Assert.StartsWith("Subsurface is invalid", Errors(c))
  End Sub

  <Fact>
  Public Sub CurveCPCP_Simple_FindsClosestPair()
    Dim tA, tB, d As Double, pings As Integer
    ' Open A starts from its end nearer B and walks to the skew lines' closest pair.
    Assert.True(Component_Sweep1Surface.CurveCPCP_Simple(Poly(0, 0, 0, 10, 0, 0), Poly(5, -5, 3, 5, 5, 3), tA, tB, d, pings))
    ' The closest pair is (5, 0, 0) on A and (5, 0, 3) on B, midway along each segment and 3
    ' apart.
    Near(0.5, tA) : Near(0.5, tB) : Near(3, d)
    Assert.True(pings > 0)
    ' A closed A starts from its start only (an open one would take its equally near end).
    Component_Sweep1Surface.CurveCPCP_Simple(Square(0, 0, 0, 10), Poly(-5, 0, 0, 0, -5, 0), tA, tB, d, pings)
    ' The square's start corner (0, 0, 0) is closest to the line x + y = −5 at distance 5/√2 =
    ' √12.5.
    Near(0, tA) : Near(Math.Sqrt(12.5), d)
  End Sub

  <Fact>
  Public Sub Loft_AdjustSeams_ReversesAndRotatesSections()
    ' The second circle runs the other way and starts a quarter turn round: adjusted, the loft is an untwisted frustum.
    Dim top As OnCurve = Circle(0, 0, 10, 3)
    ' Reversing the top circle and moving its seam a quarter turn leaves it unlike the bottom
    ' circle in both direction and start point.
    top.Reverse()
    top.ChangeClosedCurveSeam(top.Domain().ParameterAt(0.25))
    Dim opt As New GH_LoftOptions()
    opt.AdjustSeams = True
    ' Frustum side area is π(r1 + r2)·slant = π·8·√(10² + 2²) = π·8·√104 ≈ 256.3.
    Dim frustum As Double = Math.PI * 8 * Math.Sqrt(104)
    Near(frustum, BrepOut(Solver.Run(New Component_LoftSurface(), {Circle(0, 0, 0, 5), top}, opt)).Area(), 2)
    opt.AdjustSeams = False
    ' Without adjusting seams the loft twists, and the test requires its area to differ from the
    ' frustum's by more than 20.
    Assert.True(Math.Abs(frustum - BrepOut(Solver.Run(New Component_LoftSurface(), {Circle(0, 0, 0, 5), top}, opt)).Area()) > 20)
  End Sub

  ''' <summary>Reaches the stored fields that Read can set past the setters' clamps.</summary>
  Private Class RawLoftOptions
    Inherits GH_LoftOptions
    ''' <summary>
    ''' Assigns the stored fields directly, so values such as a rebuild count of 1 or a negative
    ''' refit get past the clamps the property setters apply.
    ''' </summary>
    Public Sub New(ByVal simp As IArgsRhinoLoft.eLoftSimplify, ByVal rebuild As Integer, ByVal refit As Double)
      m_simp = simp : m_rebuild = rebuild : m_refit = refit
    End Sub
  End Class

  <Fact>
  Public Sub LoftOptions_IsValidAndApplyArguments()
    ' A rebuild count of 1 is invalid with the rebuild method, yet accepted with refit, so the
    ' count is checked only for rebuild; a negative refit tolerance is invalid.
    Assert.False(New RawLoftOptions(IArgsRhinoLoft.eLoftSimplify.Rebuild, 1, 0.01).IsValid)
    Assert.True(New RawLoftOptions(IArgsRhinoLoft.eLoftSimplify.Refit, 1, 0.01).IsValid)
    Assert.False(New RawLoftOptions(IArgsRhinoLoft.eLoftSimplify.Refit, 10, -1).IsValid)
    Dim args As New MArgsRhinoLoft()
    ' With the refit method but a zero tolerance, the test expects a simplify method of 0 in the
    ' arguments.
    Call New RawLoftOptions(IArgsRhinoLoft.eLoftSimplify.Refit, 10, 0).ApplyArguments(args)
    Assert.Equal(0, args.m_simplify_method)
    Dim o As New GH_LoftOptions()
    o.ClosedLoft = True : o.LoftType = IArgsRhinoLoft.eLoftType.Tight
    o.LoftFit = IArgsRhinoLoft.eLoftSimplify.Rebuild : o.RebuildCount = 7
    ' The same args object is reused, so these values must overwrite what the earlier call wrote.
    o.ApplyArguments(args)
    Assert.True(args.m_bClosed)
    Assert.Equal(CInt(IArgsRhinoLoft.eLoftType.Tight), args.m_loft_type)
    Assert.Equal(CInt(IArgsRhinoLoft.eLoftSimplify.Rebuild), args.m_simplify_method)
    Assert.Equal(7, args.m_rebuild_point_count)
  End Sub

End Class
