Imports SurfaceComponents.SolidComponents

''' <summary>
''' The jobs of the "Intersections and booleans" table, each run through its component's solve as
''' the editor runs it, and the rules they rest on.
''' </summary>
Public Class IntersectJobTests

#Region "Inputs and outputs"
  Private Shared Function Box(ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double) As GH_Box
    Return New GH_Box(New On3dPoint(x0, y0, z0), New On3dPoint(x1, y1, z1))
  End Function

  ''' <summary>A closed square polyline in the world XY plane, counter-clockwise.</summary>
  Private Shared Function Square(ByVal x As Double, ByVal y As Double, ByVal s As Double) As OnCurve
    Return New OnCurve({New On3dPoint(x, y, 0), New On3dPoint(x + s, y, 0), New On3dPoint(x + s, y + s, 0), New On3dPoint(x, y + s, 0), New On3dPoint(x, y, 0)})
  End Function

  ''' <summary>
  ''' In these surfaces the extents are the domains, so on this world-XY plane a point's (u, v)
  ''' equals its (x, y), which is why the uv outputs below read like the points.
  ''' </summary>
  Private Shared Function PlaneSrf(ByVal size As Double) As OnPlaneSurface
    Dim s As New OnPlaneSurface(New OnPlane())
    s.SetExtents(0, New OnInterval(0, size))
    s.SetExtents(1, New OnInterval(0, size))
    Return s
  End Function

  Private Shared Function L(ByVal ParamArray items As Object()) As List(Of Object)
    Return New List(Of Object)(items)
  End Function

  Private Shared Function Pts(ByVal c As GH_Component, ByVal k As Integer) As List(Of String)
    Dim r As New List(Of String)
    For Each g As IGH_Goo In c.Params.Output(k).VolatileData
      r.Add(CType(g, GH_Point).Point.ToString())
    Next
    Return r
  End Function

  Private Shared Function Crvs(ByVal c As GH_Component, ByVal k As Integer) As List(Of OnCurve)
    Dim r As New List(Of OnCurve)
    For Each g As IGH_Goo In c.Params.Output(k).VolatileData
      r.Add(CType(g, GH_Curve).Curve)
    Next
    Return r
  End Function

  Private Shared Function Breps(ByVal c As GH_Component, ByVal k As Integer) As List(Of OnBrep)
    Dim r As New List(Of OnBrep)
    For Each g As IGH_Goo In c.Params.Output(k).VolatileData
      r.Add(CType(g, GH_Brep).BRep)
    Next
    Return r
  End Function

  ''' <summary>
  ''' Rounds to six places so that exact equality checks against lengths such as 30 or 60 survive
  ''' round-off.
  ''' </summary>
  Private Shared Function Len(ByVal c As IOnCurve) As Double
    Dim d As Double
    c.GetLength(d)
    Return Math.Round(d, 6)
  End Function

  Private Shared Function TotalLength(ByVal cs As IEnumerable(Of OnCurve)) As Double
    Dim d As Double = 0
    For Each c As OnCurve In cs
      d += Len(c)
    Next
    Return Math.Round(d, 6)
  End Function
#End Region

#Region "Curves, lines and surfaces through breps"
  <Fact>
  Public Sub BRepCurveIntersect_FindsBothWalls()
    Dim c = Solver.Run(New Component_BRepCurveIntersect(), Box(0, 0, 0, 10, 10, 10), New OnLineCurve(New On3dPoint(-5, 5, 5), New On3dPoint(15, 5, 5)))
    ' The line runs from x = -5 to 15 at y = z = 5, so it crosses the walls x = 0 and x = 10, and
    ' output 0 is expected to stay empty.
    Assert.Equal({"{0, 5, 5}", "{10, 5, 5}"}, Pts(c, 1))
    Assert.Empty(c.Params.Output(0).VolatileData)
  End Sub

  <Fact>
  Public Sub BRepLineIntersect_ExtendsTheLineThroughTheBox()
    Dim ln As New OnLine(New On3dPoint(2, 5, 5), New On3dPoint(3, 5, 5))
    ' The segment from x = 2 to 3 lies wholly inside the box, so both hits come from the infinite
    ' line; with the last input True only the x = 0 hit is expected.
    Assert.Equal({"{0, 5, 5}", "{10, 5, 5}"}, Pts(Solver.Run(New Component_BRepLineIntersect(), Box(0, 0, 0, 10, 10, 10), ln, False), 1))
    Assert.Equal({"{0, 5, 5}"}, Pts(Solver.Run(New Component_BRepLineIntersect(), Box(0, 0, 0, 10, 10, 10), ln, True), 1))
    Assert.Equal(2, Pts(Solver.Run(New Component_BRepLineIntersect_OBSOLETE(), Box(0, 0, 0, 10, 10, 10), ln), 1).Count)
  End Sub

  <Fact>
  Public Sub SurfaceCurveIntersect_GivesPointUvNormalParameterAndTangent()
    Dim crv As New OnCurve({New On3dPoint(2, 3, -1), New On3dPoint(2, 3, 1), New On3dPoint(4, 3, 1)})
    ' The curve crosses z = 0 at (2, 3, 0), halfway along the first of its two 2-unit legs and so
    ' a quarter of the whole curve, hence parameter 0.25; that leg runs along z, so the tangent is
    ' {0, 0, 1}, like the plane's normal.
    Dim c = Solver.Run(New Component_SurfaceCurveIntersect(), PlaneSrf(10), crv)
    Assert.Equal({"{2, 3, 0}"}, Pts(c, 1))
    Assert.Equal({"{2, 3, 0}"}, Pts(c, 2))
    Assert.Equal("{0, 0, 1}", CType(c.Params.Output(3).VolatileData(0), GH_Vector).Value.ToString())
    Assert.Equal(0.25, CType(c.Params.Output(4).VolatileData(0), GH_Number).Value, 6)
    Assert.Equal("{0, 0, 1}", CType(c.Params.Output(5).VolatileData(0), GH_Vector).Value.ToString())
    Dim old = Solver.Run(New Component_SurfaceCurveIntersect_OBSOLETE(), PlaneSrf(10), crv)
    Assert.Equal({"{2, 3, 0}"}, Pts(old, 1))
    Assert.Equal({"{2, 3, 0}"}, Pts(old, 2))
  End Sub

  <Fact>
  Public Sub SurfaceLineIntersect_HitsWhereTheInfiniteLineDoes_AndReportsAMiss()
    ' The line's points sit above the surface at z = 4 and 5, yet the hit at (6, 7, 0) shows the
    ' line is taken as infinite.
    Dim hit = Solver.Run(New Component_SurfaceLineIntersect(), PlaneSrf(10), New OnLine(New On3dPoint(6, 7, 4), New On3dPoint(6, 7, 5)), False)
    Assert.Equal({"{6, 7, 0}"}, Pts(hit, 1))
    Assert.Equal({"{6, 7, 0}"}, Pts(hit, 2))
    Assert.Equal({"{6, 7, 0}"}, Pts(Solver.Run(New Component_SurfaceLineIntersect_OBSOLETE(), PlaneSrf(10), New OnLine(New On3dPoint(6, 7, 4), New On3dPoint(6, 7, 5))), 1))
    ' This line runs along y at z = 5, parallel to the plane, so it has no hit to report.
    Dim miss = Solver.Run(New Component_SurfaceLineIntersect(), PlaneSrf(10), New OnLine(New On3dPoint(20, 0, 5), New On3dPoint(20, 1, 5)), False)
    Assert.Contains("Ray could not be projected.", miss.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub
#End Region

#Region "Brep against brep"
  <Fact>
  Public Sub BRepIntersection_OutlinesTheOverlap()
    Dim c = Solver.Run(New Component_BRepIntersection(), Box(0, 0, 0, 10, 10, 10), Box(5, 5, 5, 15, 15, 15))
    ' The overlap is the cube 5..10, and the two boundaries meet along six of its edges, a closed
    ' skew hexagon of 6 x 5 = 30.
    Dim cs = Crvs(c, 0)
    Assert.Single(cs)
    Assert.True(cs(0).IsClosed())
    Assert.Equal(30.0, Len(cs(0)))
  End Sub

  <Fact>
  Public Sub BRepSection_CutsOneClosedSquare()
    Dim c = Solver.Run(New Component_BRepSection(), Box(0, 0, 0, 10, 10, 10), New OnPlane(New On3dPoint(0, 0, 5), New On3dVector(0, 0, 1)))
    ' A plane at z = 5 cuts the 10 x 10 box in one square of perimeter 40 lying at z = 5.
    Dim cs = Crvs(c, 0)
    Assert.Single(cs)
    Assert.True(cs(0).IsClosed())
    Assert.Equal(40.0, Len(cs(0)))
    Assert.Equal(5.0, cs(0).BoundingBox().m_min.z, 6)
  End Sub
#End Region

#Region "Solid booleans"
  <Fact>
  Public Sub BooleanUnion_KeepsDisjointBoxesApart_AndSwallowsAnInnerBox()
    ' Boxes that don't touch stay two breps; a box wholly inside another leaves only the outer
    ' one, 10 cubed = 1000.
    Dim apart = Breps(Solver.Run(New Component_BooleanUnion(), L(Box(0, 0, 0, 1, 1, 1), Box(5, 5, 5, 6, 6, 6))), 0)
    Assert.Equal(2, apart.Count)
    Dim inner = Breps(Solver.Run(New Component_BooleanUnion(), L(Box(0, 0, 0, 10, 10, 10), Box(2, 2, 2, 4, 4, 4))), 0)
    Assert.Single(inner)
    Assert.True(inner(0).IsSolid())
    Assert.Equal(1000.0, inner(0).Volume(), 6)
  End Sub

  <Fact>
  Public Sub BooleanDifference_KeepsOuterFacesAndTheCutterFacesInside()
    ' The expected 516 over six faces is A's five faces that the cutter doesn't reach (5 x 100)
    ' plus the cutter's 4 x 4 bottom at z = 8 inside A; A's top, which the cutter crosses, and the
    ' cutter's walls, which cross it, are not counted.
    Dim r = Breps(Solver.Run(New Component_BooleanDifference(), L(Box(0, 0, 0, 10, 10, 10)), L(Box(3, 3, 8, 7, 7, 12))), 0)
    Dim faces As Integer = 0, area As Double = 0
    For Each b As OnBrep In r
      faces += b.m_F.Count : area += b.Area()
    Next
    Assert.Equal(6, faces)
    Assert.Equal(516.0, area, 6)
  End Sub

  <Fact>
  Public Sub BooleanIntersection_GivesTheInnerBox()
    ' A box intersected with one inside it gives the inner box, 2 cubed = 8, starting at {2, 2,
    ' 2}.
    Dim r = Breps(Solver.Run(New Component_BooleanIntersection(), L(Box(0, 0, 0, 10, 10, 10)), L(Box(2, 2, 2, 4, 4, 4))), 0)
    Assert.Single(r)
    Assert.Equal(8.0, r(0).Volume(), 6)
    Assert.Equal("{2, 2, 2}", r(0).BoundingBox().m_min.ToString())
  End Sub

  <Fact>
  Public Sub BooleanTrim_DropsTheCutFaceAndTheCutterFaces()
    ' Trimming drops A's top, which the cutter crosses, and every cutter face, leaving five open
    ' 10 x 10 faces with an area of 500.
    Dim r = Breps(Solver.Run(New Component_BooleanTrim(), Box(0, 0, 0, 10, 10, 10), L(Box(3, 3, 8, 7, 7, 12))), 0)
    Assert.Single(r)
    Assert.Equal(5, r(0).m_F.Count)
    Assert.False(r(0).IsSolid())
    Assert.Equal(500.0, r(0).Area(), 6)
  End Sub

  <Fact>
  Public Sub Booleans_RefuseAnOpenBrep()
    ' Removing one face leaves the box open, and the boolean is expected to refuse it with an
    ' error and no output.
    Dim open As OnBrep = Box(0, 0, 0, 10, 10, 10).BrepForm()
    open.m_F.RemoveAt(0)
    open.RebuildTopology()
    Dim c = Solver.Run(New Component_BooleanIntersection(), L(open), L(Box(2, 2, 2, 4, 4, 4)))
    Assert.Contains("Boolean Intersection operation failed", c.RuntimeMessages(GH_RuntimeMessageLevel.Error))
    Assert.Empty(c.Params.Output(0).VolatileData)
  End Sub

  <Fact>
  Public Sub CapPlanarHoles_ClosesAnOpenTube_AndFailsOnAClosedBox()
    Dim circle As New OnArcCurve(New OnCircle(New OnPlane(), 2))
    ' A radius-2 circle extruded 10 along z gives an open tube whose two planar circular ends get
    ' capped into a solid; a closed box has no hole to cap.
    Dim tube = Solver.Run(New SurfaceComponents.SurfaceComponents.Component_ExtrudeLinear(), circle, New OnPlane(), New OnLine(New On3dPoint(0, 0, 0), New On3dPoint(0, 0, 10)))
    Dim capped = Breps(Solver.Run(New Component_CapPlanarHoles(), tube.Params.Output(0).VolatileData(0)), 0)
    Assert.Single(capped)
    Assert.True(capped(0).IsSolid())
    Dim c = Solver.Run(New Component_CapPlanarHoles(), Box(0, 0, 0, 10, 10, 10))
    Assert.Contains("Capping algorithm failed to return a result", c.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub
#End Region

#Region "Planar regions"
  <Fact>
  Public Sub CurveBooleanUnion_GivesOneOutline()
    ' Each square has a perimeter of 40, and the 5 x 5 overlap's perimeter of 20 is lost: 40 + 40
    ' - 20 = 60.
    Dim r = Crvs(Solver.Run(New Component_CurveBooleanUnion(), L(Square(0, 0, 10), Square(5, 5, 10)), Nothing), 0)
    Assert.Single(r)
    Assert.True(r(0).IsClosed())
    Assert.Equal(60.0, Len(r(0)))
  End Sub

  <Fact>
  Public Sub CurveBooleanDifference_GivesOutlineAndHole()
    ' The 3 x 3 square lies wholly inside, so the result is the outline, 40, plus a hole, 12,
    ' making 52.
    Dim r = Crvs(Solver.Run(New Component_CurveBooleanDifference(), L(Square(0, 0, 10)), L(Square(2, 2, 3)), Nothing), 0)
    Assert.Equal(2, r.Count)
    Assert.Equal(52.0, TotalLength(r))
    Assert.True(r(0).IsClosed() AndAlso r(1).IsClosed())
  End Sub

  <Fact>
  Public Sub CurveBooleanIntersection_GivesTheOverlapSquare()
    Dim r = Crvs(Solver.Run(New Component_CurveBooleanIntersection(), L(Square(0, 0, 10)), L(Square(5, 5, 10)), Nothing), 0)
    Assert.Single(r)
    Assert.Equal(20.0, Len(r(0)))
    Assert.Equal("{5, 5, 0} - {10, 10, 0}", r(0).BoundingBox().ToString())
  End Sub

  <Fact>
  Public Sub RegionIntersection_FarFromTheOrigin_ComesBackInPlace()
    ' The same overlap, 5000 units out, must come back at 5005..5010, not moved toward the origin.
    Dim far = Solver.Run(New Component_CurveBooleanIntersection(), L(Square(5000, 5000, 10)), L(Square(5005, 5005, 10)), Nothing)
    Dim r = Crvs(far, 0)
    Assert.Single(r)
    Assert.Equal("{5005, 5005, 0} - {5010, 5010, 0}", r(0).BoundingBox().ToString())
  End Sub

  <Fact>
  Public Sub RegionAddition_GivesTheUnionOutline()
    Dim r = Crvs(Solver.Run(New Component_RegionAddition(), Square(0, 0, 10), Square(5, 5, 10)), 0)
    Assert.Single(r)
    Assert.True(r(0).IsClosed())
    Assert.Equal(60.0, Len(r(0)))
  End Sub
#End Region

#Region "Rules the region jobs rest on"
  <Fact>
  Public Sub CurveRegionTopology_SelectsSegmentsPerOperation()
    Dim t As New CurveRegionTopology(Square(0, 0, 10), Square(5, 5, 10))
    ' Each square has 10 of its boundary inside the other and 30 outside: addition keeps both
    ' outside parts, 60; subtraction keeps A's outside 30 and B's inside 10, 40; intersection
    ' keeps both inside parts, 20.
    Assert.Equal(60.0, TotalLength(t.Segments_Addition()))
    Assert.Equal(40.0, TotalLength(t.Segments_Subtraction()))
    Assert.Equal(20.0, TotalLength(t.Segments_Intersection()))
    Assert.Single(t.Region_Intersection())
  End Sub

  <Fact>
  Public Sub CurveRegionTopology_DropsAnEdgeSharedTheOtherWayFromTheUnion()
    ' Both squares run counter-clockwise, so along the shared side x = 10 A goes up and B goes
    ' down; the union drops that side from both, 40 + 40 - 20 = 60.
    Dim t As New CurveRegionTopology(Square(0, 0, 10), Square(10, 0, 10))
    Assert.Contains(TopologicalRelation.anti_coincident, t.TopologyA)
    Assert.Contains(TopologicalRelation.anti_coincident, t.TopologyB)
    Dim u As OnCurve() = t.Region_Addition()
    Assert.Single(u)
    Assert.Equal(60.0, Len(u(0)))
  End Sub

  <Fact>
  Public Sub CurveRegionTopology_DropsASplitOffTheDomainStartByRoundOff()
    ' B's edge runs through A's start corner, whose event lands a round-off away from A's domain start.
    Dim a As OnCurve = New OnCurve({New On3dPoint(1.7, 2.2, 0), New On3dPoint(10.2, 2.2, 0), New On3dPoint(10.2, 7.3, 0), New On3dPoint(1.7, 7.3, 0), New On3dPoint(1.7, 2.2, 0)})
    ' B's first edge has slope 6.8 / 8 = 0.85, so at x = 1.7 it is at y = 2.2, A's start corner,
    ' and its second edge crosses A's bottom at x = 9.2, so A is expected to split into exactly
    ' two segments.
    Dim b As OnCurve = New OnCurve({New On3dPoint(-2.3, -1.2, 0), New On3dPoint(5.7, 5.6, 0), New On3dPoint(12.7, -1.2, 0), New On3dPoint(-2.3, -1.2, 0)})
    Assert.Equal(2, New CurveRegionTopology(a, b).SegmentsA.Count)
  End Sub

  <Fact>
  Public Sub DuplicateBorders_KeepsOnlyNakedEdges()
    Dim a As New OnPlaneSurface(New OnPlane()), b As New OnPlaneSurface(New OnPlane())
    a.SetExtents(0, New OnInterval(0, 10)) : a.SetExtents(1, New OnInterval(0, 10))
    b.SetExtents(0, New OnInterval(10, 20)) : b.SetExtents(1, New OnInterval(0, 10))
    Dim two As OnBrep = RhUtil.RhinoJoinBreps(New IOnBrep() {a.BrepForm(), b.BrepForm()}, 0.01)
    ' Two 10 x 10 squares side by side share the edge x = 10, so joining them leaves 4 + 4 - 1 = 7
    ' edges.
    Assert.Equal(7, two.m_E.Count)
    ' Only the six naked edges remain, joined into the 20 x 10 outline with a perimeter of 60.
    Dim r = Component_CurveBooleanUnion.DuplicateBorders({two})
    Assert.Single(r)
    Assert.True(r(0).IsClosed())
    Assert.Equal(60.0, Len(r(0)))
  End Sub
#End Region

End Class
