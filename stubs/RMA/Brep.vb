' Stand-in for the CAD system's SDK (RMA.OpenNURBS breps): a brep is its surfaces and faces; a face
' names its surface, its reversal and optional trim loops (polygons in the surface's UV). Edges,
' trims and vertices are derived from the faces by one routine, RebuildTopology.

Namespace RMA.OpenNURBS

  ''' <summary>A list that also answers At(i), as the SDK's arrays do.</summary>
  Public Class OnArray(Of T)
    Inherits List(Of T)

    Public Function At(ByVal index As Integer) As T
      Return Me(index)
    End Function
  End Class

  Public Class Arraydouble
    Inherits List(Of Double)

    Public Sub Append(ByVal value As Double)
      Add(value)
    End Sub
  End Class

  Public Class IOnBrep
    Inherits OnGeometry

    Public m_S As New OnArray(Of OnSurface)
    Public m_F As New OnArray(Of OnBrepFace)
    Public m_E As New OnArray(Of OnBrepEdge)
    Public m_T As New OnArray(Of OnBrepTrim)
    Public m_V As New OnArray(Of OnBrepVertex)

    Public Function AddSurface(ByVal surface As IOnSurface) As Integer
      m_S.Add(CType(surface, OnSurface))
      Return m_S.Count - 1
    End Function

    ''' <summary>Adds a face on surface si; loops are UV polygons, the first outer, the rest holes.</summary>
    Public Function NewFace(ByVal si As Integer, Optional ByVal loops As List(Of List(Of On3dPoint)) = Nothing) As OnBrepFace
      Dim f As New OnBrepFace()
      f.m_si = si
      If loops IsNot Nothing Then f.m_loops = loops
      f.m_brep = Me
      m_F.Add(f)
      Return f
    End Function

    ''' <summary>
    ''' Rebuilds edges, trims and vertices from the faces: each face's boundary (its iso-edges, or
    ''' its loops) becomes edges, split where another boundary ends on it, and edges that coincide
    ''' within the tolerance are merged into one edge with two trims. Faces that share edges are
    ''' then turned to agree with the first of them.
    ''' </summary>
    Public Sub RebuildTopology(Optional ByVal tolerance As Double = 0.01)
      m_E = New OnArray(Of OnBrepEdge)
      m_T = New OnArray(Of OnBrepTrim)
      m_V = New OnArray(Of OnBrepVertex)
      Dim faceOf As New List(Of Integer), xyz As New List(Of List(Of On3dPoint))
      For fi As Integer = 0 To m_F.Count - 1
        m_F(fi).m_brep = Me
        For Each pts As List(Of On3dPoint) In SplitAtCorners(m_F(fi), m_F(fi).BoundaryUV())
          Dim len As Double
          Call New OnCurve(pts).GetLength(len)
          If len <= tolerance Then Continue For
          faceOf.Add(fi) : xyz.Add(pts)
        Next
      Next
      SplitAtEnds(faceOf, xyz, tolerance)
      For p As Integer = 0 To xyz.Count - 1
        Dim pts As List(Of On3dPoint) = xyz(p)
        Dim trim As New OnBrepTrim()
        trim.m_fi = faceOf(p) : trim.m_brep = Me
        Dim ei As Integer = -1
        For k As Integer = 0 To m_E.Count - 1
          If m_E(k).m_ti.Count < 2 AndAlso Coincide(pts, m_E(k).m_pts, tolerance) Then ei = k : Exit For
        Next
        If ei < 0 Then
          Dim e As New OnBrepEdge()
          e.SetPoints(pts)
          e.m_c3i = m_E.Count
          m_E.Add(e)
          ei = m_E.Count - 1
        Else
          trim.m_bRev3d = Not SameDirection(pts, m_E(ei))
        End If
        m_E(ei).m_ti.Add(m_T.Count)
        m_T.Add(trim)
      Next
      For Each e As OnBrepEdge In m_E
        AddVertex(e.PointAtStart(), tolerance)
        AddVertex(e.PointAtEnd(), tolerance)
      Next
      OrientFaces()
    End Sub

    ''' <summary>
    ''' Splits each boundary piece where another piece starts or ends inside it, so that a whole
    ''' edge of one face can meet the parts of another's (a circle meeting two half circles).
    ''' </summary>
    Private Shared Sub SplitAtEnds(ByVal faceOf As List(Of Integer), ByVal xyz As List(Of List(Of On3dPoint)), ByVal tolerance As Double)
      Dim ends As New List(Of On3dPoint)
      For Each pts As List(Of On3dPoint) In xyz
        ends.Add(pts(0)) : ends.Add(pts(pts.Count - 1))
      Next
      For p As Integer = xyz.Count - 1 To 0 Step -1
        Dim pts As List(Of On3dPoint) = xyz(p)
        Dim closed As Boolean = pts(0).DistanceTo(pts(pts.Count - 1)) <= tolerance
        ' Cuts as (segment index + fraction) along the piece, away from an open piece's own ends.
        Dim cuts As New List(Of Double)
        For Each q As On3dPoint In ends
          If Not closed AndAlso (q.DistanceTo(pts(0)) <= tolerance OrElse q.DistanceTo(pts(pts.Count - 1)) <= tolerance) Then Continue For
          For k As Integer = 0 To pts.Count - 2
            Dim ab As On3dVector = pts(k + 1) - pts(k)
            Dim l2 As Double = ab * ab
            If l2 = 0 Then Continue For
            Dim s As Double = Math.Max(0.0, Math.Min(1.0, ((q - pts(k)) * ab) / l2))
            If (pts(k) + ab * s).DistanceTo(q) > tolerance Then Continue For
            Dim at As Double = k + s
            If Not cuts.Exists(Function(c) Math.Abs(c - at) < 1.0E-09) Then cuts.Add(at)
            Exit For
          Next
        Next
        If cuts.Count = 0 OrElse (closed AndAlso cuts.Count = 1) Then Continue For
        cuts.Sort()
        Dim parts As New List(Of List(Of On3dPoint))
        Dim bounds As New List(Of Double)(cuts)
        If Not closed Then bounds.Insert(0, 0) : bounds.Add(pts.Count - 1)
        If closed Then bounds.Add(cuts(0) + pts.Count - 1)
        For c As Integer = 0 To bounds.Count - 2
          parts.Add(Stretch(pts, bounds(c), bounds(c + 1)))
        Next
        xyz.RemoveAt(p)
        Dim fi As Integer = faceOf(p)
        faceOf.RemoveAt(p)
        xyz.InsertRange(p, parts)
        For c As Integer = 1 To parts.Count
          faceOf.Insert(p, fi)
        Next
      Next
    End Sub

    ''' <summary>The part of a polyline between two positions (segment index + fraction); past the end it wraps, for closed ones.</summary>
    Private Shared Function Stretch(ByVal pts As List(Of On3dPoint), ByVal a As Double, ByVal b As Double) As List(Of On3dPoint)
      Dim n As Integer = pts.Count - 1
      Dim at As Func(Of Double, On3dPoint) = Function(x As Double)
                                               Dim w As Double = If(x > n, x - n, x)
                                               Dim k As Integer = Math.Min(CInt(Math.Floor(w)), n - 1)
                                               Return pts(k) + (pts(k + 1) - pts(k)) * (w - k)
                                             End Function
      Dim r As New List(Of On3dPoint)
      r.Add(at(a))
      For k As Integer = CInt(Math.Floor(a)) + 1 To CInt(Math.Ceiling(b)) - 1
        r.Add(New On3dPoint(pts(If(k > n, k - n, k))))
      Next
      r.Add(at(b))
      Return r
    End Function

    ''' <summary>
    ''' A face's boundary pieces, as polylines in space, split where they turn by more than 10
    ''' degrees (the rule of SplitKinkyFaces), so that a polygon loop meets its neighbours' separate
    ''' sides; a closed piece with corners is started at its first corner.
    ''' </summary>
    Private Shared Function SplitAtCorners(ByVal f As IOnBrepFace, ByVal pieces As List(Of List(Of On3dPoint))) As List(Of List(Of On3dPoint))
      Dim r As New List(Of List(Of On3dPoint))
      Dim limit As Double = Math.Cos(10.0 * Math.PI / 180.0)
      For Each piece As List(Of On3dPoint) In pieces
        Dim pts As New List(Of On3dPoint)
        For Each uv As On3dPoint In piece
          pts.Add(f.PointAt(uv.x, uv.y))
        Next
        Dim n As Integer = pts.Count
        Dim closed As Boolean = n > 3 AndAlso pts(0).DistanceTo(pts(n - 1)) <= 1.0E-09
        Dim m As Integer = If(closed, n - 1, n)
        Dim corners As New List(Of Integer)
        For k As Integer = 0 To m - 1
          If Not closed AndAlso (k = 0 OrElse k = m - 1) Then Continue For
          Dim back As On3dVector = Nothing, ahead As On3dVector = Nothing
          For st As Integer = 1 To m - 1
            If Not closed AndAlso k - st < 0 Then Exit For
            Dim d As On3dVector = pts(k) - pts(((k - st) Mod m + m) Mod m)
            If d.Unitize() Then back = d : Exit For
          Next
          For st As Integer = 1 To m - 1
            If Not closed AndAlso k + st > m - 1 Then Exit For
            Dim d As On3dVector = pts((k + st) Mod m) - pts(k)
            If d.Unitize() Then ahead = d : Exit For
          Next
          If back IsNot Nothing AndAlso ahead IsNot Nothing AndAlso back * ahead < limit Then corners.Add(k)
        Next
        If corners.Count = 0 Then r.Add(pts) : Continue For
        Dim seq As List(Of On3dPoint) = pts
        Dim cuts As New List(Of Integer)
        If closed Then
          seq = New List(Of On3dPoint)
          For st As Integer = 0 To m
            seq.Add(pts((corners(0) + st) Mod m))
          Next
          For Each c As Integer In corners
            cuts.Add(c - corners(0))
          Next
          cuts.Add(m)
        Else
          cuts.Add(0) : cuts.AddRange(corners) : cuts.Add(n - 1)
        End If
        For c As Integer = 0 To cuts.Count - 2
          r.Add(seq.GetRange(cuts(c), cuts(c + 1) - cuts(c) + 1))
        Next
      Next
      Return r
    End Function

    Private Sub AddVertex(ByVal p As On3dPoint, ByVal tolerance As Double)
      For Each v As OnBrepVertex In m_V
        If v.m_point.DistanceTo(p) <= tolerance Then Return
      Next
      Dim nv As New OnBrepVertex()
      nv.m_point = New On3dPoint(p)
      m_V.Add(nv)
    End Sub

    ''' <summary>Two polylines coincide when their ends match and each point lies on the other.</summary>
    Private Shared Function Coincide(ByVal a As List(Of On3dPoint), ByVal b As List(Of On3dPoint), ByVal tolerance As Double) As Boolean
      Dim aClosed As Boolean = a(0).DistanceTo(a(a.Count - 1)) <= tolerance
      Dim bClosed As Boolean = b(0).DistanceTo(b(b.Count - 1)) <= tolerance
      If aClosed <> bClosed Then Return False
      If Not aClosed Then
        Dim same As Boolean = a(0).DistanceTo(b(0)) <= tolerance AndAlso a(a.Count - 1).DistanceTo(b(b.Count - 1)) <= tolerance
        Dim flip As Boolean = a(0).DistanceTo(b(b.Count - 1)) <= tolerance AndAlso a(a.Count - 1).DistanceTo(b(0)) <= tolerance
        If Not (same OrElse flip) Then Return False
      End If
      Return AllNear(a, b, tolerance) AndAlso AllNear(b, a, tolerance)
    End Function

    Private Shared Function AllNear(ByVal a As List(Of On3dPoint), ByVal b As List(Of On3dPoint), ByVal tolerance As Double) As Boolean
      Dim c As New OnCurve(b)
      For Each p As On3dPoint In a
        Dim t As Double
        c.GetClosestPoint(p, t)
        If c.PointAt(t).DistanceTo(p) > tolerance Then Return False
      Next
      Return True
    End Function

    Private Shared Function SameDirection(ByVal pts As List(Of On3dPoint), ByVal edge As OnBrepEdge) As Boolean
      For k As Integer = 0 To pts.Count - 2
        Dim d As On3dVector = pts(k + 1) - pts(k)
        If Not d.Unitize() Then Continue For
        Dim t As Double
        edge.GetClosestPoint(pts(k) + (pts(k + 1) - pts(k)) * 0.5, t)
        Return d * edge.TangentAt(t) > 0
      Next
      Return True
    End Function

    ''' <summary>
    ''' Consistent orientation: along a shared edge two agreeing faces run opposite ways. Each group
    ''' of connected faces is turned to agree with its first face.
    ''' </summary>
    Private Sub OrientFaces()
      Dim done(m_F.Count - 1) As Boolean
      For seed As Integer = 0 To m_F.Count - 1
        If done(seed) Then Continue For
        done(seed) = True
        Dim queue As New Queue(Of Integer)
        queue.Enqueue(seed)
        While queue.Count > 0
          Dim fi As Integer = queue.Dequeue()
          For Each e As OnBrepEdge In m_E
            If e.m_ti.Count <> 2 Then Continue For
            Dim t0 As OnBrepTrim = m_T(e.m_ti(0)), t1 As OnBrepTrim = m_T(e.m_ti(1))
            If t1.m_fi = fi Then
              Dim t As OnBrepTrim = t0 : t0 = t1 : t1 = t
            End If
            If t0.m_fi <> fi OrElse t1.m_fi = fi OrElse done(t1.m_fi) Then Continue For
            Dim d0 As Boolean = t0.m_bRev3d Xor m_F(t0.m_fi).m_bRev
            Dim d1 As Boolean = t1.m_bRev3d Xor m_F(t1.m_fi).m_bRev
            If d0 = d1 Then m_F(t1.m_fi).m_bRev = Not m_F(t1.m_fi).m_bRev
            done(t1.m_fi) = True
            queue.Enqueue(t1.m_fi)
          Next
        End While
      Next
    End Sub

    Public Function IsValid() As Boolean
      Return m_F.Count > 0
    End Function

    ''' <summary>A deep copy of surfaces, faces, edges, trims and vertices.</summary>
    Public Function Duplicate() As OnBrep
      Return New OnBrep(Me)
    End Function

    Friend Sub CopyFrom(ByVal other As IOnBrep)
      m_S = New OnArray(Of OnSurface)
      For Each s As OnSurface In other.m_S
        m_S.Add(s.DuplicateSurface())
      Next
      m_F = New OnArray(Of OnBrepFace)
      For Each f As OnBrepFace In other.m_F
        NewFace(f.m_si, CopyLoops(f.m_loops)).m_bRev = f.m_bRev
      Next
      m_E = New OnArray(Of OnBrepEdge)
      For Each e As OnBrepEdge In other.m_E
        Dim c As New OnBrepEdge()
        c.SetPoints(e.m_pts)
        c.m_t = New List(Of Double)(e.m_t)
        c.m_ti = New List(Of Integer)(e.m_ti)
        c.m_c3i = e.m_c3i
        m_E.Add(c)
      Next
      m_T = New OnArray(Of OnBrepTrim)
      For Each t As OnBrepTrim In other.m_T
        Dim c As New OnBrepTrim()
        c.m_fi = t.m_fi : c.m_bRev3d = t.m_bRev3d : c.m_brep = Me
        m_T.Add(c)
      Next
      m_V = New OnArray(Of OnBrepVertex)
      For Each v As OnBrepVertex In other.m_V
        Dim c As New OnBrepVertex()
        c.m_point = New On3dPoint(v.m_point)
        m_V.Add(c)
      Next
    End Sub

    Private Shared Function CopyLoops(ByVal loops As List(Of List(Of On3dPoint))) As List(Of List(Of On3dPoint))
      Dim r As New List(Of List(Of On3dPoint))
      For Each l As List(Of On3dPoint) In loops
        Dim c As New List(Of On3dPoint)
        For Each p As On3dPoint In l
          c.Add(New On3dPoint(p))
        Next
        r.Add(c)
      Next
      Return r
    End Function

    ''' <summary>Adds a copy of a face of this brep or another: its surface, loops and reversal.</summary>
    Friend Function AddFaceCopy(ByVal f As IOnBrepFace) As OnBrepFace
      Dim c As OnBrepFace = NewFace(AddSurface(f.SurfaceOf().DuplicateSurface()), CopyLoops(f.m_loops))
      c.m_bRev = f.m_bRev
      Return c
    End Function

    ''' <summary>A brep of one face: a copy of its surface, loops and reversal.</summary>
    Public Function DuplicateFace(ByVal face_index As Integer, ByVal bDuplicateMeshes As Boolean) As OnBrep
      Dim b As New OnBrep()
      b.AddFaceCopy(m_F(face_index))
      b.RebuildTopology()
      Return b
    End Function

    Public Function RebuildEdges(ByVal face As IOnBrepFace, ByVal tolerance As Double, ByVal bRebuildSharedEdges As Boolean, ByVal bRebuildVertices As Boolean) As Boolean
      RebuildTopology(tolerance)
      Return True
    End Function

    ''' <summary>Drops surfaces no face uses and renumbers the faces' surface indices.</summary>
    Public Function CullUnusedSurfaces() As Boolean
      Dim kept As New OnArray(Of OnSurface)
      Dim map As New Dictionary(Of Integer, Integer)
      For Each f As OnBrepFace In m_F
        If Not map.ContainsKey(f.m_si) Then
          map(f.m_si) = kept.Count
          kept.Add(m_S(f.m_si))
        End If
        f.m_si = map(f.m_si)
      Next
      m_S = kept
      Return True
    End Function

    ''' <summary>Closed: every edge has two trims.</summary>
    Public Function IsSolid() As Boolean
      If m_E.Count = 0 Then Return False
      For Each e As OnBrepEdge In m_E
        If e.m_ti.Count <> 2 Then Return False
      Next
      Return True
    End Function

    ''' <summary>+1 when the faces point out, -1 when in, 0 when open.</summary>
    Public Function SolidOrientation() As Integer
      If Not IsSolid() Then Return 0
      Return If(SignedVolume() >= 0, 1, -1)
    End Function

    Public Sub Flip()
      For Each f As OnBrepFace In m_F
        f.m_bRev = Not f.m_bRev
      Next
    End Sub

    ''' <summary>Sum of the faces' areas (inside their loops when trimmed).</summary>
    Public Function Area() As Double
      Dim a As Double = 0
      For Each f As OnBrepFace In m_F
        f.m_brep = Me
        f.Integrate(a, 0)
      Next
      Return a
    End Function

    ''' <summary>Enclosed volume when closed, else 0.</summary>
    Public Function Volume() As Double
      If Not IsSolid() Then Return 0
      Return Math.Abs(SignedVolume())
    End Function

    Private Function SignedVolume() As Double
      Dim a As Double = 0, v As Double = 0
      For Each f As OnBrepFace In m_F
        f.m_brep = Me
        f.Integrate(a, v)
      Next
      Return v
    End Function

    ''' <summary>
    ''' Splits grid faces along grid lines where adjacent cells' normals turn by more than 10
    ''' degrees; trimmed faces stay whole.
    ''' </summary>
    Public Function SplitKinkyFaces() As Boolean
      Dim faces As New List(Of OnBrepFace)(m_F)
      Dim changed As Boolean = False
      m_F = New OnArray(Of OnBrepFace)
      For Each f As OnBrepFace In faces
        Dim s As OnSurface = m_S(f.m_si)
        If f.m_loops.Count > 0 Then m_F.Add(f) : Continue For
        Dim cutsU As List(Of Integer) = Kinks(s, 0), cutsV As List(Of Integer) = Kinks(s, 1)
        If cutsU.Count = 0 AndAlso cutsV.Count = 0 Then m_F.Add(f) : Continue For
        changed = True
        cutsU.Insert(0, 0) : cutsU.Add(s.PointCount(0) - 1)
        cutsV.Insert(0, 0) : cutsV.Add(s.PointCount(1) - 1)
        For a As Integer = 0 To cutsU.Count - 2
          For b As Integer = 0 To cutsV.Count - 2
            Dim piece As New OnNurbsSurface()
            piece.m_grid = New On3dPoint(cutsU(a + 1) - cutsU(a), cutsV(b + 1) - cutsV(b)) {}
            piece.m_u = s.m_u.GetRange(cutsU(a), cutsU(a + 1) - cutsU(a) + 1)
            piece.m_v = s.m_v.GetRange(cutsV(b), cutsV(b + 1) - cutsV(b) + 1)
            For i As Integer = cutsU(a) To cutsU(a + 1)
              For j As Integer = cutsV(b) To cutsV(b + 1)
                piece.m_grid(i - cutsU(a), j - cutsV(b)) = New On3dPoint(s.m_grid(i, j))
              Next
            Next
            NewFace(AddSurface(piece)).m_bRev = f.m_bRev
          Next
        Next
      Next
      If changed Then
        CullUnusedSurfaces()
        RebuildTopology()
      End If
      Return True
    End Function

    ''' <summary>Interior grid lines of a direction across which some pair of cells turns by over 10 degrees.</summary>
    Private Shared Function Kinks(ByVal s As OnSurface, ByVal dir As Integer) As List(Of Integer)
      Dim r As New List(Of Integer)
      Dim limit As Double = Math.Cos(10.0 * Math.PI / 180.0)
      For i As Integer = 1 To s.PointCount(dir) - 2
        For j As Integer = 0 To s.PointCount(1 - dir) - 2
          Dim n0, n1 As On3dVector
          If dir = 0 Then
            n0 = s.NormalAt(0.5 * (s.m_u(i - 1) + s.m_u(i)), 0.5 * (s.m_v(j) + s.m_v(j + 1)))
            n1 = s.NormalAt(0.5 * (s.m_u(i) + s.m_u(i + 1)), 0.5 * (s.m_v(j) + s.m_v(j + 1)))
          Else
            n0 = s.NormalAt(0.5 * (s.m_u(j) + s.m_u(j + 1)), 0.5 * (s.m_v(i - 1) + s.m_v(i)))
            n1 = s.NormalAt(0.5 * (s.m_u(j) + s.m_u(j + 1)), 0.5 * (s.m_v(i) + s.m_v(i + 1)))
          End If
          If n0.Length() > 0 AndAlso n1.Length() > 0 AndAlso n0 * n1 < limit Then r.Add(i) : Exit For
        Next
      Next
      Return r
    End Function

    Public Overrides Function BrepForm() As OnBrep
      Return Duplicate()
    End Function

    Public Overrides Function Transform(ByVal xform As OnXform) As Boolean
      For Each s As OnSurface In m_S
        s.Transform(xform)
      Next
      For Each e As OnBrepEdge In m_E
        e.Transform(xform)
      Next
      For Each v As OnBrepVertex In m_V
        v.m_point = xform.Apply(v.m_point)
      Next
      Return True
    End Function

    ''' <summary>Box of the edges and of the grid points that lie inside the faces.</summary>
    Public Overrides Function BoundingBox() As OnBoundingBox
      Dim bb As New OnBoundingBox()
      For Each e As OnBrepEdge In m_E
        For Each p As On3dPoint In e.m_pts
          bb.Grow(p)
        Next
      Next
      For Each f As OnBrepFace In m_F
        Dim s As OnSurface = m_S(f.m_si)
        For i As Integer = 0 To s.PointCount(0) - 1
          For j As Integer = 0 To s.PointCount(1) - 1
            If f.ContainsUV(s.m_u(i), s.m_v(j)) Then bb.Grow(s.m_grid(i, j))
          Next
        Next
      Next
      Return bb
    End Function
  End Class

  Public Class OnBrep
    Inherits IOnBrep

    Public Sub New()
    End Sub
    Public Sub New(ByVal other As IOnBrep)
      CopyFrom(other)
    End Sub
  End Class

  Public Class IOnBrepFace
    Public m_si As Integer
    Public m_bRev As Boolean
    ''' <summary>Trim loops in the surface's UV (z = 0): the first outer, the rest holes; none when untrimmed.</summary>
    Public m_loops As New List(Of List(Of On3dPoint))
    Public m_brep As IOnBrep

    Public Function SurfaceOf() As OnSurface
      Return m_brep.m_S(m_si)
    End Function

    Public Function Domain(ByVal dir As Integer) As OnInterval
      Return SurfaceOf().Domain(dir)
    End Function
    Public Function SpanCount(ByVal dir As Integer) As Integer
      Return SurfaceOf().SpanCount(dir)
    End Function
    Public Function PointAt(ByVal u As Double, ByVal v As Double) As On3dPoint
      Return SurfaceOf().PointAt(u, v)
    End Function
    Public Function NormalAt(ByVal u As Double, ByVal v As Double) As On3dVector
      Return SurfaceOf().NormalAt(u, v)
    End Function
    Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef u As Double, ByRef v As Double) As Boolean
      Return SurfaceOf().GetClosestPoint(p, u, v)
    End Function

    ''' <summary>The face keeps its loops, now read in the new surface's UV.</summary>
    Public Function ChangeSurface(ByVal si As Integer) As Boolean
      If si < 0 OrElse si >= m_brep.m_S.Count Then Return False
      m_si = si
      Return True
    End Function

    Public Function BrepForm() As OnBrep
      Return m_brep.DuplicateFace(m_brep.m_F.IndexOf(CType(Me, OnBrepFace)), False)
    End Function

    ''' <summary>Inside the outer loop and outside the holes; anywhere in the domain when untrimmed.</summary>
    Public Function ContainsUV(ByVal u As Double, ByVal v As Double) As Boolean
      If m_loops.Count = 0 Then
        Dim du As OnInterval = Domain(0), dv As OnInterval = Domain(1)
        Return u >= du.Min() - 1.0E-09 AndAlso u <= du.Max() + 1.0E-09 AndAlso v >= dv.Min() - 1.0E-09 AndAlso v <= dv.Max() + 1.0E-09
      End If
      If Not InPolygon(m_loops(0), u, v) Then Return False
      For k As Integer = 1 To m_loops.Count - 1
        If InPolygon(m_loops(k), u, v) Then Return False
      Next
      Return True
    End Function

    Public Shared Function InPolygon(ByVal poly As IList(Of On3dPoint), ByVal u As Double, ByVal v As Double) As Boolean
      Dim inside As Boolean = False
      Dim n As Integer = poly.Count
      For i As Integer = 0 To n - 1
        Dim a As On3dPoint = poly(i), b As On3dPoint = poly((i + 1) Mod n)
        If (a.y > v) <> (b.y > v) Then
          If u < a.x + (v - a.y) * (b.x - a.x) / (b.y - a.y) Then inside = Not inside
        End If
      Next
      Return inside
    End Function

    Public Shared Function SignedArea(ByVal poly As IList(Of On3dPoint)) As Double
      Dim a As Double = 0
      For i As Integer = 0 To poly.Count - 1
        Dim p As On3dPoint = poly(i), q As On3dPoint = poly((i + 1) Mod poly.Count)
        a += p.x * q.y - q.x * p.y
      Next
      Return 0.5 * a
    End Function

    ''' <summary>
    ''' The boundary as UV polylines, running counter-clockwise around the face: the four sides of
    ''' the domain when untrimmed, else the outer loop counter-clockwise and the holes clockwise.
    ''' </summary>
    Public Function BoundaryUV() As List(Of List(Of On3dPoint))
      Dim r As New List(Of List(Of On3dPoint))
      If m_loops.Count > 0 Then
        For k As Integer = 0 To m_loops.Count - 1
          Dim l As New List(Of On3dPoint)(m_loops(k))
          If l(0).DistanceTo(l(l.Count - 1)) > 1.0E-12 Then l.Add(l(0))
          If (SignedArea(l) > 0) <> (k = 0) Then l.Reverse()
          r.Add(l)
        Next
        Return r
      End If
      Dim s As OnSurface = SurfaceOf()
      Dim u As List(Of Double) = s.m_u, v As List(Of Double) = s.m_v
      Dim side As List(Of On3dPoint)
      side = New List(Of On3dPoint)
      For i As Integer = 0 To u.Count - 1
        side.Add(New On3dPoint(u(i), v(0), 0))
      Next
      r.Add(side)
      side = New List(Of On3dPoint)
      For j As Integer = 0 To v.Count - 1
        side.Add(New On3dPoint(u(u.Count - 1), v(j), 0))
      Next
      r.Add(side)
      side = New List(Of On3dPoint)
      For i As Integer = u.Count - 1 To 0 Step -1
        side.Add(New On3dPoint(u(i), v(v.Count - 1), 0))
      Next
      r.Add(side)
      side = New List(Of On3dPoint)
      For j As Integer = v.Count - 1 To 0 Step -1
        side.Add(New On3dPoint(u(0), v(j), 0))
      Next
      r.Add(side)
      Return r
    End Function

    ''' <summary>
    ''' Adds the face's area, and its share of the signed enclosed volume (normals by the face's
    ''' orientation), cell by cell; a trimmed cell counts the part of it inside the loops.
    ''' </summary>
    Friend Sub Integrate(ByRef area As Double, ByRef volume As Double)
      Dim s As OnSurface = SurfaceOf()
      For i As Integer = 0 To s.PointCount(0) - 2
        For j As Integer = 0 To s.PointCount(1) - 2
          Dim frac As Double = 1.0
          If m_loops.Count > 0 Then
            Dim cellArea As Double = (s.m_u(i + 1) - s.m_u(i)) * (s.m_v(j + 1) - s.m_v(j))
            If cellArea <= 0 Then Continue For
            Dim inside As Double = 0
            For k As Integer = 0 To m_loops.Count - 1
              Dim a As Double = Math.Abs(SignedArea(ClipToCell(m_loops(k), s.m_u(i), s.m_u(i + 1), s.m_v(j), s.m_v(j + 1))))
              inside += If(k = 0, a, -a)
            Next
            frac = Math.Max(0.0, inside / cellArea)
            If frac = 0 Then Continue For
          End If
          Dim p00 As On3dPoint = s.m_grid(i, j), p10 As On3dPoint = s.m_grid(i + 1, j)
          Dim p11 As On3dPoint = s.m_grid(i + 1, j + 1), p01 As On3dPoint = s.m_grid(i, j + 1)
          For Each tri As On3dPoint() In {New On3dPoint() {p00, p10, p11}, New On3dPoint() {p00, p11, p01}}
            Dim n As On3dVector = OnUtil.ON_CrossProduct(tri(1) - tri(0), tri(2) - tri(0))
            Dim a As Double = 0.5 * n.Length()
            area += a * frac
            If m_bRev Then n.Reverse()
            Dim c As New On3dVector((tri(0).x + tri(1).x + tri(2).x) / 3, (tri(0).y + tri(1).y + tri(2).y) / 3, (tri(0).z + tri(1).z + tri(2).z) / 3)
            volume += (c * n) / 6.0 * frac
          Next
        Next
      Next
    End Sub

    ''' <summary>A polygon clipped to a UV rectangle, one side at a time.</summary>
    Private Shared Function ClipToCell(ByVal poly As List(Of On3dPoint), ByVal u0 As Double, ByVal u1 As Double, ByVal v0 As Double, ByVal v1 As Double) As List(Of On3dPoint)
      Dim r As New List(Of On3dPoint)(poly)
      For side As Integer = 0 To 3
        Dim input As List(Of On3dPoint) = r
        r = New List(Of On3dPoint)
        If input.Count = 0 Then Exit For
        For i As Integer = 0 To input.Count - 1
          Dim p As On3dPoint = input(i), q As On3dPoint = input((i + 1) Mod input.Count)
          Dim dp As Double = SideDistance(p, side, u0, u1, v0, v1), dq As Double = SideDistance(q, side, u0, u1, v0, v1)
          If dp >= 0 Then r.Add(p)
          If (dp >= 0) <> (dq >= 0) Then
            Dim t As Double = dp / (dp - dq)
            r.Add(New On3dPoint(p.x + (q.x - p.x) * t, p.y + (q.y - p.y) * t, 0))
          End If
        Next
      Next
      Return r
    End Function

    Private Shared Function SideDistance(ByVal p As On3dPoint, ByVal side As Integer, ByVal u0 As Double, ByVal u1 As Double, ByVal v0 As Double, ByVal v1 As Double) As Double
      Select Case side
        Case 0 : Return p.x - u0
        Case 1 : Return u1 - p.x
        Case 2 : Return p.y - v0
        Case Else : Return v1 - p.y
      End Select
    End Function
  End Class

  Public Class OnBrepFace
    Inherits IOnBrepFace
  End Class

  Public Class OnBrepEdge
    Inherits OnCurve

    Public m_ti As New List(Of Integer)
    Public m_c3i As Integer
  End Class

  Public Class OnBrepTrim
    Public m_bRev3d As Boolean
    Public m_fi As Integer
    Public m_brep As IOnBrep

    Public ReadOnly Property Face() As OnBrepFace
      Get
        Return m_brep.m_F(m_fi)
      End Get
    End Property
  End Class

  Public Class OnBrepVertex
    Public m_point As On3dPoint

    Public Function Point() As On3dPoint
      Return New On3dPoint(m_point)
    End Function
  End Class

End Namespace
