' Stand-in for the node editor's SDK: the line and placement helpers that the intersection
' components call.

Namespace Grasshopper.Kernel.Parameters

  Partial Public Class Param_Line
    ''' <summary>
    ''' The infinite line through the segment, clipped to the box grown by a small margin (a
    ''' thousandth of its diagonal plus 0.01, so that a flat box still gives a segment through it);
    ''' Nothing when the line misses the box or has no direction.
    ''' </summary>
    Public Shared Function LineThroughBox(ByVal line As IOnLine, ByVal box As IOnBoundingBox) As OnLine
      If line Is Nothing OrElse box Is Nothing OrElse Not box.IsValid() Then Return Nothing
      Dim d As On3dVector = line.Direction()
      If d.Length() <= 0 Then Return Nothing
      Dim pad As Double = 0.001 * box.Diagonal().Length() + 0.01
      Dim o As Double() = {line.from.x, line.from.y, line.from.z}
      Dim v As Double() = {d.x, d.y, d.z}
      Dim lo As Double() = {box.m_min.x - pad, box.m_min.y - pad, box.m_min.z - pad}
      Dim hi As Double() = {box.m_max.x + pad, box.m_max.y + pad, box.m_max.z + pad}
      Dim t0 As Double = Double.NegativeInfinity, t1 As Double = Double.PositiveInfinity
      For k As Integer = 0 To 2
        If v(k) = 0 Then
          If o(k) < lo(k) OrElse o(k) > hi(k) Then Return Nothing
          Continue For
        End If
        Dim a As Double = (lo(k) - o(k)) / v(k), b As Double = (hi(k) - o(k)) / v(k)
        t0 = Math.Max(t0, Math.Min(a, b))
        t1 = Math.Min(t1, Math.Max(a, b))
      Next
      If t0 >= t1 Then Return Nothing
      Return New OnLine(line.from + d * t0, line.from + d * t1)
    End Function
  End Class

End Namespace

Namespace Grasshopper.Kernel.Geometry

  ''' <summary>
  ''' Moves geometry near the origin for robust computation, and back: a translation by minus the
  ''' box centre when that centre is farther than 1000 units from the origin.
  ''' </summary>
  Public Class GH_SanityXForm
    Private m_sane As OnXform
    Private m_insane As OnXform

    ''' <summary>Sets up the move for the box; False (and no move) when its centre is within 1000 units of the origin.</summary>
    Public Function CreateSanityXForms(ByVal box As IOnBoundingBox) As Boolean
      m_sane = Nothing : m_insane = Nothing
      If box Is Nothing OrElse Not box.IsValid() Then Return False
      Dim c As On3dPoint = box.Center()
      If c.DistanceTo(New On3dPoint(0, 0, 0)) <= 1000 Then Return False
      m_sane = New OnXform()
      m_sane.Translation(New On3dVector(-c.x, -c.y, -c.z))
      m_insane = New OnXform()
      m_insane.Translation(New On3dVector(c.x, c.y, c.z))
      Return True
    End Function
    Public Sub MakeSane(ByVal geometry As OnGeometry)
      If m_sane IsNot Nothing AndAlso geometry IsNot Nothing Then geometry.Transform(m_sane)
    End Sub
    Public Sub MakeSane(ByVal plane As OnPlane)
      If m_sane IsNot Nothing AndAlso plane IsNot Nothing Then plane.Transform(m_sane)
    End Sub
    Public Sub MakeInsane(ByVal geometry As OnGeometry)
      If m_insane IsNot Nothing AndAlso geometry IsNot Nothing Then geometry.Transform(m_insane)
    End Sub
  End Class

End Namespace
