' Stand-in for the CAD system's SDK (RMA.Rhino.RhUtil): intersections, solid booleans and planar
' region booleans, computed plainly on polylines, point grids and whole faces.

Imports RMA.OpenNURBS
Imports Clipper2Lib

Namespace RMA.Rhino

  Partial Public Class RhUtil

    ''' <summary>
    ''' Each curve segment against each face's triangles (every grid cell split into two); hits are
    ''' kept inside the face's loops, merged within the tolerance and ordered along the curve.
    ''' Overlap curves are always an empty array.
    ''' </summary>
    Public Shared Function RhinoCurveBrepIntersect(ByVal curve As IOnCurve, ByVal brep As IOnBrep, ByVal tolerance As Double, ByRef overlap_curves As OnCurve(), ByVal points As On3dPointArray) As Boolean
      overlap_curves = New OnCurve() {}
      If curve Is Nothing OrElse brep Is Nothing OrElse curve.m_pts.Count < 2 Then Return False
      Dim hits As New List(Of KeyValuePair(Of Double, On3dPoint))
      For Each f As OnBrepFace In brep.m_F
        Dim fbox As OnBoundingBox = f.SurfaceOf().BoundingBox()
        Dim tris As List(Of PlainTriangle) = PlainTriangle.OfFace(f)
        For k As Integer = 0 To curve.m_pts.Count - 2
          Dim p0 As On3dPoint = curve.m_pts(k), p1 As On3dPoint = curve.m_pts(k + 1)
          If Not PlainTriangle.BoxesMeet(fbox, New OnBoundingBox({p0, p1}), tolerance) Then Continue For
          For Each tr As PlainTriangle In tris
            Dim s As Double, u As Double, v As Double
            If Not tr.HitBySegment(p0, p1, s, u, v) Then Continue For
            If Not PlainTriangle.InsideLoops(f, u, v) Then Continue For
            hits.Add(New KeyValuePair(Of Double, On3dPoint)(curve.m_t(k) + s * (curve.m_t(k + 1) - curve.m_t(k)), p0 + (p1 - p0) * s))
          Next
        Next
      Next
      hits.Sort(Function(a, b) a.Key.CompareTo(b.Key))
      Dim kept As New List(Of On3dPoint)
      For Each h As KeyValuePair(Of Double, On3dPoint) In hits
        Dim dup As Boolean = False
        For Each q As On3dPoint In kept
          If q.DistanceTo(h.Value) <= tolerance Then dup = True : Exit For
        Next
        If Not dup Then kept.Add(h.Value)
      Next
      For Each q As On3dPoint In kept
        points.Append(q)
      Next
      Return True
    End Function

    ''' <summary>
    ''' Triangle/triangle intersection segments of the two breps' faces, kept only where inside
    ''' both faces' loops, chained end to end into curves. Points: none.
    ''' </summary>
    Public Shared Function RhinoIntersectBreps(ByVal brepA As IOnBrep, ByVal brepB As IOnBrep, ByVal tolerance As Double, ByRef curves As OnCurve(), ByVal points As On3dPointArray) As Boolean
      curves = Nothing
      If brepA Is Nothing OrElse brepB Is Nothing Then Return False
      Dim segs As New List(Of On3dPoint())
      For Each fa As OnBrepFace In brepA.m_F
        Dim boxA As OnBoundingBox = fa.SurfaceOf().BoundingBox()
        Dim trisA As List(Of PlainTriangle) = PlainTriangle.OfFace(fa)
        For Each fb As OnBrepFace In brepB.m_F
          Dim boxB As OnBoundingBox = fb.SurfaceOf().BoundingBox()
          If Not PlainTriangle.BoxesMeet(boxA, boxB, tolerance) Then Continue For
          Dim trisB As List(Of PlainTriangle) = PlainTriangle.OfFace(fb)
          For Each ta As PlainTriangle In trisA
            If Not PlainTriangle.BoxesMeet(ta.Box(), boxB, tolerance) Then Continue For
            For Each tb As PlainTriangle In trisB
              If Not PlainTriangle.BoxesMeet(ta.Box(), tb.Box(), tolerance) Then Continue For
              Dim a As On3dPoint = Nothing, b As On3dPoint = Nothing
              If Not PlainTriangle.Intersect(ta, tb, a, b) Then Continue For
              For Each piece As On3dPoint() In PlainTriangle.ClipToLoops(a, b, ta, fa)
                For Each part As On3dPoint() In PlainTriangle.ClipToLoops(piece(0), piece(1), tb, fb)
                  If part(0).DistanceTo(part(1)) > 1.0E-09 Then AddSegment(segs, part, tolerance)
                Next
              Next
            Next
          Next
        Next
      Next
      curves = ChainSegments(segs, tolerance).ToArray()
      Return True
    End Function

    ''' <summary>Adds a segment unless one with the same ends (either way round) is there already.</summary>
    Private Shared Sub AddSegment(ByVal segs As List(Of On3dPoint()), ByVal s As On3dPoint(), ByVal tolerance As Double)
      Dim eps As Double = 0.01 * tolerance
      For Each o As On3dPoint() In segs
        If (o(0).DistanceTo(s(0)) <= eps AndAlso o(1).DistanceTo(s(1)) <= eps) OrElse (o(0).DistanceTo(s(1)) <= eps AndAlso o(1).DistanceTo(s(0)) <= eps) Then Return
      Next
      segs.Add(s)
    End Sub

    ''' <summary>Chains segments whose ends meet within the tolerance into polylines (as RhinoMergeCurves does); collinear inner points are dropped.</summary>
    Private Shared Function ChainSegments(ByVal segs As List(Of On3dPoint()), ByVal tolerance As Double) As List(Of OnCurve)
      Dim result As New List(Of OnCurve)
      Dim pieces As New List(Of IOnCurve)
      For Each sg As On3dPoint() In segs
        pieces.Add(New OnLineCurve(sg(0), sg(1)))
      Next
      Dim chains As OnCurve() = Nothing
      If Not RhinoMergeCurves(pieces.ToArray(), chains, tolerance) Then Return result
      For Each c As OnCurve In chains
        result.Add(New OnCurve(DropCollinear(c.m_pts)))
      Next
      Return result
    End Function

    Private Shared Function DropCollinear(ByVal pts As List(Of On3dPoint)) As List(Of On3dPoint)
      Dim r As New List(Of On3dPoint)({pts(0)})
      For i As Integer = 1 To pts.Count - 2
        Dim a As On3dVector = pts(i) - r(r.Count - 1), b As On3dVector = pts(i + 1) - pts(i)
        If a.Length() <= 1.0E-12 Then Continue For
        If OnUtil.ON_CrossProduct(a, b).Length() <= 1.0E-09 * a.Length() * b.Length() AndAlso a * b > 0 Then Continue For
        r.Add(pts(i))
      Next
      r.Add(pts(pts.Count - 1))
      Return r
    End Function

    ''' <summary>Union: faces of each brep whose centre lies outside every other brep, joined.</summary>
    Public Shared Function RhinoBooleanUnion(ByVal breps As IOnBrep(), ByVal tolerance As Double, ByRef has_voids As Boolean, ByRef result As OnBrep()) As Boolean
      has_voids = False
      result = Nothing
      If Not AllClosed(breps) Then Return False
      Dim faces As New List(Of OnBrep)
      For i As Integer = 0 To breps.Length - 1
        Dim others As New List(Of IOnBrep)(breps)
        others.RemoveAt(i)
        KeepFaces(breps(i), others, False, False, faces)
      Next
      Return JoinFaces(faces, tolerance, result)
    End Function

    ''' <summary>Difference: A's faces outside every B, and B's faces inside some A reversed, joined.</summary>
    Public Shared Function RhinoBooleanDifference(ByVal setA As IOnBrep(), ByVal setB As IOnBrep(), ByVal tolerance As Double, ByRef has_voids As Boolean, ByRef result As OnBrep(), ByVal cutter_retain As Arrayint) As Boolean
      has_voids = False
      result = Nothing
      If Not AllClosed(setA) OrElse Not AllClosed(setB) Then Return False
      Dim faces As New List(Of OnBrep)
      For Each a As IOnBrep In setA
        KeepFaces(a, setB, False, False, faces)
      Next
      For Each b As IOnBrep In setB
        KeepFaces(b, setA, True, True, faces)
      Next
      Return JoinFaces(faces, tolerance, result)
    End Function

    ''' <summary>Intersection: A's faces inside some B, and B's faces inside some A, joined.</summary>
    Public Shared Function RhinoBooleanIntersection(ByVal setA As IOnBrep(), ByVal setB As IOnBrep(), ByVal tolerance As Double, ByRef has_voids As Boolean, ByRef result As OnBrep()) As Boolean
      has_voids = False
      result = Nothing
      If Not AllClosed(setA) OrElse Not AllClosed(setB) Then Return False
      Dim faces As New List(Of OnBrep)
      For Each a As IOnBrep In setA
        KeepFaces(a, setB, True, False, faces)
      Next
      For Each b As IOnBrep In setB
        KeepFaces(b, setA, True, False, faces)
      Next
      Return JoinFaces(faces, tolerance, result)
    End Function

    Private Shared Function AllClosed(ByVal breps As IOnBrep()) As Boolean
      If breps Is Nothing OrElse breps.Length = 0 Then Return False
      For Each b As IOnBrep In breps
        If b Is Nothing OrElse Not b.IsSolid() Then Return False
      Next
      Return True
    End Function

    ''' <summary>
    ''' Adds a one-face copy of each face of the brep whose centre lies inside some of the others
    ''' (wantInside) or outside all of them; the copies keep the face's surface data.
    ''' </summary>
    Private Shared Sub KeepFaces(ByVal brep As IOnBrep, ByVal others As IEnumerable(Of IOnBrep), ByVal wantInside As Boolean, ByVal reverse As Boolean, ByVal faces As List(Of OnBrep))
      For fi As Integer = 0 To brep.m_F.Count - 1
        Dim centre As On3dPoint = PlainTriangle.FaceCentre(brep.m_F(fi))
        Dim inside As Boolean = False
        For Each o As IOnBrep In others
          If PlainTriangle.PointInSolid(centre, o) Then inside = True : Exit For
        Next
        If inside <> wantInside Then Continue For
        Dim copy As OnBrep = brep.DuplicateFace(fi, False)
        If reverse Then copy.Flip()
        faces.Add(copy)
      Next
    End Sub

    ''' <summary>Joins the kept faces into one brep per connected group; Nothing when no face was kept.</summary>
    Private Shared Function JoinFaces(ByVal faces As List(Of OnBrep), ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      If faces.Count = 0 Then Return True
      If Not RhinoJoinBreps(faces.ToArray(), result, tolerance) Then result = faces.ToArray()
      Return True
    End Function

    ''' <summary>Union of the regions' outlines in the plane, one planar brep per outer outline.</summary>
    Public Shared Function RhPlanarRegionBoolean(ByVal regions As IOnBrep(), ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      result = Nothing
      If regions Is Nothing OrElse plane Is Nothing Then Return False
      Dim all As New PathsD()
      For Each r As IOnBrep In regions
        If r IsNot Nothing Then all.AddRange(RegionPaths(r, plane))
      Next
      If all.Count = 0 Then Return False
      Return RegionResult(ClipType.Union, all, New PathsD(), plane, tolerance, result)
    End Function

    Public Shared Function RhPlanarRegionDifference(ByVal regionA As IOnBrep, ByVal regionB As IOnBrep, ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      result = Nothing
      If regionA Is Nothing OrElse regionB Is Nothing OrElse plane Is Nothing Then Return False
      Dim a As PathsD = RegionPaths(regionA, plane)
      If a.Count = 0 Then Return False
      Return RegionResult(ClipType.Difference, a, RegionPaths(regionB, plane), plane, tolerance, result)
    End Function

    Public Shared Function RhPlanarRegionIntersection(ByVal regionA As IOnBrep, ByVal regionB As IOnBrep, ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      result = Nothing
      If regionA Is Nothing OrElse regionB Is Nothing OrElse plane Is Nothing Then Return False
      Dim a As PathsD = RegionPaths(regionA, plane), b As PathsD = RegionPaths(regionB, plane)
      If a.Count = 0 OrElse b.Count = 0 Then Return False
      Return RegionResult(ClipType.Intersection, a, b, plane, tolerance, result)
    End Function

    ''' <summary>Decimal places the outlines keep in Clipper2's integer grid.</summary>
    Private Const RegionPrecision As Integer = 6

    ''' <summary>
    ''' A brep's region in plane coordinates: per face, its outer loop (the domain when untrimmed)
    ''' less its holes, all faces united; outer outlines counter-clockwise, holes clockwise.
    ''' </summary>
    Private Shared Function RegionPaths(ByVal brep As IOnBrep, ByVal plane As IOnPlane) As PathsD
      Dim all As New PathsD()
      For Each f As OnBrepFace In brep.m_F
        Dim loops As List(Of List(Of On3dPoint)) = FaceLoops(f)
        Dim outer As New PathsD(), holes As New PathsD()
        For li As Integer = 0 To loops.Count - 1
          Dim path As New PathD()
          For Each uv As On3dPoint In loops(li)
            Dim s As Double, t As Double
            plane.ClosestPointTo(f.PointAt(uv.x, uv.y), s, t)
            path.Add(New PointD(s, t))
          Next
          If path.Count > 1 AndAlso path(0).x = path(path.Count - 1).x AndAlso path(0).y = path(path.Count - 1).y Then path.RemoveAt(path.Count - 1)
          If path.Count < 3 Then Continue For
          If Not Clipper.IsPositive(path) Then path.Reverse()
          If li = 0 Then outer.Add(path) Else holes.Add(path)
        Next
        If outer.Count = 0 Then Continue For
        all.AddRange(Clipper.BooleanOp(ClipType.Difference, outer, holes, FillRule.NonZero, RegionPrecision))
      Next
      If brep.m_F.Count < 2 Then Return all
      Return Clipper.BooleanOp(ClipType.Union, all, New PathsD(), FillRule.NonZero, RegionPrecision)
    End Function

    ''' <summary>Runs the clip and makes one planar brep per outer outline, its holes as loops; Nothing when empty.</summary>
    Private Shared Function RegionResult(ByVal op As ClipType, ByVal subject As PathsD, ByVal clip As PathsD, ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      Dim tree As New PolyTreeD()
      Clipper.BooleanOp(op, subject, clip, tree, FillRule.NonZero, RegionPrecision)
      Dim breps As New List(Of OnBrep)
      CollectRegions(tree, plane, tolerance, breps)
      If breps.Count > 0 Then result = breps.ToArray()
      Return True
    End Function

    Private Shared Sub CollectRegions(ByVal node As PolyPathD, ByVal plane As IOnPlane, ByVal tolerance As Double, ByVal breps As List(Of OnBrep))
      For i As Integer = 0 To node.Count - 1
        Dim outer As PolyPathD = node(i)
        Dim holes As New List(Of PathD)
        For j As Integer = 0 To outer.Count - 1
          holes.Add(outer(j).Polygon)
          CollectRegions(outer(j), plane, tolerance, breps)
        Next
        Dim b As OnBrep = PlanarRegion(outer.Polygon, holes, plane, tolerance)
        If b IsNot Nothing Then breps.Add(b)
      Next
    End Sub

    ''' <summary>A plane surface over the outline's extents, trimmed by the outline and its holes.</summary>
    Private Shared Function PlanarRegion(ByVal outer As PathD, ByVal holes As List(Of PathD), ByVal plane As IOnPlane, ByVal tolerance As Double) As OnBrep
      If outer Is Nothing OrElse outer.Count < 3 OrElse Math.Abs(Clipper.Area(outer)) <= tolerance * tolerance Then Return Nothing
      Dim x0 As Double = Double.MaxValue, x1 As Double = Double.MinValue, y0 As Double = Double.MaxValue, y1 As Double = Double.MinValue
      For Each p As PointD In outer
        x0 = Math.Min(x0, p.x) : x1 = Math.Max(x1, p.x) : y0 = Math.Min(y0, p.y) : y1 = Math.Max(y1, p.y)
      Next
      Dim srf As New OnPlaneSurface(plane)
      srf.SetExtents(0, New OnInterval(x0, x1))
      srf.SetExtents(1, New OnInterval(y0, y1))
      Dim loops As New List(Of List(Of On3dPoint)) From {UvLoop(outer, True)}
      For Each h As PathD In holes
        If h.Count >= 3 Then loops.Add(UvLoop(h, False))
      Next
      Dim b As New OnBrep()
      b.NewFace(b.AddSurface(srf), loops)
      b.RebuildTopology(tolerance)
      Return b
    End Function

    ''' <summary>A closed UV polygon (first point repeated), counter-clockwise when outer, else clockwise.</summary>
    Private Shared Function UvLoop(ByVal path As PathD, ByVal outer As Boolean) As List(Of On3dPoint)
      Dim pts As New List(Of On3dPoint)
      For Each p As PointD In path
        pts.Add(New On3dPoint(p.x, p.y, 0))
      Next
      If Clipper.IsPositive(path) <> outer Then pts.Reverse()
      pts.Add(New On3dPoint(pts(0)))
      Return pts
    End Function

    ''' <summary>0 outside, 1 inside, 2 on the curve (within the absolute tolerance), in plane coordinates.</summary>
    Public Shared Function RhinoPointInPlanarClosedCurve(ByVal point As IOn3dPoint, ByVal curve As IOnCurve, ByVal plane As IOnPlane) As Integer
      Dim tol As Double = RhinoApp().ActiveDoc().AbsoluteTolerance()
      Dim px As Double, py As Double
      plane.ClosestPointTo(point, px, py)
      Dim xs As New List(Of Double), ys As New List(Of Double)
      For Each p As On3dPoint In curve.m_pts
        Dim s As Double, t As Double
        plane.ClosestPointTo(p, s, t)
        xs.Add(s) : ys.Add(t)
      Next
      Dim n As Integer = xs.Count
      If n = 0 Then Return 0
      Dim inside As Boolean = False
      For i As Integer = 0 To n - 1
        Dim j As Integer = (i + 1) Mod n
        If PlainTriangle.SegmentDistance2d(px, py, xs(i), ys(i), xs(j), ys(j)) <= tol Then Return 2
        If (ys(i) > py) <> (ys(j) > py) Then
          Dim x As Double = xs(i) + (py - ys(i)) * (xs(j) - xs(i)) / (ys(j) - ys(i))
          If x > px Then inside = Not inside
        End If
      Next
      Return If(inside, 1, 0)
    End Function

    ''' <summary>
    ''' Centroid and best-fit normal; the box gets the points' extents in plane coordinates.
    ''' Returns 0 when the points lie in the plane within the absolute tolerance, 1 when they do
    ''' not, -1 when there are no points.
    ''' </summary>
    Public Shared Function RhinoFitPlaneToPoints(ByVal points As On3dPointArray, ByRef plane As OnPlane, ByRef box As OnBoundingBox) As Integer
      If points Is Nothing OrElse points.Count = 0 Then Return -1
      Dim tol As Double = RhinoApp().ActiveDoc().AbsoluteTolerance()
      Dim fit As OnPlane = Nothing
      Dim flat As Boolean = IOnCurve.FitPlane(points, fit, tol)
      plane = fit
      box = New OnBoundingBox()
      For Each p As On3dPoint In points
        Dim s As Double, t As Double
        fit.ClosestPointTo(p, s, t)
        box.Grow(New On3dPoint(s, t, (p - fit.origin) * fit.zaxis))
      Next
      Return If(flat, 0, 1)
    End Function

  End Class

  ''' <summary>
  ''' One triangle of a face's grid (each cell split into two along its (i,j)-(i+1,j+1) diagonal),
  ''' with the UV of its corners, and the plain tests the intersections and booleans make with it.
  ''' </summary>
  Friend Class PlainTriangle
    Public P As On3dPoint()
    Public U As Double()
    Public V As Double()
    Private m_box As OnBoundingBox

    Public Shared Function OfFace(ByVal f As IOnBrepFace) As List(Of PlainTriangle)
      Dim s As OnSurface = f.SurfaceOf()
      Dim r As New List(Of PlainTriangle)
      For i As Integer = 0 To s.PointCount(0) - 2
        For j As Integer = 0 To s.PointCount(1) - 2
          r.Add(Make(s, {i, i + 1, i + 1}, {j, j, j + 1}))
          r.Add(Make(s, {i, i + 1, i}, {j, j + 1, j + 1}))
        Next
      Next
      Return r
    End Function

    Private Shared Function Make(ByVal s As OnSurface, ByVal ii As Integer(), ByVal jj As Integer()) As PlainTriangle
      Dim t As New PlainTriangle()
      t.P = {s.m_grid(ii(0), jj(0)), s.m_grid(ii(1), jj(1)), s.m_grid(ii(2), jj(2))}
      t.U = {s.m_u(ii(0)), s.m_u(ii(1)), s.m_u(ii(2))}
      t.V = {s.m_v(jj(0)), s.m_v(jj(1)), s.m_v(jj(2))}
      Return t
    End Function

    Public Function Box() As OnBoundingBox
      If m_box Is Nothing Then m_box = New OnBoundingBox(P)
      Return m_box
    End Function

    Public Function Normal() As On3dVector
      Return OnUtil.ON_CrossProduct(P(1) - P(0), P(2) - P(0))
    End Function

    Public Shared Function BoxesMeet(ByVal a As IOnBoundingBox, ByVal b As IOnBoundingBox, ByVal tol As Double) As Boolean
      Return a.m_min.x <= b.m_max.x + tol AndAlso b.m_min.x <= a.m_max.x + tol AndAlso
             a.m_min.y <= b.m_max.y + tol AndAlso b.m_min.y <= a.m_max.y + tol AndAlso
             a.m_min.z <= b.m_max.z + tol AndAlso b.m_min.z <= a.m_max.z + tol
    End Function

    ''' <summary>UV of a point given by the barycentric weights of corners 1 and 2.</summary>
    Public Sub UvAt(ByVal w1 As Double, ByVal w2 As Double, ByRef uu As Double, ByRef vv As Double)
      uu = U(0) + w1 * (U(1) - U(0)) + w2 * (U(2) - U(0))
      vv = V(0) + w1 * (V(1) - V(0)) + w2 * (V(2) - V(0))
    End Sub

    ''' <summary>Where the segment p0-p1 crosses the triangle: its parameter s (0..1) and the UV there.</summary>
    Public Function HitBySegment(ByVal p0 As On3dPoint, ByVal p1 As On3dPoint, ByRef s As Double, ByRef uu As Double, ByRef vv As Double) As Boolean
      Dim d As On3dVector = p1 - p0
      Dim e1 As On3dVector = P(1) - P(0), e2 As On3dVector = P(2) - P(0)
      Dim h As On3dVector = OnUtil.ON_CrossProduct(d, e2)
      Dim det As Double = e1 * h
      If Math.Abs(det) <= 1.0E-12 * d.Length() * e1.Length() * e2.Length() Then Return False
      Dim sv As On3dVector = p0 - P(0)
      Dim w1 As Double = (sv * h) / det
      Dim q As On3dVector = OnUtil.ON_CrossProduct(sv, e1)
      Dim w2 As Double = (d * q) / det
      s = (e2 * q) / det
      Const eps As Double = 1.0E-09
      If w1 < -eps OrElse w2 < -eps OrElse w1 + w2 > 1 + eps OrElse s < -eps OrElse s > 1 + eps Then Return False
      s = Math.Max(0.0, Math.Min(1.0, s))
      UvAt(w1, w2, uu, vv)
      Return True
    End Function

    ''' <summary>Barycentric weights of corners 1 and 2 for a point in the triangle's plane.</summary>
    Public Sub Weights(ByVal x As On3dPoint, ByRef w1 As Double, ByRef w2 As Double)
      Dim e1 As On3dVector = P(1) - P(0), e2 As On3dVector = P(2) - P(0), r As On3dVector = x - P(0)
      Dim d11 As Double = e1 * e1, d12 As Double = e1 * e2, d22 As Double = e2 * e2
      Dim r1 As Double = r * e1, r2 As Double = r * e2
      Dim den As Double = d11 * d22 - d12 * d12
      If den = 0 Then w1 = 0 : w2 = 0 : Return
      w1 = (d22 * r1 - d12 * r2) / den
      w2 = (d11 * r2 - d12 * r1) / den
    End Sub

    ''' <summary>The segment where two triangles cross; False when they miss, touch at a point or are coplanar.</summary>
    Public Shared Function Intersect(ByVal a As PlainTriangle, ByVal b As PlainTriangle, ByRef p0 As On3dPoint, ByRef p1 As On3dPoint) As Boolean
      Dim na As On3dVector = a.Normal(), nb As On3dVector = b.Normal()
      If Not na.Unitize() OrElse Not nb.Unitize() Then Return False
      Dim dir As On3dVector = OnUtil.ON_CrossProduct(na, nb)
      If dir.Length() <= 1.0E-10 Then Return False
      Dim sa As On3dPoint() = PlaneCut(b, na, a.P(0)), sb As On3dPoint() = PlaneCut(a, nb, b.P(0))
      If sa Is Nothing OrElse sb Is Nothing Then Return False
      ' Both cuts lie on the line where the planes meet: overlap their spans along it.
      Dim a0 As Double = Along(sa(0), dir), a1 As Double = Along(sa(1), dir), b0 As Double = Along(sb(0), dir), b1 As Double = Along(sb(1), dir)
      If a0 > a1 Then Swap(sa, a0, a1)
      If b0 > b1 Then Swap(sb, b0, b1)
      Dim lo As On3dPoint = If(a0 >= b0, sa(0), sb(0)), hi As On3dPoint = If(a1 <= b1, sa(1), sb(1))
      If Math.Max(a0, b0) >= Math.Min(a1, b1) Then Return False
      p0 = New On3dPoint(lo) : p1 = New On3dPoint(hi)
      Return True
    End Function

    Private Shared Function Along(ByVal p As On3dPoint, ByVal d As On3dVector) As Double
      Return p.x * d.x + p.y * d.y + p.z * d.z
    End Function

    Private Shared Sub Swap(ByVal s As On3dPoint(), ByRef x As Double, ByRef y As Double)
      Dim p As On3dPoint = s(0) : s(0) = s(1) : s(1) = p
      Dim t As Double = x : x = y : y = t
    End Sub

    ''' <summary>The part of triangle t on the plane through o with normal n, as two points; Nothing when it misses.</summary>
    Private Shared Function PlaneCut(ByVal t As PlainTriangle, ByVal n As On3dVector, ByVal o As On3dPoint) As On3dPoint()
      Dim d(2) As Double
      Dim scale As Double = Math.Max(1.0, t.Box().Diagonal().Length())
      For k As Integer = 0 To 2
        d(k) = (t.P(k) - o) * n
        If Math.Abs(d(k)) <= 1.0E-10 * scale Then d(k) = 0
      Next
      Dim pts As New List(Of On3dPoint)
      For k As Integer = 0 To 2
        Dim m As Integer = (k + 1) Mod 3
        If d(k) = 0 Then pts.Add(t.P(k))
        If d(k) * d(m) < 0 Then pts.Add(t.P(k) + (t.P(m) - t.P(k)) * (d(k) / (d(k) - d(m))))
      Next
      If pts.Count < 2 Then Return Nothing
      If pts.Count = 3 Then
        ' A corner on the plane and the opposite edge crossed, or the whole triangle in it.
        If d(0) = 0 AndAlso d(1) = 0 AndAlso d(2) = 0 Then Return Nothing
        If pts(0).DistanceTo(pts(1)) < pts(0).DistanceTo(pts(2)) Then pts.RemoveAt(1) Else pts.RemoveAt(2)
      End If
      Return {pts(0), pts(1)}
    End Function

    ''' <summary>The pieces of segment p0-p1 (lying in triangle t of face f) that are inside the face's loops.</summary>
    Public Shared Function ClipToLoops(ByVal p0 As On3dPoint, ByVal p1 As On3dPoint, ByVal t As PlainTriangle, ByVal f As IOnBrepFace) As List(Of On3dPoint())
      Dim r As New List(Of On3dPoint())
      If f.m_loops.Count = 0 Then
        r.Add({p0, p1})
        Return r
      End If
      Dim w1 As Double, w2 As Double, u0 As Double, v0 As Double, u1 As Double, v1 As Double
      t.Weights(p0, w1, w2) : t.UvAt(w1, w2, u0, v0)
      t.Weights(p1, w1, w2) : t.UvAt(w1, w2, u1, v1)
      Dim cuts As New List(Of Double)({0.0, 1.0})
      For Each lp As List(Of On3dPoint) In f.m_loops
        For k As Integer = 0 To lp.Count - 2
          Dim c As Double
          If CrossParam(u0, v0, u1, v1, lp(k).x, lp(k).y, lp(k + 1).x, lp(k + 1).y, c) Then cuts.Add(c)
        Next
      Next
      cuts.Sort()
      For k As Integer = 0 To cuts.Count - 2
        If cuts(k + 1) - cuts(k) <= 1.0E-12 Then Continue For
        Dim m As Double = 0.5 * (cuts(k) + cuts(k + 1))
        If InsideLoops(f, u0 + m * (u1 - u0), v0 + m * (v1 - v0)) Then
          r.Add({p0 + (p1 - p0) * cuts(k), p0 + (p1 - p0) * cuts(k + 1)})
        End If
      Next
      Return r
    End Function

    ''' <summary>Parameter on a-b where it crosses c-d, when strictly inside a-b.</summary>
    Private Shared Function CrossParam(ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double, ByVal cx As Double, ByVal cy As Double, ByVal dx As Double, ByVal dy As Double, ByRef s As Double) As Boolean
      Dim rx As Double = bx - ax, ry As Double = by - ay, qx As Double = dx - cx, qy As Double = dy - cy
      Dim den As Double = rx * qy - ry * qx
      If den = 0 Then Return False
      s = ((cx - ax) * qy - (cy - ay) * qx) / den
      Dim w As Double = ((cx - ax) * ry - (cy - ay) * rx) / den
      Return s > 0 AndAlso s < 1 AndAlso w >= 0 AndAlso w <= 1
    End Function

    ''' <summary>True when (u, v) is inside the outer loop and outside every hole (on a loop counts as in the face); always for an untrimmed face.</summary>
    Public Shared Function InsideLoops(ByVal f As IOnBrepFace, ByVal u As Double, ByVal v As Double) As Boolean
      If f.m_loops.Count = 0 Then Return True
      Dim du As OnInterval = f.Domain(0), dv As OnInterval = f.Domain(1)
      Dim eps As Double = 1.0E-07 * Math.Max(Math.Abs(du.Length()), Math.Abs(dv.Length()))
      For li As Integer = 0 To f.m_loops.Count - 1
        Dim lp As List(Of On3dPoint) = f.m_loops(li)
        Dim inside As Boolean = False, onLoop As Boolean = False
        For k As Integer = 0 To lp.Count - 1
          Dim a As On3dPoint = lp(k), b As On3dPoint = lp((k + 1) Mod lp.Count)
          If SegmentDistance2d(u, v, a.x, a.y, b.x, b.y) <= eps Then onLoop = True : Exit For
          If (a.y > v) <> (b.y > v) AndAlso a.x + (v - a.y) * (b.x - a.x) / (b.y - a.y) > u Then inside = Not inside
        Next
        If li = 0 AndAlso Not (inside OrElse onLoop) Then Return False
        If li > 0 AndAlso inside AndAlso Not onLoop Then Return False
      Next
      Return True
    End Function

    Public Shared Function SegmentDistance2d(ByVal px As Double, ByVal py As Double, ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double) As Double
      Dim dx As Double = bx - ax, dy As Double = by - ay
      Dim l2 As Double = dx * dx + dy * dy
      Dim s As Double = If(l2 = 0, 0.0, Math.Max(0.0, Math.Min(1.0, ((px - ax) * dx + (py - ay) * dy) / l2)))
      Dim x As Double = ax + s * dx - px, y As Double = ay + s * dy - py
      Return Math.Sqrt(x * x + y * y)
    End Function

    ''' <summary>
    ''' A point of the face at its centre: the domain's middle when untrimmed, else the outer
    ''' loop's centroid when it lies in the face, else the first grid-cell centre that does.
    ''' </summary>
    Public Shared Function FaceCentre(ByVal f As IOnBrepFace) As On3dPoint
      Dim du As OnInterval = f.Domain(0), dv As OnInterval = f.Domain(1)
      If f.m_loops.Count = 0 Then Return f.PointAt(du.Mid(), dv.Mid())
      Dim lp As List(Of On3dPoint) = f.m_loops(0)
      Dim a As Double = 0, cx As Double = 0, cy As Double = 0
      For k As Integer = 0 To lp.Count - 2
        Dim c As Double = lp(k).x * lp(k + 1).y - lp(k + 1).x * lp(k).y
        a += c : cx += (lp(k).x + lp(k + 1).x) * c : cy += (lp(k).y + lp(k + 1).y) * c
      Next
      If a <> 0 AndAlso InsideLoops(f, cx / (3 * a), cy / (3 * a)) Then Return f.PointAt(cx / (3 * a), cy / (3 * a))
      For i As Integer = 1 To 15
        For j As Integer = 1 To 15
          Dim u As Double = du.ParameterAt(i / 16.0), v As Double = dv.ParameterAt(j / 16.0)
          If InsideLoops(f, u, v) Then Return f.PointAt(u, v)
        Next
      Next
      Return f.PointAt(du.Mid(), dv.Mid())
    End Function

    ''' <summary>Odd count of crossings of a fixed skew ray with the brep's faces (inside their loops).</summary>
    Public Shared Function PointInSolid(ByVal p As On3dPoint, ByVal brep As IOnBrep) As Boolean
      Dim box As OnBoundingBox = brep.BoundingBox()
      If Not BoxesMeet(box, New OnBoundingBox(p, p), 1.0E-09) Then Return False
      Dim dir As New On3dVector(0.3141, 0.5772, 0.7548)
      dir.Unitize()
      Dim far As On3dPoint = p + dir * (2 * box.Diagonal().Length() + p.DistanceTo(box.Center()) + 1)
      Dim hits As New List(Of Double)
      For Each f As OnBrepFace In brep.m_F
        For Each t As PlainTriangle In OfFace(f)
          Dim s As Double, u As Double, v As Double
          If Not t.HitBySegment(p, far, s, u, v) Then Continue For
          If s <= 1.0E-09 OrElse Not InsideLoops(f, u, v) Then Continue For
          Dim dup As Boolean = False
          For Each h As Double In hits
            If Math.Abs(h - s) <= 1.0E-09 Then dup = True : Exit For
          Next
          If Not dup Then hits.Add(s)
        Next
      Next
      Return hits.Count Mod 2 = 1
    End Function
  End Class

End Namespace
