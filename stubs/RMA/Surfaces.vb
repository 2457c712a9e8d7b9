' Stand-in for the CAD system's SDK (RMA.OpenNURBS surfaces): every surface is a grid of points,
' at least 2 x 2, over one increasing parameter per row and column, bilinear in each cell.

Namespace RMA.OpenNURBS

  Public Class IOnSurface
    Inherits OnGeometry

    ''' <summary>Grid points, m_grid(i, j) at parameters (m_u(i), m_v(j)).</summary>
    Public m_grid As On3dPoint(,) = New On3dPoint(-1, -1) {}
    Public m_u As New List(Of Double)
    Public m_v As New List(Of Double)

    ''' <summary>Sets the grid, spread evenly over the domains (default [0,1] each).</summary>
    Public Sub SetGrid(ByVal grid As On3dPoint(,), Optional ByVal udom As OnInterval = Nothing, Optional ByVal vdom As OnInterval = Nothing)
      Dim nu As Integer = grid.GetLength(0), nv As Integer = grid.GetLength(1)
      m_grid = New On3dPoint(nu - 1, nv - 1) {}
      For i As Integer = 0 To nu - 1
        For j As Integer = 0 To nv - 1
          m_grid(i, j) = New On3dPoint(grid(i, j))
        Next
      Next
      If udom Is Nothing Then udom = New OnInterval(0, 1)
      If vdom Is Nothing Then vdom = New OnInterval(0, 1)
      m_u = New List(Of Double) : m_v = New List(Of Double)
      For i As Integer = 0 To nu - 1
        m_u.Add(udom.ParameterAt(i / (nu - 1)))
      Next
      For j As Integer = 0 To nv - 1
        m_v.Add(vdom.ParameterAt(j / (nv - 1)))
      Next
    End Sub

    Public Function PointCount(ByVal dir As Integer) As Integer
      Return m_grid.GetLength(dir)
    End Function

    Public Function Domain(ByVal dir As Integer) As OnInterval
      Dim p As List(Of Double) = If(dir = 0, m_u, m_v)
      Return New OnInterval(p(0), p(p.Count - 1))
    End Function

    Public Function SpanCount(ByVal dir As Integer) As Integer
      Return PointCount(dir) - 1
    End Function

    Public Function IsValid() As Boolean
      Return PointCount(0) >= 2 AndAlso PointCount(1) >= 2
    End Function

    ''' <summary>Cell index and local 0..1 position of a parameter in one direction.</summary>
    Protected Shared Sub Locate(ByVal p As List(Of Double), ByVal t As Double, ByRef i As Integer, ByRef s As Double)
      i = p.Count - 2
      For k As Integer = 0 To p.Count - 2
        If t < p(k + 1) Then i = k : Exit For
      Next
      Dim span As Double = p(i + 1) - p(i)
      s = If(span = 0, 0.0, (t - p(i)) / span)
    End Sub

    Public Function PointAt(ByVal u As Double, ByVal v As Double) As On3dPoint
      Dim i, j As Integer, s, t As Double
      Locate(m_u, u, i, s)
      Locate(m_v, v, j, t)
      Return Bilinear(i, j, s, t)
    End Function

    Protected Function Bilinear(ByVal i As Integer, ByVal j As Integer, ByVal s As Double, ByVal t As Double) As On3dPoint
      Dim p00 As On3dPoint = m_grid(i, j), p10 As On3dPoint = m_grid(i + 1, j)
      Dim p01 As On3dPoint = m_grid(i, j + 1), p11 As On3dPoint = m_grid(i + 1, j + 1)
      Return New On3dPoint((1 - s) * (1 - t) * p00.x + s * (1 - t) * p10.x + (1 - s) * t * p01.x + s * t * p11.x,
                           (1 - s) * (1 - t) * p00.y + s * (1 - t) * p10.y + (1 - s) * t * p01.y + s * t * p11.y,
                           (1 - s) * (1 - t) * p00.z + s * (1 - t) * p10.z + (1 - s) * t * p01.z + s * t * p11.z)
    End Function

    ''' <summary>Unit normal: the cross product of the cell's partial derivatives.</summary>
    Public Function NormalAt(ByVal u As Double, ByVal v As Double) As On3dVector
      Dim i, j As Integer, s, t As Double
      Locate(m_u, u, i, s)
      Locate(m_v, v, j, t)
      Dim du As On3dVector = Bilinear(i, j, 1, t) - Bilinear(i, j, 0, t)
      Dim dv As On3dVector = Bilinear(i, j, s, 1) - Bilinear(i, j, s, 0)
      Dim n As On3dVector = OnUtil.ON_CrossProduct(du, dv)
      If Not n.Unitize() Then
        ' Degenerate cell side (a pole): use the cell's diagonals instead.
        n = OnUtil.ON_CrossProduct(m_grid(i + 1, j + 1) - m_grid(i, j), m_grid(i, j + 1) - m_grid(i + 1, j))
        n.Unitize()
      End If
      Return n
    End Function

    ''' <summary>Closest point over the cells, each split into two triangles.</summary>
    Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef u As Double, ByRef v As Double) As Boolean
      ' The result is the nearest point on two flat triangles per cell, so on a cell whose four
      ' corners are not coplanar it can lie off the bilinear surface and its (u, v) is only
      ' approximate; openNURBS finds the closest point on the surface itself.
      Dim best As Double = Double.MaxValue
      Dim q As New On3dPoint(p)
      For i As Integer = 0 To PointCount(0) - 2
        For j As Integer = 0 To PointCount(1) - 2
          For tri As Integer = 0 To 1
            Dim a As On3dPoint = m_grid(i, j)
            Dim b As On3dPoint = If(tri = 0, m_grid(i + 1, j), m_grid(i + 1, j + 1))
            Dim c As On3dPoint = If(tri = 0, m_grid(i + 1, j + 1), m_grid(i, j + 1))
            Dim wb, wc As Double
            Dim x As On3dPoint = ClosestOnTriangle(q, a, b, c, wb, wc)
            Dim d As Double = x.DistanceTo(q)
            If d < best - 1.0E-12 Then
              best = d
              ' Local (s, t) of b and c: (1,0),(1,1) or (1,1),(0,1).
              Dim s As Double = If(tri = 0, wb + wc, wb)
              Dim t As Double = If(tri = 0, wc, wb + wc)
              u = m_u(i) + s * (m_u(i + 1) - m_u(i))
              v = m_v(j) + t * (m_v(j + 1) - m_v(j))
            End If
          Next
        Next
      Next
      Return best < Double.MaxValue
    End Function

    ''' <summary>Closest point on triangle abc, with the barycentric weights of b and c.</summary>
    Public Shared Function ClosestOnTriangle(ByVal p As On3dPoint, ByVal a As On3dPoint, ByVal b As On3dPoint, ByVal c As On3dPoint, ByRef wb As Double, ByRef wc As Double) As On3dPoint
      Dim ab As On3dVector = b - a, ac As On3dVector = c - a, ap As On3dVector = p - a
      Dim d1 As Double = ab * ap, d2 As Double = ac * ap
      If d1 <= 0 AndAlso d2 <= 0 Then wb = 0 : wc = 0 : Return New On3dPoint(a)
      Dim bp As On3dVector = p - b
      Dim d3 As Double = ab * bp, d4 As Double = ac * bp
      If d3 >= 0 AndAlso d4 <= d3 Then wb = 1 : wc = 0 : Return New On3dPoint(b)
      Dim vc As Double = d1 * d4 - d3 * d2
      If vc <= 0 AndAlso d1 >= 0 AndAlso d3 <= 0 Then
        Dim w As Double = If(d1 - d3 = 0, 0.0, d1 / (d1 - d3))
        wb = w : wc = 0 : Return a + ab * w
      End If
      Dim cp As On3dVector = p - c
      Dim d5 As Double = ab * cp, d6 As Double = ac * cp
      If d6 >= 0 AndAlso d5 <= d6 Then wb = 0 : wc = 1 : Return New On3dPoint(c)
      Dim vb As Double = d5 * d2 - d1 * d6
      If vb <= 0 AndAlso d2 >= 0 AndAlso d6 <= 0 Then
        Dim w As Double = If(d2 - d6 = 0, 0.0, d2 / (d2 - d6))
        wb = 0 : wc = w : Return a + ac * w
      End If
      Dim va As Double = d3 * d6 - d5 * d4
      If va <= 0 AndAlso (d4 - d3) >= 0 AndAlso (d5 - d6) >= 0 Then
        Dim w As Double = If((d4 - d3) + (d5 - d6) = 0, 0.0, (d4 - d3) / ((d4 - d3) + (d5 - d6)))
        wb = 1 - w : wc = w : Return b + (c - b) * w
      End If
      Dim denom As Double = va + vb + vc
      If denom = 0 Then wb = 0 : wc = 0 : Return New On3dPoint(a)
      wb = vb / denom : wc = vc / denom
      Return a + ab * wb + ac * wc
    End Function

    ''' <summary>Splits at a parameter by inserting a row there; False at or outside the ends.</summary>
    Public Function Split(ByVal dir As Integer, ByVal t As Double, ByRef a As OnSurface, ByRef b As OnSurface) As Boolean
      Dim p As List(Of Double) = If(dir = 0, m_u, m_v)
      If t <= p(0) OrElse t >= p(p.Count - 1) Then Return False
      Dim i As Integer, s As Double
      Locate(p, t, i, s)
      Dim other As Integer = PointCount(1 - dir)
      Dim lo As New List(Of On3dPoint()), hi As New List(Of On3dPoint())
      Dim loT As New List(Of Double), hiT As New List(Of Double)
      For k As Integer = 0 To p.Count - 1
        Dim row(other - 1) As On3dPoint
        For m As Integer = 0 To other - 1
          row(m) = If(dir = 0, m_grid(k, m), m_grid(m, k))
        Next
        If p(k) < t Then lo.Add(row) : loT.Add(p(k))
        If p(k) > t Then hi.Add(row) : hiT.Add(p(k))
      Next
      Dim cut(other - 1) As On3dPoint
      For m As Integer = 0 To other - 1
        cut(m) = If(dir = 0, PointAt(t, m_v(m)), PointAt(m_u(m), t))
      Next
      lo.Add(cut) : loT.Add(t)
      hi.Insert(0, cut) : hiT.Insert(0, t)
      a = FromRows(dir, lo, loT)
      b = FromRows(dir, hi, hiT)
      Return True
    End Function

    Private Function FromRows(ByVal dir As Integer, ByVal rows As List(Of On3dPoint()), ByVal ts As List(Of Double)) As OnSurface
      Dim other As Integer = rows(0).Length
      Dim r As New OnNurbsSurface()
      r.m_grid = If(dir = 0, New On3dPoint(rows.Count - 1, other - 1) {}, New On3dPoint(other - 1, rows.Count - 1) {})
      For k As Integer = 0 To rows.Count - 1
        For m As Integer = 0 To other - 1
          If dir = 0 Then r.m_grid(k, m) = New On3dPoint(rows(k)(m)) Else r.m_grid(m, k) = New On3dPoint(rows(k)(m))
        Next
      Next
      If dir = 0 Then
        r.m_u = New List(Of Double)(ts) : r.m_v = New List(Of Double)(m_v)
      Else
        r.m_u = New List(Of Double)(m_u) : r.m_v = New List(Of Double)(ts)
      End If
      Return r
    End Function

    ''' <summary>Each grid point moved along the surface normal there.</summary>
    Public Function Offset(ByVal distance As Double, ByVal tolerance As Double, ByRef max_deviation As Double) As OnSurface
      ' The tolerance argument is never read and max_deviation is always 0, unlike openNURBS,
      ' whose offset is fitted to within the tolerance and reports the deviation it reached.
      Dim r As OnSurface = DuplicateSurface()
      For i As Integer = 0 To PointCount(0) - 1
        For j As Integer = 0 To PointCount(1) - 1
          Dim n As On3dVector = GridNormal(i, j)
          r.m_grid(i, j) = m_grid(i, j) + n * distance
        Next
      Next
      max_deviation = 0
      Return r
    End Function

    ''' <summary>Average normal of the cells around a grid point.</summary>
    Public Function GridNormal(ByVal i As Integer, ByVal j As Integer) As On3dVector
      Dim n As New On3dVector(0, 0, 0)
      For di As Integer = -1 To 0
        For dj As Integer = -1 To 0
          Dim ci As Integer = i + di, cj As Integer = j + dj
          If ci < 0 OrElse cj < 0 OrElse ci > PointCount(0) - 2 OrElse cj > PointCount(1) - 2 Then Continue For
          n = n + NormalAt(0.5 * (m_u(ci) + m_u(ci + 1)), 0.5 * (m_v(cj) + m_v(cj + 1)))
        Next
      Next
      n.Unitize()
      Return n
    End Function

    Public Overrides Function Transform(ByVal xform As OnXform) As Boolean
      For i As Integer = 0 To PointCount(0) - 1
        For j As Integer = 0 To PointCount(1) - 1
          m_grid(i, j) = xform.Apply(m_grid(i, j))
        Next
      Next
      Return True
    End Function

    Public Overrides Function BoundingBox() As OnBoundingBox
      Dim bb As New OnBoundingBox()
      For Each p As On3dPoint In m_grid
        bb.Grow(p)
      Next
      Return bb
    End Function

    Public Function DuplicateSurface() As OnSurface
      Dim r As New OnNurbsSurface()
      r.m_grid = New On3dPoint(PointCount(0) - 1, PointCount(1) - 1) {}
      For i As Integer = 0 To PointCount(0) - 1
        For j As Integer = 0 To PointCount(1) - 1
          r.m_grid(i, j) = New On3dPoint(m_grid(i, j))
        Next
      Next
      r.m_u = New List(Of Double)(m_u)
      r.m_v = New List(Of Double)(m_v)
      Return r
    End Function

    ''' <summary>A brep of one untrimmed face on a copy of this surface.</summary>
    Public Overrides Function BrepForm() As OnBrep
      Dim b As New OnBrep()
      b.NewFace(b.AddSurface(DuplicateSurface()))
      b.RebuildTopology()
      Return b
    End Function

    ''' <summary>A checksum of the grid and its parameters: equal surfaces give equal values.</summary>
    Public Function DataCRC(ByVal current_remainder As Integer) As Integer
      Dim h As Long = current_remainder
      For Each p As On3dPoint In m_grid
        h = (h * 31 + p.x.GetHashCode()) Mod 2147483647L
        h = (h * 31 + p.y.GetHashCode()) Mod 2147483647L
        h = (h * 31 + p.z.GetHashCode()) Mod 2147483647L
      Next
      For Each t As Double In m_u
        h = (h * 31 + t.GetHashCode()) Mod 2147483647L
      Next
      For Each t As Double In m_v
        h = (h * 31 + t.GetHashCode()) Mod 2147483647L
      Next
      Return CInt(h)
    End Function

    ''' <summary>Bytes held by the grid and its parameters.</summary>
    Public Function SizeOf() As Integer
      Return m_grid.Length * 24 + (m_u.Count + m_v.Count) * 8
    End Function
  End Class

  Public Class OnSurface
    Inherits IOnSurface
  End Class

  Public Class OnNurbsSurface
    Inherits OnSurface

    Public Sub New()
    End Sub
    Public Sub New(ByVal grid As On3dPoint(,), Optional ByVal udom As OnInterval = Nothing, Optional ByVal vdom As OnInterval = Nothing)
      SetGrid(grid, udom, vdom)
    End Sub

    ''' <summary>Ruled between two curves, both resampled at the union of their normalised breaks; 1 on success.</summary>
    Public Function CreateRuledSurface(ByVal curveA As IOnCurve, ByVal curveB As IOnCurve) As Integer
      If curveA Is Nothing OrElse curveB Is Nothing OrElse curveA.m_pts.Count < 2 OrElse curveB.m_pts.Count < 2 Then Return 0
      Dim us As List(Of Double) = RMA.Rhino.RhUtil.UnionParams({curveA, curveB})
      Dim rows As New List(Of List(Of On3dPoint)) From {RMA.Rhino.RhUtil.SampleAt(curveA, us), RMA.Rhino.RhUtil.SampleAt(curveB, us)}
      SetGrid(RMA.Rhino.RhUtil.GridOf(rows), curveA.Domain(), New OnInterval(0, 1))
      Return 1
    End Function
  End Class

  ''' <summary>A plane with extents in its x and y directions; the extents are the domains.</summary>
  Public Class OnPlaneSurface
    Inherits OnSurface

    Public m_plane As OnPlane

    Public Sub New(ByVal plane As IOnPlane)
      m_plane = New OnPlane(plane)
      SetExtents(0, New OnInterval(0, 1))
      SetExtents(1, New OnInterval(0, 1))
    End Sub

    ''' <summary>
    ''' A reversed interval is sorted by Min and Max and a zero-length one is kept, both returning
    ''' True, and a dir other than 0 or 1 sets nothing yet still returns True; openNURBS returns
    ''' false unless the extents strictly increase and dir is 0 or 1.
    ''' </summary>
    Public Function SetExtents(ByVal dir As Integer, ByVal extents As OnInterval) As Boolean
      If dir = 0 Then m_u = New List(Of Double)(New Double() {extents.Min(), extents.Max()})
      If dir = 1 Then m_v = New List(Of Double)(New Double() {extents.Min(), extents.Max()})
      If m_grid.Length = 0 Then m_grid = New On3dPoint(1, 1) {}
      If m_u.Count = 0 OrElse m_v.Count = 0 Then Return True
      For i As Integer = 0 To 1
        For j As Integer = 0 To 1
          m_grid(i, j) = m_plane.PointAt(m_u(i), m_v(j))
        Next
      Next
      Return True
    End Function

    Public Overrides Function Transform(ByVal xform As OnXform) As Boolean
      m_plane.Transform(xform)
      Return MyBase.Transform(xform)
    End Function
  End Class

End Namespace
