' Stand-in for the CAD system's SDK (RMA.OpenNURBS curves, RMA.Rhino poly-edges): every curve is a
' polyline whose parameter runs linearly along each segment, between one parameter per point.

Namespace RMA.OpenNURBS

  ''' <summary>
  ''' Models every curve (line, arc, poly-edge or plain) as a polyline with one increasing parameter
  ''' per point, so lengths, tangents, closest points and intersections come from straight segments
  ''' rather than from exact geometry. Evaluation finds the segment that holds a parameter and
  ''' interpolates linearly within it. Subclasses differ only in how they build the points, and
  ''' every editing method rewrites the same shared point and parameter lists.
  ''' </summary>
  Public Class IOnCurve
    Inherits OnGeometry

    ''' <summary>The polyline's points, and one increasing parameter per point.</summary>
    Public m_pts As New List(Of On3dPoint)
    Public m_t As New List(Of Double)

    ''' <summary>Sets the points, spread evenly per segment over the domain.</summary>
    Public Sub SetPoints(ByVal points As IEnumerable(Of On3dPoint), Optional ByVal domain As OnInterval = Nothing)
      m_pts = New List(Of On3dPoint)
      For Each p As On3dPoint In points
        m_pts.Add(New On3dPoint(p))
      Next
      If domain Is Nothing Then domain = New OnInterval(0, 1)
      m_t = New List(Of Double)
      Dim n As Integer = Math.Max(m_pts.Count - 1, 1)
      For i As Integer = 0 To m_pts.Count - 1
        m_t.Add(domain.ParameterAt(i / n))
      Next
    End Sub

    Public Function Domain() As OnInterval
      If m_t.Count = 0 Then Return New OnInterval(0, 1)
      Return New OnInterval(m_t(0), m_t(m_t.Count - 1))
    End Function

    Public Function IsValid() As Boolean
      If m_pts.Count < 2 Then Return False
      Dim len As Double
      GetLength(len)
      Return len > 0
    End Function

    Public Function IsClosed() As Boolean
      If m_pts.Count < 4 Then Return False
      Return m_pts(0).DistanceTo(m_pts(m_pts.Count - 1)) <= 1.0E-10
    End Function

    Public Function IsPlanar() As Boolean
      Dim pl As OnPlane = Nothing
      Return FitPlane(m_pts, pl, 1.0E-08)
    End Function

    ''' <summary>Index of the segment holding t, clamped to the first and last segments.</summary>
    Protected Function SegmentAt(ByVal t As Double) As Integer
      Dim n As Integer = m_pts.Count - 1
      For i As Integer = 0 To n - 1
        If t < m_t(i + 1) Then Return i
      Next
      Return Math.Max(n - 1, 0)
    End Function

    Public Function PointAt(ByVal t As Double) As On3dPoint
      If m_pts.Count = 1 Then Return New On3dPoint(m_pts(0))
      Dim i As Integer = SegmentAt(t)
      Dim span As Double = m_t(i + 1) - m_t(i)
      Dim s As Double = If(span = 0, 0.0, (t - m_t(i)) / span)
      s = Math.Max(0.0, Math.Min(1.0, s))
      Return m_pts(i) + (m_pts(i + 1) - m_pts(i)) * s
    End Function

    Public Function PointAtStart() As On3dPoint
      Return New On3dPoint(m_pts(0))
    End Function

    Public Function PointAtEnd() As On3dPoint
      Return New On3dPoint(m_pts(m_pts.Count - 1))
    End Function

    ''' <summary>Unit direction of the segment at t; zero-length segments are passed over.</summary>
    Public Function TangentAt(ByVal t As Double) As On3dVector
      Dim i As Integer = SegmentAt(t)
      For k As Integer = i To m_pts.Count - 2
        Dim v As On3dVector = m_pts(k + 1) - m_pts(k)
        If v.Unitize() Then Return v
      Next
      For k As Integer = i - 1 To 0 Step -1
        Dim v As On3dVector = m_pts(k + 1) - m_pts(k)
        If v.Unitize() Then Return v
      Next
      Return New On3dVector(0, 0, 0)
    End Function

    Public Function GetLength(ByRef length As Double) As Boolean
      length = 0
      For i As Integer = 0 To m_pts.Count - 2
        length += m_pts(i).DistanceTo(m_pts(i + 1))
      Next
      Return m_pts.Count > 1
    End Function

    Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
      If m_pts.Count = 0 Then Return False
      Dim best As Double = Double.MaxValue
      For i As Integer = 0 To Math.Max(m_pts.Count - 2, 0)
        Dim a As On3dPoint = m_pts(i)
        Dim b As On3dPoint = m_pts(Math.Min(i + 1, m_pts.Count - 1))
        Dim ab As On3dVector = b - a
        Dim l2 As Double = ab * ab
        Dim s As Double = 0
        If l2 > 0 Then s = Math.Max(0.0, Math.Min(1.0, ((New On3dPoint(p) - a) * ab) / l2))
        Dim q As On3dPoint = a + ab * s
        Dim d As Double = q.DistanceTo(p)
        If d < best Then
          best = d
          t = m_t(i) + s * (m_t(Math.Min(i + 1, m_t.Count - 1)) - m_t(i))
        End If
      Next
      Return True
    End Function

    ''' <summary>Reverses the direction; the domain stays and parameters are mirrored in it.</summary>
    Public Function Reverse() As Boolean
      ' The SDK gives a reversed curve the domain [-b, -a]; this stub keeps [a, b] and mirrors
      ' each parameter inside it, so parameters read after a reversal differ from the SDK's.
      Dim t0 As Double = m_t(0), t1 As Double = m_t(m_t.Count - 1)
      m_pts.Reverse()
      Dim nt As New List(Of Double)
      For i As Integer = m_t.Count - 1 To 0 Step -1
        nt.Add(t0 + t1 - m_t(i))
      Next
      m_t = nt
      Return True
    End Function

    ''' <summary>Makes a closed curve start at t; the domain keeps its length.</summary>
    Public Function ChangeClosedCurveSeam(ByVal t As Double) As Boolean
      If Not IsClosed() Then Return False
      Dim dom As OnInterval = Domain()
      If t <= dom.m_t(0) OrElse t >= dom.m_t(1) Then Return True
      Dim len As Double = dom.Length()
      Dim seam As On3dPoint = PointAt(t)
      Dim i As Integer = SegmentAt(t)
      Dim pts As New List(Of On3dPoint), ts As New List(Of Double)
      pts.Add(seam) : ts.Add(t)
      For k As Integer = i + 1 To m_pts.Count - 1
        pts.Add(m_pts(k)) : ts.Add(m_t(k))
      Next
      For k As Integer = 1 To i
        If m_t(k) < t Then pts.Add(m_pts(k)) : ts.Add(m_t(k) + len)
      Next
      pts.Add(New On3dPoint(seam)) : ts.Add(t + len)
      m_pts = pts
      m_t = New List(Of Double)
      For Each v As Double In ts
        m_t.Add(v - (t - dom.m_t(0)))
      Next
      Return True
    End Function

    ''' <summary>Keeps the part between the interval's ends; the domain becomes that interval.</summary>
    Public Function Trim(ByVal interval As OnInterval) As Boolean
      Dim a As Double = interval.Min(), b As Double = interval.Max()
      If b <= a Then Return False
      Dim pts As New List(Of On3dPoint), ts As New List(Of Double)
      pts.Add(PointAt(a)) : ts.Add(a)
      For i As Integer = 0 To m_pts.Count - 1
        If m_t(i) > a AndAlso m_t(i) < b Then pts.Add(New On3dPoint(m_pts(i))) : ts.Add(m_t(i))
      Next
      pts.Add(PointAt(b)) : ts.Add(b)
      m_pts = pts
      m_t = ts
      Return True
    End Function

    Public Overrides Function Transform(ByVal xform As OnXform) As Boolean
      For i As Integer = 0 To m_pts.Count - 1
        m_pts(i) = xform.Apply(m_pts(i))
      Next
      Return True
    End Function

    Public Overrides Function BoundingBox() As OnBoundingBox
      Return New OnBoundingBox(m_pts)
    End Function

    Public Function DuplicateCurve() As OnCurve
      ' Always yields a plain OnCurve copy, where the SDK's DuplicateCurve gives an object of the
      ' source's own class, such as an arc curve.
      Dim c As New OnCurve()
      c.CopyFrom(Me)
      Return c
    End Function

    Protected Sub CopyFrom(ByVal other As IOnCurve)
      m_pts = New List(Of On3dPoint)
      For Each p As On3dPoint In other.m_pts
        m_pts.Add(New On3dPoint(p))
      Next
      m_t = New List(Of Double)(other.m_t)
    End Sub

    ''' <summary>The polyline as a degree-1 NURBS curve: its points are the control points.</summary>
    Public Function NurbsCurve() As OnNurbsCurve
      ' For any source curve, the control points are just the polyline's points at degree 1, where
      ' the SDK turns an arc into an exact rational NURBS.
      Dim c As New OnNurbsCurve()
      c.CopyFrom(Me)
      Return c
    End Function

    ''' <summary>
    ''' Intersection events with another curve: points where segments cross within the tolerance,
    ''' and overlaps where collinear segments share a stretch.
    ''' </summary>
    Public Function IntersectCurve(ByVal other As IOnCurve, ByVal events As ArrayOnX_EVENT, Optional ByVal tolerance As Double = 0.001) As Integer
      Dim pts As New List(Of IOnX_EVENT), laps As New List(Of IOnX_EVENT)
      For i As Integer = 0 To m_pts.Count - 2
        Dim a0 As On3dPoint = m_pts(i), a1 As On3dPoint = m_pts(i + 1)
        Dim da As On3dVector = a1 - a0
        Dim la As Double = da.Length()
        If la <= 0 Then Continue For
        For j As Integer = 0 To other.m_pts.Count - 2
          Dim b0 As On3dPoint = other.m_pts(j), b1 As On3dPoint = other.m_pts(j + 1)
          Dim db As On3dVector = b1 - b0
          Dim lb As Double = db.Length()
          If lb <= 0 Then Continue For
          Dim ta As Double() = {m_t(i), m_t(i + 1)}, tb As Double() = {other.m_t(j), other.m_t(j + 1)}
          If OnUtil.ON_CrossProduct(da, db).Length() <= 1.0E-09 * la * lb Then
            ' Parallel: an overlap when b lies on a's line and their spans share a stretch.
            If OnUtil.ON_CrossProduct(da, b0 - a0).Length() / la > tolerance Then Continue For
            Dim s0 As Double = ((b0 - a0) * da) / (la * la), s1 As Double = ((b1 - a0) * da) / (la * la)
            Dim lo As Double = Math.Max(0.0, Math.Min(s0, s1)), hi As Double = Math.Min(1.0, Math.Max(s0, s1))
            If (hi - lo) * la < -tolerance Then Continue For
            Dim e As New IOnX_EVENT()
            Dim w0 As Double = ((a0 + da * lo) - b0) * db / (lb * lb), w1 As Double = ((a0 + da * hi) - b0) * db / (lb * lb)
            e.m_a = {Lerp(ta, lo), Lerp(ta, hi)}
            e.m_b = {Lerp(tb, w0), Lerp(tb, w1)}
            If (hi - lo) * la > tolerance Then
              e.m_type = IOnX_EVENT.TYPE.ccx_overlap : laps.Add(e)
            Else
              e.m_type = IOnX_EVENT.TYPE.ccx_point : pts.Add(e)
            End If
            Continue For
          End If
          ' Closest points of the two segments; a point event when they are within the tolerance.
          Dim r As On3dVector = a0 - b0
          Dim aa As Double = da * da, bb As Double = da * db, cc As Double = db * db, dd As Double = da * r, ee As Double = db * r
          Dim den As Double = aa * cc - bb * bb
          Dim s As Double = Math.Max(0.0, Math.Min(1.0, (bb * ee - cc * dd) / den))
          Dim t As Double = (bb * s + ee) / cc
          If t < 0 Then t = 0 : s = Math.Max(0.0, Math.Min(1.0, -dd / aa))
          If t > 1 Then t = 1 : s = Math.Max(0.0, Math.Min(1.0, (bb - dd) / aa))
          If (a0 + da * s).DistanceTo(b0 + db * t) > tolerance Then Continue For
          Dim pe As New IOnX_EVENT()
          pe.m_type = IOnX_EVENT.TYPE.ccx_point
          pe.m_a = {Lerp(ta, s), 0.0}
          pe.m_b = {Lerp(tb, t), 0.0}
          pe.m_a(1) = pe.m_a(0) : pe.m_b(1) = pe.m_b(0)
          pts.Add(pe)
        Next
      Next
      ' Overlaps on consecutive segments that continue each other become one overlap.
      laps.Sort(Function(x, y) x.m_a(0).CompareTo(y.m_a(0)))
      Dim merged As New List(Of IOnX_EVENT)
      For Each e As IOnX_EVENT In laps
        Dim last As IOnX_EVENT = If(merged.Count > 0, merged(merged.Count - 1), Nothing)
        If last IsNot Nothing AndAlso PointAt(last.m_a(1)).DistanceTo(PointAt(e.m_a(0))) <= tolerance AndAlso other.PointAt(last.m_b(1)).DistanceTo(other.PointAt(e.m_b(0))) <= tolerance Then
          last.m_a(1) = e.m_a(1) : last.m_b(1) = e.m_b(1)
        Else
          merged.Add(e)
        End If
      Next
      ' Points inside or at the ends of an overlap, and repeats of a point (at shared vertices), go.
      Dim kept As New List(Of IOnX_EVENT)
      For Each e As IOnX_EVENT In pts
        Dim p As On3dPoint = PointAt(e.m_a(0))
        Dim drop As Boolean = False
        For Each o As IOnX_EVENT In merged
          If e.m_a(0) >= o.m_a(0) - 1.0E-12 AndAlso e.m_a(0) <= o.m_a(1) + 1.0E-12 Then drop = True : Exit For
          If p.DistanceTo(PointAt(o.m_a(0))) <= tolerance OrElse p.DistanceTo(PointAt(o.m_a(1))) <= tolerance Then drop = True : Exit For
        Next
        For Each o As IOnX_EVENT In kept
          If drop Then Exit For
          If p.DistanceTo(PointAt(o.m_a(0))) <= tolerance Then drop = True
        Next
        If Not drop Then kept.Add(e)
      Next
      kept.AddRange(merged)
      kept.Sort(Function(x, y) x.m_a(0).CompareTo(y.m_a(0)))
      events.AddRange(kept)
      Return kept.Count
    End Function

    ''' <summary>The parameter at a normalised position of a segment's span, exact at its ends.</summary>
    Private Shared Function Lerp(ByVal span As Double(), ByVal s As Double) As Double
      If s <= 0 Then Return span(0)
      If s >= 1 Then Return span(1)
      Return span(0) + s * (span(1) - span(0))
    End Function

    Public Overrides Function ToString() As String
      Dim len As Double
      GetLength(len)
      Return String.Format("Curve ({0} points, {1}, length {2}) {3} to {4}", m_pts.Count, If(IsClosed(), "closed", "open"), IOn3dPoint.Fmt(len), PointAtStart(), PointAtEnd())
    End Function

    ''' <summary>Least-squares plane through points (centroid and smallest-spread normal).</summary>
    Public Shared Function FitPlane(ByVal pts As IList(Of On3dPoint), ByRef plane As OnPlane, ByVal tolerance As Double) As Boolean
      If pts.Count < 1 Then Return False
      Dim c As New On3dPoint(0, 0, 0)
      For Each p As On3dPoint In pts
        c.x += p.x / pts.Count : c.y += p.y / pts.Count : c.z += p.z / pts.Count
      Next
      ' Normal from Newell's method on the polygon, falling back to the covariance's weakest axis.
      Dim n As New On3dVector(0, 0, 0)
      For i As Integer = 0 To pts.Count - 1
        Dim a As On3dPoint = pts(i), b As On3dPoint = pts((i + 1) Mod pts.Count)
        n.x += (a.y - b.y) * (a.z + b.z)
        n.y += (a.z - b.z) * (a.x + b.x)
        n.z += (a.x - b.x) * (a.y + b.y)
      Next
      If Not n.Unitize() Then
        n = WeakestAxis(pts, c)
        If n Is Nothing Then n = New On3dVector(0, 0, 1)
      End If
      plane = New OnPlane(c, n)
      For Each p As On3dPoint In pts
        If Math.Abs((p - c) * n) > tolerance Then Return False
      Next
      Return True
    End Function

    Private Shared Function WeakestAxis(ByVal pts As IList(Of On3dPoint), ByVal c As On3dPoint) As On3dVector
      ' Among sampled directions, the one along which the points spread least.
      Dim best As On3dVector = Nothing, bestSpread As Double = Double.MaxValue
      For i As Integer = 0 To 18
        For j As Integer = 0 To 36
          Dim th As Double = Math.PI * i / 18, ph As Double = 2 * Math.PI * j / 36
          Dim d As New On3dVector(Math.Sin(th) * Math.Cos(ph), Math.Sin(th) * Math.Sin(ph), Math.Cos(th))
          Dim s As Double = 0
          For Each p As On3dPoint In pts
            Dim k As Double = (p - c) * d
            s += k * k
          Next
          If s < bestSpread - 1.0E-12 Then bestSpread = s : best = d
        Next
      Next
      Return best
    End Function
  End Class

  Public Class OnCurve
    Inherits IOnCurve

    Public Sub New()
    End Sub
    Public Sub New(ByVal points As IEnumerable(Of On3dPoint), Optional ByVal domain As OnInterval = Nothing)
      SetPoints(points, domain)
    End Sub
  End Class

  Public Class OnLineCurve
    Inherits OnCurve

    Public Sub New()
    End Sub
    Public Sub New(ByVal a As IOn3dPoint, ByVal b As IOn3dPoint)
      SetPoints({New On3dPoint(a), New On3dPoint(b)})
    End Sub
    Public Sub New(ByVal line As IOnLine)
      Me.New(line.from, line.[to])
    End Sub
  End Class

  ''' <summary>An arc or circle sampled with 64 segments a full turn.</summary>
  Public Class OnArcCurve
    Inherits OnCurve

    Public Sub New(ByVal circle As OnCircle)
      Dim a0 As Double = 0, a1 As Double = 2 * Math.PI
      If TypeOf circle Is OnArc Then
        a0 = CType(circle, OnArc).angle.m_t(0) : a1 = CType(circle, OnArc).angle.m_t(1)
      End If
      ' The SDK's arc curve is exact; this stub samples ceil(sweep / 2π × 64) segments, so a
      ' quarter arc of π/2 gets 16, and points between samples lie off the true circle.
      Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Abs(a1 - a0) / (2 * Math.PI) * 64 - 1.0E-09)))
      Dim pts As New List(Of On3dPoint)
      For i As Integer = 0 To n
        Dim a As Double = a0 + (a1 - a0) * i / n
        pts.Add(circle.plane.PointAt(circle.radius * Math.Cos(a), circle.radius * Math.Sin(a)))
      Next
      If TypeOf circle IsNot OnArc Then pts(n) = New On3dPoint(pts(0))
      SetPoints(pts)
    End Sub
  End Class

  Public Class OnNurbsCurve
    Inherits OnCurve

    Public Function CVCount() As Integer
      Return m_pts.Count
    End Function

    Public Function GetCV(ByVal i As Integer, ByVal point As On3dPoint) As Boolean
      If i < 0 OrElse i >= m_pts.Count Then Return False
      point.x = m_pts(i).x : point.y = m_pts(i).y : point.z = m_pts(i).z
      Return True
    End Function
  End Class

  Public Class IOnX_EVENT
    Public Enum TYPE
      no_x_event = 0
      ccx_point = 1
      ccx_overlap = 2
    End Enum

    Public m_type As TYPE
    ''' <summary>Parameters on the first curve (one for a point, two for an overlap).</summary>
    Public m_a As Double() = {0.0, 0.0}
    ''' <summary>Parameters on the second curve.</summary>
    Public m_b As Double() = {0.0, 0.0}
  End Class

  Public Class ArrayOnX_EVENT
    Inherits List(Of IOnX_EVENT)
  End Class

End Namespace

Namespace RMA.Rhino

  ''' <summary>A chain of curves appended end to end, as one polyline.</summary>
  Public Class MRhinoPolyEdge
    Inherits RMA.OpenNURBS.OnCurve

    Public Sub Append(ByVal curve As RMA.OpenNURBS.IOnCurve)
      If curve Is Nothing OrElse curve.m_pts.Count = 0 Then Return
      If m_pts.Count = 0 Then
        CopyFrom(curve)
        Return
      End If
      Dim shift As Double = m_t(m_t.Count - 1) - curve.m_t(0)
      Dim first As Integer = If(curve.m_pts(0).DistanceTo(m_pts(m_pts.Count - 1)) <= 1.0E-10, 1, 0)
      If first = 0 Then shift += 1.0E-09
      For i As Integer = first To curve.m_pts.Count - 1
        m_pts.Add(New RMA.OpenNURBS.On3dPoint(curve.m_pts(i)))
        m_t.Add(curve.m_t(i) + shift)
      Next
    End Sub
  End Class

End Namespace
