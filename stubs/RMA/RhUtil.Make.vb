' Stand-in for the CAD system's SDK (RMA.Rhino.RhUtil): the calls that make curves, surfaces and
' breps, computed plainly on polylines and point grids.

Imports RMA.OpenNURBS

Namespace RMA.Rhino

  Partial Public Class RhUtil

    ''' <summary>A face ruled between A-B and C-C: a 2 x 2 grid whose far side collapses onto C.</summary>
    Public Shared Function RhinoCreate1FaceBrepFromPoints(ByVal points As IOn3dPoint()) As OnBrep
      If points Is Nothing OrElse points.Length < 3 Then Return Nothing
      Dim grid(1, 1) As On3dPoint
      grid(0, 0) = New On3dPoint(points(0)) : grid(1, 0) = New On3dPoint(points(1))
      grid(0, 1) = New On3dPoint(points(2)) : grid(1, 1) = New On3dPoint(points(2))
      Dim n As On3dVector = OnUtil.ON_CrossProduct(grid(1, 0) - grid(0, 0), grid(0, 1) - grid(0, 0))
      If n.Length() = 0 Then Return Nothing
      Return MakeBrep(New OnNurbsSurface(grid), Nothing)
    End Function

    ''' <summary>
    ''' One planar face per closed planar curve, on a plane surface over the curve's extents in its
    ''' fitted plane, trimmed by the curve. A curve inside another of the same plane becomes a hole
    ''' of it (one inside that again is a face of its own). Open or non-planar curves are skipped.
    ''' </summary>
    Public Shared Function RhinoMakePlanarBreps(ByVal curves As IOnCurve(), ByRef breps As OnBrep()) As Boolean
      breps = Nothing
      If curves Is Nothing Then Return False
      Dim tol As Double = RhinoApp().ActiveDoc().AbsoluteTolerance()
      Dim polys As New List(Of List(Of On3dPoint)), planes As New List(Of OnPlane), areas As New List(Of Double)
      For Each c As IOnCurve In curves
        If c Is Nothing OrElse c.m_pts.Count < 4 Then Continue For
        If c.PointAtStart().DistanceTo(c.PointAtEnd()) > tol Then Continue For
        Dim pts As New List(Of On3dPoint)(c.m_pts)
        pts.RemoveAt(pts.Count - 1)
        Dim pl As OnPlane = Nothing
        If Not IOnCurve.FitPlane(pts, pl, tol) Then Continue For
        Dim uv As List(Of On3dPoint) = ToPlane(pts, pl)
        Dim a As Double = Math.Abs(IOnBrepFace.SignedArea(uv))
        If a <= tol * tol Then Continue For
        polys.Add(pts) : planes.Add(pl) : areas.Add(a)
      Next
      ' Depth = how many curves of the same plane hold this one; the nearest holder is its parent.
      Dim n As Integer = polys.Count
      Dim depth(n - 1) As Integer, parent(n - 1) As Integer
      For j As Integer = 0 To n - 1
        parent(j) = -1
        For i As Integer = 0 To n - 1
          If i = j OrElse areas(i) <= areas(j) Then Continue For
          If OnUtil.ON_CrossProduct(planes(i).zaxis, planes(j).zaxis).Length() > 0.001 Then Continue For
          If Math.Abs((planes(j).origin - planes(i).origin) * planes(i).zaxis) > tol Then Continue For
          Dim loopI As List(Of On3dPoint) = ToPlane(polys(i), planes(i))
          Dim firstJ As On3dPoint = ToPlane({polys(j)(0)}, planes(i))(0)
          If Not IOnBrepFace.InPolygon(loopI, firstJ.x, firstJ.y) Then Continue For
          depth(j) += 1
          If parent(j) < 0 OrElse areas(i) < areas(parent(j)) Then parent(j) = i
        Next
      Next
      Dim result As New List(Of OnBrep)
      For i As Integer = 0 To n - 1
        If depth(i) Mod 2 = 1 Then Continue For
        Dim pl As OnPlane = planes(i)
        Dim outer As List(Of On3dPoint) = ToPlane(polys(i), pl)
        Dim bb As New OnBoundingBox(outer)
        Dim srf As New OnPlaneSurface(pl)
        srf.SetExtents(0, New OnInterval(bb.m_min.x, bb.m_max.x))
        srf.SetExtents(1, New OnInterval(bb.m_min.y, bb.m_max.y))
        Dim loops As New List(Of List(Of On3dPoint))
        loops.Add(ClosedLoop(outer, True))
        For j As Integer = 0 To n - 1
          If parent(j) = i AndAlso depth(j) = depth(i) + 1 Then loops.Add(ClosedLoop(ToPlane(polys(j), pl), False))
        Next
        result.Add(MakeBrep(srf, loops))
      Next
      If result.Count = 0 Then Return False
      breps = result.ToArray()
      Return True
    End Function

    ''' <summary>The points as a u x v grid: point i + j * uCount is grid point (i, j).</summary>
    Public Shared Function RhinoSrfPtGrid(ByVal point_count As Integer(), ByVal degree As Integer(), ByVal is_closed As Boolean(), ByVal points As On3dPointArray) As OnNurbsSurface
      Return PointGrid(point_count, points)
    End Function

    ''' <summary>The control points as a u x v grid, laid out as RhinoSrfPtGrid lays them.</summary>
    Public Shared Function RhinoSrfControlPtGrid(ByVal point_count As Integer(), ByVal degree As Integer(), ByVal points As On3dPointArray) As OnNurbsSurface
      Return PointGrid(point_count, points)
    End Function

    Private Shared Function PointGrid(ByVal point_count As Integer(), ByVal points As On3dPointArray) As OnNurbsSurface
      If point_count Is Nothing OrElse points Is Nothing OrElse point_count.Length < 2 Then Return Nothing
      Dim nu As Integer = point_count(0), nv As Integer = point_count(1)
      If nu < 2 OrElse nv < 2 OrElse nu * nv <> points.Count Then Return Nothing
      Dim grid(nu - 1, nv - 1) As On3dPoint
      For j As Integer = 0 To nv - 1
        For i As Integer = 0 To nu - 1
          grid(i, j) = New On3dPoint(points(i + j * nu))
        Next
      Next
      Return New OnNurbsSurface(grid)
    End Function

    ''' <summary>
    ''' Each section resampled to one point count (the rebuild count when Rebuild is chosen, else
    ''' at the union of the sections' normalised vertex parameters), one grid row per section, the
    ''' first row repeated at the end when closed.
    ''' </summary>
    Public Shared Function RhinoSdkLoftSurface(ByVal args As MArgsRhinoLoft, ByRef surfaces As OnNurbsSurface()) As Boolean
      If args Is Nothing OrElse args.m_loftcurves Is Nothing Then Return False
      Dim crvs As New List(Of IOnCurve)
      For Each lc As MRhinoLoftCurve In args.m_loftcurves
        If lc IsNot Nothing AndAlso lc.m_curve IsNot Nothing AndAlso lc.m_curve.m_pts.Count >= 2 Then crvs.Add(lc.m_curve)
      Next
      If crvs.Count < 2 Then Return False
      Dim ns As List(Of Double)
      If args.m_simplify_method = IArgsRhinoLoft.eLoftSimplify.Rebuild Then
        ns = Uniform(Math.Max(2, args.m_rebuild_point_count))
      Else
        ns = UnionParams(crvs)
      End If
      Dim rows As New List(Of List(Of On3dPoint))
      For Each c As IOnCurve In crvs
        rows.Add(SampleAt(c, ns))
      Next
      If args.m_bClosed Then rows.Add(rows(0))
      surfaces = {New OnNurbsSurface(GridOf(rows), crvs(0).Domain(), New OnInterval(0, rows.Count - 1))}
      Return True
    End Function

    ''' <summary>
    ''' The shapes moved along the rail with a rotation-minimising frame, one grid row per rail
    ''' point; several shapes blend by their rail parameters.
    ''' </summary>
    Public Shared Function RhinoSweep1(ByVal args As MArgsRhinoSweep1, ByRef breps As OnBrep()) As Boolean
      breps = Nothing
      If args Is Nothing OrElse args.m_rail_curve Is Nothing OrElse args.m_shape_curves Is Nothing Then Return False
      Dim rail As IOnCurve = args.m_rail_curve
      If Not rail.IsValid() Then Return False
      Dim shapes As New List(Of IOnCurve), tShape As New List(Of Double)
      For k As Integer = 0 To args.m_shape_curves.Length - 1
        Dim c As IOnCurve = args.m_shape_curves(k)
        If c Is Nothing OrElse c.m_pts.Count < 2 Then Continue For
        Dim t As Double
        If k < args.m_rail_params.Count Then t = args.m_rail_params(k) Else rail.GetClosestPoint(c.PointAtStart(), t)
        shapes.Add(c) : tShape.Add(t)
      Next
      If shapes.Count = 0 Then Return False

      ' Stations: the rail's points, with a frame (origin, x, y, tangent) carried by the rotation
      ' that takes each tangent onto the next.
      Dim st As New List(Of Double), org As New List(Of On3dPoint)
      For i As Integer = 0 To rail.m_pts.Count - 1
        If org.Count > 0 AndAlso org(org.Count - 1).DistanceTo(rail.m_pts(i)) <= 1.0E-12 Then Continue For
        st.Add(rail.m_t(i)) : org.Add(rail.m_pts(i))
      Next
      If org.Count < 2 Then Return False
      Dim closed As Boolean = rail.IsClosed()
      Dim tan As New List(Of On3dVector)
      For i As Integer = 0 To org.Count - 1
        Dim dPrev As On3dVector = Nothing, dNext As On3dVector = Nothing
        If i > 0 Then dPrev = Unit(org(i) - org(i - 1)) Else If closed Then dPrev = Unit(org(org.Count - 1) - org(org.Count - 2))
        If i < org.Count - 1 Then dNext = Unit(org(i + 1) - org(i)) Else If closed Then dNext = Unit(org(1) - org(0))
        Dim t As On3dVector
        If dPrev Is Nothing Then
          t = dNext
        ElseIf dNext Is Nothing Then
          t = dPrev
        Else
          t = dPrev + dNext
          If Not t.Unitize() Then t = dNext
        End If
        tan.Add(t)
      Next
      Dim xs As New List(Of On3dVector)
      xs.Add(New OnPlane(org(0), tan(0)).xaxis)
      For i As Integer = 1 To org.Count - 1
        Dim x As On3dVector = RotateVector(xs(i - 1), tan(i - 1), tan(i))
        x = x - tan(i) * (x * tan(i))
        x.Unitize()
        xs.Add(x)
      Next

      ' Each shape in the coordinates of the frame at its rail parameter (the nearest station's).
      Dim ns As List(Of Double) = UnionParams(shapes)
      Dim locals As New List(Of List(Of On3dVector))
      For k As Integer = 0 To shapes.Count - 1
        Dim i As Integer = NearestStation(st, tShape(k))
        Dim o As On3dPoint = rail.PointAt(tShape(k))
        Dim y As On3dVector = OnUtil.ON_CrossProduct(tan(i), xs(i))
        Dim loc As New List(Of On3dVector)
        For Each p As On3dPoint In SampleAt(shapes(k), ns)
          Dim d As On3dVector = p - o
          loc.Add(New On3dVector(d * xs(i), d * y, d * tan(i)))
        Next
        locals.Add(loc)
      Next
      Dim order As List(Of Integer) = SortedIndex(tShape)

      Dim rows As New List(Of List(Of On3dPoint))
      For i As Integer = 0 To org.Count - 1
        Dim y As On3dVector = OnUtil.ON_CrossProduct(tan(i), xs(i))
        Dim loc As List(Of On3dVector) = Blend(locals, tShape, order, st(i))
        Dim row As New List(Of On3dPoint)
        For Each l As On3dVector In loc
          row.Add(org(i) + xs(i) * l.x + y * l.y + tan(i) * l.z)
        Next
        rows.Add(row)
      Next
      If closed Then rows(rows.Count - 1) = rows(0)
      Dim srf As New OnNurbsSurface(GridOf(rows), shapes(0).Domain(), New OnInterval(st(0), st(st.Count - 1)))
      breps = {MakeBrep(srf, Nothing)}
      Return True
    End Function

    ''' <summary>
    ''' Both rails sampled at the same normalised parameters; at each station each section is mapped
    ''' by the similarity that takes its two rail points onto the station's, and several sections
    ''' blend by where they sit along the rails.
    ''' </summary>
    Public Shared Function RhinoSweep2(ByVal args As MArgsRhinoSweep2, ByRef breps As OnBrep()) As Boolean
      breps = Nothing
      If args Is Nothing OrElse args.m_shape_curves Is Nothing OrElse args.m_rail_curves Is Nothing Then Return False
      Dim r1 As IOnCurve = args.m_rail_curves(0), r2 As IOnCurve = args.m_rail_curves(1)
      If r1 Is Nothing OrElse r2 Is Nothing OrElse Not r1.IsValid() OrElse Not r2.IsValid() Then Return False
      Dim d1 As OnInterval = r1.Domain(), d2 As OnInterval = r2.Domain()
      Dim shapes As New List(Of IOnCurve), a As New List(Of On3dPoint), b As New List(Of On3dPoint), w As New List(Of Double)
      For k As Integer = 0 To args.m_shape_curves.Length - 1
        Dim c As IOnCurve = args.m_shape_curves(k)
        If c Is Nothing OrElse c.m_pts.Count < 2 Then Continue For
        Dim t1, t2 As Double
        If k < args.m_rail_params(0).Count Then t1 = args.m_rail_params(0)(k) Else r1.GetClosestPoint(c.PointAtStart(), t1)
        If k < args.m_rail_params(1).Count Then t2 = args.m_rail_params(1)(k) Else r2.GetClosestPoint(c.PointAtEnd(), t2)
        shapes.Add(c) : a.Add(r1.PointAt(t1)) : b.Add(r2.PointAt(t2))
        w.Add(0.5 * (d1.NormalizedParameterAt(t1) + d2.NormalizedParameterAt(t2)))
      Next
      If shapes.Count = 0 Then Return False
      Dim ns As List(Of Double) = UnionParams(shapes)
      Dim samples As New List(Of List(Of On3dPoint))
      For Each c As IOnCurve In shapes
        samples.Add(SampleAt(c, ns))
      Next
      Dim order As List(Of Integer) = SortedIndex(w)
      Dim stations As List(Of Double) = UnionParams({r1, r2})
      Dim rows As New List(Of List(Of On3dPoint))
      For Each s As Double In stations
        Dim p As On3dPoint = r1.PointAt(d1.ParameterAt(s)), q As On3dPoint = r2.PointAt(d2.ParameterAt(s))
        Dim mapped As New List(Of List(Of On3dVector))
        For k As Integer = 0 To shapes.Count - 1
          Dim m As New List(Of On3dVector)
          For Each x As On3dPoint In samples(k)
            m.Add(Similarity(x, a(k), b(k), p, q) - New On3dPoint(0, 0, 0))
          Next
          mapped.Add(m)
        Next
        Dim row As New List(Of On3dPoint)
        For Each v As On3dVector In Blend(mapped, w, order, s)
          row.Add(New On3dPoint(v.x, v.y, v.z))
        Next
        rows.Add(row)
      Next
      Dim srf As New OnNurbsSurface(GridOf(rows), shapes(0).Domain(), New OnInterval(0, 1))
      breps = {MakeBrep(srf, Nothing)}
      Return True
    End Function

    ''' <summary>The curve's points rotated about the axis (right-hand rule about from->to) over the angle interval, in steps of at most 5 degrees.</summary>
    Public Shared Function RhinoRevolve(ByVal curve As IOnCurve, ByVal axis As IOnLine, ByVal angle As OnInterval) As OnSurface
      If curve Is Nothing OrElse axis Is Nothing OrElse angle Is Nothing Then Return Nothing
      If curve.m_pts.Count < 2 OrElse axis.Length() = 0 OrElse angle.Length() = 0 Then Return Nothing
      Dim a0 As Double = angle.m_t(0), a1 As Double = angle.m_t(1)
      Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Abs(a1 - a0) / (5 * Math.PI / 180) - 1.0E-09)))
      Dim rows As New List(Of List(Of On3dPoint))
      For j As Integer = 0 To n
        Dim r As OnXform = OnXform.Rotation(a0 + (a1 - a0) * j / n, axis.Direction(), axis.from)
        Dim row As New List(Of On3dPoint)
        For Each p As On3dPoint In curve.m_pts
          row.Add(r.Apply(p))
        Next
        rows.Add(row)
      Next
      Return New OnNurbsSurface(GridOf(rows), curve.Domain(), New OnInterval(a0, a1))
    End Function

    ''' <summary>
    ''' The profile rotated about the axis to each rail point's angle (measured from the profile's
    ''' end); with scale_height it is also scaled away from the axis so that its end meets the rail
    ''' point's radius. Fills the given surface.
    ''' </summary>
    Public Shared Function RhinoRailRevolve(ByVal profile As IOnCurve, ByVal rail As IOnCurve, ByVal axis As IOnLine, ByVal scale_height As Boolean, ByVal surface As OnNurbsSurface) As Boolean
      If profile Is Nothing OrElse rail Is Nothing OrElse axis Is Nothing OrElse surface Is Nothing Then Return False
      If profile.m_pts.Count < 2 OrElse rail.m_pts.Count < 2 OrElse axis.Length() = 0 Then Return False
      Dim o As On3dPoint = axis.from, z As On3dVector = axis.Tangent()
      Dim re As On3dVector = Radial(profile.PointAtEnd(), o, z)
      Dim rEnd As Double = re.Length()
      If rEnd <= 1.0E-12 Then Return False
      Dim x As On3dVector = re * (1 / rEnd), y As On3dVector = OnUtil.ON_CrossProduct(z, x)
      Dim rows As New List(Of List(Of On3dPoint))
      Dim prev As Double = 0
      For j As Integer = 0 To rail.m_pts.Count - 1
        Dim rq As On3dVector = Radial(rail.m_pts(j), o, z)
        Dim ang As Double = Math.Atan2(rq * y, rq * x)
        If j > 0 Then
          While ang - prev > Math.PI : ang -= 2 * Math.PI : End While
          While ang - prev < -Math.PI : ang += 2 * Math.PI : End While
        End If
        prev = ang
        Dim f As Double = If(scale_height AndAlso rq.Length() > 1.0E-12, rq.Length() / rEnd, 1.0)
        Dim r As OnXform = OnXform.Rotation(ang, z, o)
        Dim row As New List(Of On3dPoint)
        For Each p As On3dPoint In profile.m_pts
          Dim h As Double = (p - o) * z
          row.Add(r.Apply(o + z * h + Radial(p, o, z) * f))
        Next
        rows.Add(row)
      Next
      surface.SetGrid(GridOf(rows), profile.Domain(), rail.Domain())
      Return True
    End Function

    ''' <summary>A ruled grid from the curve's points to the tip.</summary>
    Public Shared Function RhinoExtrudeCurveToPoint(ByVal curve As IOnCurve, ByVal tip As IOn3dPoint) As OnSurface
      If curve Is Nothing OrElse tip Is Nothing OrElse Not curve.IsValid() Then Return Nothing
      Dim rows As New List(Of List(Of On3dPoint))
      rows.Add(New List(Of On3dPoint)(curve.m_pts))
      Dim top As New List(Of On3dPoint)
      For Each p As On3dPoint In curve.m_pts
        top.Add(New On3dPoint(tip))
      Next
      rows.Add(top)
      Return New OnNurbsSurface(GridOf(rows), curve.Domain(), New OnInterval(0, 1))
    End Function

    ''' <summary>The face's boundary loops pulled onto the new surface by closest point, as its loops there.</summary>
    Public Shared Function RhinoRetrimSurface(ByVal face As IOnBrepFace, ByVal surface As IOnSurface) As OnBrep
      If face Is Nothing OrElse surface Is Nothing OrElse Not surface.IsValid() Then Return Nothing
      Dim src As OnSurface = face.SurfaceOf()
      Dim loops As List(Of List(Of On3dPoint)) = FaceLoops(face)
      Dim pulled As New List(Of List(Of On3dPoint))
      For Each lp As List(Of On3dPoint) In loops
        Dim q As New List(Of On3dPoint)
        For Each uv As On3dPoint In lp
          Dim u, v As Double
          If Not surface.GetClosestPoint(src.PointAt(uv.x, uv.y), u, v) Then Return Nothing
          q.Add(New On3dPoint(u, v, 0))
        Next
        If Math.Abs(IOnBrepFace.SignedArea(q)) <= 1.0E-12 Then
          If pulled.Count = 0 Then Return Nothing
          Continue For
        End If
        pulled.Add(q)
      Next
      Dim b As New OnBrep()
      Dim f As OnBrepFace = b.NewFace(b.AddSurface(surface.DuplicateSurface()), pulled)
      f.m_bRev = face.m_bRev
      b.RebuildTopology(RhinoApp().ActiveDoc().AbsoluteTolerance())
      Return b
    End Function

    ''' <summary>
    ''' Naked edges chained into closed loops; each planar loop capped with a planar face; all
    ''' joined. Nothing when no hole was capped.
    ''' </summary>
    Public Shared Function RhinoBrepCapPlanarHoles(ByVal brep As IOnBrep, ByVal tolerance As Double) As OnBrep
      If brep Is Nothing Then Return Nothing
      Dim naked As New List(Of IOnCurve)
      For Each e As OnBrepEdge In brep.m_E
        If e.m_ti.Count = 1 Then naked.Add(e)
      Next
      If naked.Count = 0 Then Return Nothing
      Dim loops As OnCurve() = Nothing
      If Not RhinoMergeCurves(naked.ToArray(), loops, tolerance) Then Return Nothing
      Dim parts As New List(Of IOnBrep)
      parts.Add(brep)
      For Each lp As OnCurve In loops
        Dim caps As OnBrep() = Nothing
        If RhinoMakePlanarBreps({lp}, caps) Then parts.AddRange(caps)
      Next
      If parts.Count = 1 Then Return Nothing
      Return RhinoJoinBreps(parts.ToArray(), tolerance)
    End Function

    ''' <summary>
    ''' The faces put together, coincident edges merged within the tolerance; one brep per connected
    ''' group of faces. Closed results have their faces turned outward.
    ''' </summary>
    Public Shared Function RhinoJoinBreps(ByVal breps As IOnBrep(), ByRef joined As OnBrep(), ByVal tolerance As Double) As Boolean
      joined = Nothing
      Dim all As OnBrep = MergeFaces(breps, tolerance)
      If all Is Nothing Then Return False
      ' Groups of faces connected through shared edges.
      Dim group(all.m_F.Count - 1) As Integer
      For i As Integer = 0 To group.Length - 1
        group(i) = i
      Next
      For Each e As OnBrepEdge In all.m_E
        For k As Integer = 1 To e.m_ti.Count - 1
          Dim g0 As Integer = Root(group, all.m_T(e.m_ti(0)).m_fi), g1 As Integer = Root(group, all.m_T(e.m_ti(k)).m_fi)
          If g0 <> g1 Then group(Math.Max(g0, g1)) = Math.Min(g0, g1)
        Next
      Next
      Dim result As New List(Of OnBrep)
      Dim roots As New List(Of Integer)
      For i As Integer = 0 To group.Length - 1
        Dim r As Integer = Root(group, i)
        If Not roots.Contains(r) Then roots.Add(r)
      Next
      If roots.Count = 1 Then
        result.Add(all)
      Else
        For Each r As Integer In roots
          Dim part As New OnBrep()
          For i As Integer = 0 To all.m_F.Count - 1
            If Root(group, i) = r Then part.AddFaceCopy(all.m_F(i))
          Next
          part.RebuildTopology(tolerance)
          result.Add(part)
        Next
      End If
      For Each b As OnBrep In result
        OrientOutward(b)
      Next
      joined = result.ToArray()
      Return True
    End Function

    ''' <summary>All faces joined into one brep; closed results have their faces turned outward.</summary>
    Public Shared Function RhinoJoinBreps(ByVal breps As IOnBrep(), ByVal tolerance As Double) As OnBrep
      Dim all As OnBrep = MergeFaces(breps, tolerance)
      If all Is Nothing Then Return Nothing
      OrientOutward(all)
      Return all
    End Function

    ''' <summary>The faces put together into one brep, coincident edges merged within the tolerance.</summary>
    Public Shared Function RhinoMergeBreps(ByVal breps As IOnBrep(), ByVal tolerance As Double, ByRef merged As OnBrep) As Boolean
      Dim all As OnBrep = MergeFaces(breps, tolerance)
      If all Is Nothing Then Return False
      merged = all
      Return True
    End Function

    ''' <summary>
    ''' Curves chained end to end, reversed as needed, where their ends meet within the tolerance
    ''' (default: the document's absolute tolerance). A chain whose ends meet is closed.
    ''' </summary>
    Public Shared Function RhinoMergeCurves(ByVal curves As IOnCurve(), ByRef merged As OnCurve(), Optional ByVal tolerance As Double = -1.0) As Boolean
      merged = Nothing
      If curves Is Nothing Then Return False
      If tolerance <= 0 Then tolerance = RhinoApp().ActiveDoc().AbsoluteTolerance()
      Dim pool As New List(Of List(Of On3dPoint))
      For Each c As IOnCurve In curves
        If c IsNot Nothing AndAlso c.m_pts.Count >= 2 Then pool.Add(New List(Of On3dPoint)(c.m_pts))
      Next
      If pool.Count = 0 Then Return False
      Dim result As New List(Of OnCurve)
      While pool.Count > 0
        Dim chain As List(Of On3dPoint) = pool(0)
        pool.RemoveAt(0)
        Dim grown As Boolean = True
        While grown AndAlso Not (chain.Count > 2 AndAlso chain(0).DistanceTo(chain(chain.Count - 1)) <= tolerance)
          grown = False
          For k As Integer = 0 To pool.Count - 1
            Dim c As List(Of On3dPoint) = pool(k)
            Dim s As On3dPoint = chain(0), e As On3dPoint = chain(chain.Count - 1)
            If c(0).DistanceTo(e) <= tolerance Then
              chain.AddRange(c.GetRange(1, c.Count - 1))
            ElseIf c(c.Count - 1).DistanceTo(e) <= tolerance Then
              c.Reverse() : chain.AddRange(c.GetRange(1, c.Count - 1))
            ElseIf c(c.Count - 1).DistanceTo(s) <= tolerance Then
              chain.InsertRange(0, c.GetRange(0, c.Count - 1))
            ElseIf c(0).DistanceTo(s) <= tolerance Then
              c.Reverse() : chain.InsertRange(0, c.GetRange(0, c.Count - 1))
            Else
              Continue For
            End If
            pool.RemoveAt(k)
            grown = True
            Exit For
          Next
        End While
        If chain.Count > 3 AndAlso chain(0).DistanceTo(chain(chain.Count - 1)) <= tolerance Then chain(chain.Count - 1) = New On3dPoint(chain(0))
        result.Add(New OnCurve(chain))
      End While
      merged = result.ToArray()
      Return True
    End Function

#Region "Helpers"

    ''' <summary>A brep of one face on the surface, with optional UV loops.</summary>
    Friend Shared Function MakeBrep(ByVal srf As IOnSurface, ByVal loops As List(Of List(Of On3dPoint))) As OnBrep
      Dim b As New OnBrep()
      b.NewFace(b.AddSurface(srf), loops)
      b.RebuildTopology(RhinoApp().ActiveDoc().AbsoluteTolerance())
      Return b
    End Function

    ''' <summary>Copies of every face (with its surface) of the breps in one brep, topology rebuilt; Nothing when there are no faces.</summary>
    Private Shared Function MergeFaces(ByVal breps As IOnBrep(), ByVal tolerance As Double) As OnBrep
      If breps Is Nothing Then Return Nothing
      Dim all As New OnBrep()
      For Each b As IOnBrep In breps
        If b Is Nothing Then Continue For
        For Each f As OnBrepFace In b.m_F
          all.AddFaceCopy(f)
        Next
      Next
      If all.m_F.Count = 0 Then Return Nothing
      all.RebuildTopology(tolerance)
      Return all
    End Function

    Private Shared Function Root(ByVal group As Integer(), ByVal i As Integer) As Integer
      While group(i) <> i
        i = group(i)
      End While
      Return i
    End Function

    ''' <summary>
    ''' When the brep is closed and its faces (which the topology already turns to agree) point
    ''' into the solid, turns them all to point out.
    ''' </summary>
    Friend Shared Sub OrientOutward(ByVal b As IOnBrep)
      If b.SolidOrientation() = -1 Then b.Flip()
    End Sub

    ''' <summary>The face's UV loops; for an untrimmed face, its domain's rectangle.</summary>
    Friend Shared Function FaceLoops(ByVal f As IOnBrepFace) As List(Of List(Of On3dPoint))
      If f.m_loops.Count > 0 Then Return f.m_loops
      Dim du As OnInterval = f.Domain(0), dv As OnInterval = f.Domain(1)
      Dim r As New List(Of On3dPoint) From {
        New On3dPoint(du.Min(), dv.Min(), 0), New On3dPoint(du.Max(), dv.Min(), 0),
        New On3dPoint(du.Max(), dv.Max(), 0), New On3dPoint(du.Min(), dv.Max(), 0), New On3dPoint(du.Min(), dv.Min(), 0)}
      Return New List(Of List(Of On3dPoint)) From {r}
    End Function

    ''' <summary>Points in a plane's coordinates (z = 0).</summary>
    Private Shared Function ToPlane(ByVal pts As IEnumerable(Of On3dPoint), ByVal pl As OnPlane) As List(Of On3dPoint)
      Dim r As New List(Of On3dPoint)
      For Each p As On3dPoint In pts
        Dim s, t As Double
        pl.ClosestPointTo(p, s, t)
        r.Add(New On3dPoint(s, t, 0))
      Next
      Return r
    End Function

    ''' <summary>The polygon closed (first point repeated) and turned counter-clockwise or clockwise.</summary>
    Private Shared Function ClosedLoop(ByVal poly As List(Of On3dPoint), ByVal ccw As Boolean) As List(Of On3dPoint)
      Dim r As New List(Of On3dPoint)(poly)
      If (IOnBrepFace.SignedArea(r) > 0) <> ccw Then r.Reverse()
      r.Add(New On3dPoint(r(0)))
      Return r
    End Function

    ''' <summary>The sorted union of the curves' normalised point parameters (0..1).</summary>
    Friend Shared Function UnionParams(ByVal curves As IEnumerable(Of IOnCurve)) As List(Of Double)
      Dim all As New List(Of Double)
      For Each c As IOnCurve In curves
        Dim d As OnInterval = c.Domain()
        For Each t As Double In c.m_t
          all.Add(Math.Max(0.0, Math.Min(1.0, d.NormalizedParameterAt(t))))
        Next
      Next
      all.Add(0.0) : all.Add(1.0)
      all.Sort()
      Dim r As New List(Of Double)
      For Each t As Double In all
        If r.Count = 0 OrElse t - r(r.Count - 1) > 1.0E-09 Then r.Add(t)
      Next
      r(r.Count - 1) = 1.0
      Return r
    End Function

    Private Shared Function Uniform(ByVal n As Integer) As List(Of Double)
      Dim r As New List(Of Double)
      For i As Integer = 0 To n - 1
        r.Add(i / (n - 1))
      Next
      Return r
    End Function

    ''' <summary>The curve's points at normalised parameters.</summary>
    Friend Shared Function SampleAt(ByVal c As IOnCurve, ByVal ns As List(Of Double)) As List(Of On3dPoint)
      Dim d As OnInterval = c.Domain()
      Dim r As New List(Of On3dPoint)
      For Each s As Double In ns
        r.Add(c.PointAt(d.ParameterAt(s)))
      Next
      Return r
    End Function

    ''' <summary>Rows of equal length as a grid: row j holds the points (i, j).</summary>
    Friend Shared Function GridOf(ByVal rows As List(Of List(Of On3dPoint))) As On3dPoint(,)
      Dim g(rows(0).Count - 1, rows.Count - 1) As On3dPoint
      For j As Integer = 0 To rows.Count - 1
        For i As Integer = 0 To rows(0).Count - 1
          g(i, j) = New On3dPoint(rows(j)(i))
        Next
      Next
      Return g
    End Function

    Private Shared Function Unit(ByVal v As On3dVector) As On3dVector
      Dim r As New On3dVector(v)
      If Not r.Unitize() Then Return Nothing
      Return r
    End Function

    ''' <summary>The vector turned by the smallest rotation that takes direction a onto direction b.</summary>
    Private Shared Function RotateVector(ByVal x As On3dVector, ByVal a As On3dVector, ByVal b As On3dVector) As On3dVector
      Dim ua As On3dVector = Unit(a), ub As On3dVector = Unit(b)
      If ua Is Nothing OrElse ub Is Nothing Then Return New On3dVector(x)
      Dim ax As On3dVector = OnUtil.ON_CrossProduct(ua, ub)
      Dim sinA As Double = ax.Length(), cosA As Double = ua * ub
      If sinA < 1.0E-12 Then
        If cosA > 0 Then Return New On3dVector(x)
        ax = New OnPlane(New On3dPoint(0, 0, 0), ua).xaxis
      End If
      Dim r As OnXform = OnXform.Rotation(Math.Atan2(sinA, cosA), ax, New On3dPoint(0, 0, 0))
      Return r.Apply(New On3dPoint(x.x, x.y, x.z)) - New On3dPoint(0, 0, 0)
    End Function

    ''' <summary>The similarity (rotation, uniform scale, move) taking a onto p and b onto q, applied to x.</summary>
    Private Shared Function Similarity(ByVal x As On3dPoint, ByVal a As On3dPoint, ByVal b As On3dPoint, ByVal p As On3dPoint, ByVal q As On3dPoint) As On3dPoint
      Dim ab As On3dVector = b - a, pq As On3dVector = q - p
      Dim f As Double = If(ab.Length() > 1.0E-12, pq.Length() / ab.Length(), 1.0)
      Return p + RotateVector(x - a, ab, pq) * f
    End Function

    Private Shared Function Radial(ByVal p As On3dPoint, ByVal o As On3dPoint, ByVal z As On3dVector) As On3dVector
      Dim d As On3dVector = p - o
      Return d - z * (d * z)
    End Function

    Private Shared Function NearestStation(ByVal st As List(Of Double), ByVal t As Double) As Integer
      Dim best As Integer = 0
      For i As Integer = 1 To st.Count - 1
        If Math.Abs(st(i) - t) < Math.Abs(st(best) - t) Then best = i
      Next
      Return best
    End Function

    Private Shared Function SortedIndex(ByVal keys As List(Of Double)) As List(Of Integer)
      Dim r As New List(Of Integer)
      For i As Integer = 0 To keys.Count - 1
        r.Add(i)
      Next
      r.Sort(Function(i, j) keys(i).CompareTo(keys(j)))
      Return r
    End Function

    ''' <summary>Point lists blended linearly between the two whose keys bracket t (the end ones beyond).</summary>
    Private Shared Function Blend(ByVal lists As List(Of List(Of On3dVector)), ByVal keys As List(Of Double), ByVal order As List(Of Integer), ByVal t As Double) As List(Of On3dVector)
      If t <= keys(order(0)) OrElse order.Count = 1 Then Return lists(order(0))
      If t >= keys(order(order.Count - 1)) Then Return lists(order(order.Count - 1))
      For k As Integer = 0 To order.Count - 2
        Dim k0 As Double = keys(order(k)), k1 As Double = keys(order(k + 1))
        If t > k1 Then Continue For
        Dim s As Double = If(k1 - k0 > 0, (t - k0) / (k1 - k0), 0.0)
        Dim r As New List(Of On3dVector)
        For i As Integer = 0 To lists(order(k)).Count - 1
          r.Add(lists(order(k))(i) * (1 - s) + lists(order(k + 1))(i) * s)
        Next
        Return r
      Next
      Return lists(order(order.Count - 1))
    End Function

#End Region

  End Class

End Namespace
