' Splits two closed planar curves at their mutual intersections and classifies each piece against
' the other curve, so that union, difference and intersection outlines can be built by choosing
' pieces. The constructor must call ComputeSegments before DetermineInclusion, because
' classification reads the segment lists that splitting fills. Each relation list is built in the
' same order as its segment list, and the Segments_ functions rely on matching indices. The
' Region_ functions pass the chosen pieces to Rhino's curve merge to join them into outlines.
Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports RMA.OpenNURBS

Namespace SolidComponents
  Public Class CurveRegionTopology
    ''' <summary>
    ''' These fields hold the two input curves as passed in; splitting works on duplicates of them.
    ''' </summary>
    Private m_crv_a As IOnCurve
    Private m_crv_b As IOnCurve
    ''' <summary>
    ''' Pieces of curve A, cut at the parameters where it meets B and kept in increasing parameter
    ''' order.
    ''' </summary>
    Private m_seg_a As List(Of OnCurve)
    Private m_seg_b As List(Of OnCurve)
    ''' <summary>
    ''' The relation of each A piece to curve B, at the same index as the piece in m_seg_a.
    ''' </summary>
    Private m_top_a As List(Of TopologicalRelation)
    Private m_top_b As List(Of TopologicalRelation)

    Public Sub New(ByVal A As IOnCurve, ByVal B As IOnCurve)
      If A Is Nothing Then
        Throw New ArgumentNullException("A")
      End If
      If B Is Nothing Then
        Throw New ArgumentNullException("B")
      End If

      m_crv_a = A
      m_crv_b = B

      'compute
      ComputeSegments()
      DetermineInclusion()
    End Sub

#Region "PROPERTIES"
    Public ReadOnly Property CurveA As IOnCurve
      Get
        Return m_crv_a
      End Get
    End Property
    Public ReadOnly Property CurveB As IOnCurve
      Get
        Return m_crv_b
      End Get
    End Property
    Public ReadOnly Property SegmentsA As List(Of OnCurve)
      Get
        Return m_seg_a
      End Get
    End Property
    Public ReadOnly Property SegmentsB As List(Of OnCurve)
      Get
        Return m_seg_b
      End Get
    End Property
    Public ReadOnly Property TopologyA As List(Of TopologicalRelation)
      Get
        Return m_top_a
      End Get
    End Property
    Public ReadOnly Property TopologyB As List(Of TopologicalRelation)
      Get
        Return m_top_b
      End Get
    End Property
#End Region

#Region "SEGMENTS"
    ''' <summary>
    ''' A minus B keeps A's pieces that are not inside B and B's pieces that are inside A. For two
    ''' overlapping circles, that gives A's outer arc plus B's arc within A, which outlines the
    ''' crescent.
    ''' </summary>
    Public Function Segments_Subtraction() As List(Of OnCurve)
      Dim list_sol As New List(Of OnCurve)(100)
      For i As Int32 = 0 To m_seg_a.Count - 1
        If m_top_a(i) <> TopologicalRelation.inside Then
          list_sol.Add(m_seg_a(i))
        End If
      Next
      For j As Int32 = 0 To m_seg_b.Count - 1
        If m_top_b(j) = TopologicalRelation.inside Then
          list_sol.Add(m_seg_b(j))
        End If
      Next
      Return list_sol
    End Function

    ''' <summary>
    ''' For the union, A's coincident pieces are kept but B's are not, so a shared stretch of edge
    ''' is output once. Pieces whose relation is anti_coincident are dropped from both curves.
    ''' </summary>
    Public Function Segments_Addition() As List(Of OnCurve)
      Dim list_sol As New List(Of OnCurve)(100)
      For i As Int32 = 0 To m_seg_a.Count - 1
        If m_top_a(i) = TopologicalRelation.outside OrElse m_top_a(i) = TopologicalRelation.coincident Then
          list_sol.Add(m_seg_a(i))
        End If
      Next
      For j As Int32 = 0 To m_seg_b.Count - 1
        If m_top_b(j) = TopologicalRelation.outside Then
          list_sol.Add(m_seg_b(j))
        End If
      Next
      Return list_sol
    End Function

    ''' <summary>
    ''' For the intersection, A keeps every piece not outside B, including both coincident kinds,
    ''' while B keeps only pieces inside A, so a shared edge is not added twice.
    ''' </summary>
    Public Function Segments_Intersection() As List(Of OnCurve)
      Dim list_sol As New List(Of OnCurve)(100)
      For i As Int32 = 0 To m_seg_a.Count - 1
        If m_top_a(i) <> TopologicalRelation.outside Then
          list_sol.Add(m_seg_a(i))
        End If
      Next
      For j As Int32 = 0 To m_seg_b.Count - 1
        If m_top_b(j) = TopologicalRelation.inside Then
          list_sol.Add(m_seg_b(j))
        End If
      Next
      Return list_sol
    End Function

#End Region

#Region "REGION"
    Public Function Region_Subtraction() As OnCurve()
      Return MergeCurves(Segments_Subtraction())
    End Function
    Public Function Region_Addition() As OnCurve()
      Return MergeCurves(Segments_Addition)
    End Function
    Public Function Region_Intersection() As OnCurve()
      Return MergeCurves(Segments_Intersection)
    End Function

    ''' <summary>
    ''' Returns Nothing for a null or empty list and returns a single piece as it is. If the merge
    ''' fails, the unmerged pieces are returned so the caller still gets curves.
    ''' </summary>
    Private Function MergeCurves(segments As List(Of OnCurve)) As OnCurve()
      If segments Is Nothing Then Return Nothing
      If segments.Count = 0 Then Return Nothing

      If segments.Count = 1 Then Return segments.ToArray

      Dim crvs_merge As OnCurve() = Nothing
      If RhUtil.RhinoMergeCurves(segments.ToArray, crvs_merge) Then
        Return crvs_merge
      Else
        Return segments.ToArray
      End If
    End Function
#End Region

#Region "SEGMENTATION"
    Private Sub ComputeSegments()
      Dim events As New ArrayOnX_EVENT

      'INTERSECTION case
      If m_crv_a.IntersectCurve(m_crv_b, events) = 0 Then
        'DISJOINT case
        m_seg_a = New List(Of OnCurve)(1)
        m_seg_b = New List(Of OnCurve)(1)
        m_seg_a.Add(m_crv_a.DuplicateCurve)
        m_seg_b.Add(m_crv_b.DuplicateCurve)
        Return
      End If

      ' reserve space
      Dim list_div_a As New List(Of Double)(20)
      Dim list_div_b As New List(Of Double)(20)
      ' The domain ends bound the split, so the pieces cover the whole curve. For a circle on [0,
      ' 2π] with hits at 1 and 3, the cuts give [0,1], [1,3] and [3,2π], and the first and last
      ' pieces meet at the seam.
      list_div_a.Add(m_crv_a.Domain.Min)
      list_div_a.Add(m_crv_a.Domain.Max)
      list_div_b.Add(m_crv_b.Domain.Min)
      list_div_b.Add(m_crv_b.Domain.Max)


      'divide
      For i As Int32 = 0 To events.Count - 1
        ' A crossing adds one parameter to each curve. An overlap adds both ends of the shared
        ' span, so that span becomes its own piece and is later classed as coincident.
        If events(i).m_type = IOnX_EVENT.TYPE.ccx_point Then
          list_div_a.Add(events(i).m_a(0))
          list_div_b.Add(events(i).m_b(0))
        End If
        If events(i).m_type = IOnX_EVENT.TYPE.ccx_overlap Then
          list_div_a.Add(events(i).m_a(0))
          list_div_a.Add(events(i).m_a(1))
          list_div_b.Add(events(i).m_b(0))
          list_div_b.Add(events(i).m_b(1))
        End If
      Next

      ' Each list is sorted on its own, because the order of one event's parameters on A need not
      ' match their order on B.
      list_div_a.Sort()
      list_div_b.Sort()

      'remove almost double values
      Dim tol As Double
      ' The loop walks backwards so RemoveAt does not shift values not yet compared. Values closer
      ' than 1e-8 are removed, such as an event at the domain start or one off it by round-off.
      For i As Int32 = list_div_a.Count - 1 To 1 Step -1
        Dim val0 As Double = list_div_a(i)
        Dim val1 As Double = list_div_a(i - 1)
        tol = Math.Abs(val1 - val0)
        If tol < 1.0E-08 Then
          list_div_a.RemoveAt(i)
        End If
      Next
      For i As Int32 = list_div_b.Count - 1 To 1 Step -1
        Dim val0 As Double = list_div_b(i)
        Dim val1 As Double = list_div_b(i - 1)
        tol = Math.Abs(val1 - val0)
        If tol < 1.0E-08 Then
          list_div_b.RemoveAt(i)
        End If
      Next

      'split
      m_seg_a = New List(Of OnCurve)(list_div_a.Count)
      m_seg_b = New List(Of OnCurve)(list_div_b.Count)
      ' Consecutive pairs of cut values give Count - 1 pieces per curve.
      For i As Int32 = 0 To list_div_a.Count - 2
        Dim crv As OnCurve = m_crv_a.DuplicateCurve
        crv.Trim(New OnInterval(list_div_a(i), list_div_a(i + 1)))
        m_seg_a.Add(crv)
      Next
      For i As Int32 = 0 To list_div_b.Count - 2
        Dim crv As OnCurve = m_crv_b.DuplicateCurve
        crv.Trim(New OnInterval(list_div_b(i), list_div_b(i + 1)))
        m_seg_b.Add(crv)
      Next
    End Sub

    Private Sub DetermineInclusion()

      If m_seg_a IsNot Nothing AndAlso m_crv_b IsNot Nothing Then
        m_top_a = DetermineInclusion(m_crv_b, m_seg_a)
      End If

      If m_seg_b IsNot Nothing AndAlso m_crv_a IsNot Nothing Then
        m_top_b = DetermineInclusion(m_crv_a, m_seg_b)
      End If
    End Sub

    ''' <summary>
    ''' Computes HIT/MISS/COINCIDENCE 
    ''' </summary>
    Private Function DetermineInclusion(ByVal region As IOnCurve, ByVal segments As List(Of OnCurve)) As List(Of TopologicalRelation)
      ' Each piece is sampled at its mid-parameter, which lies between two cut values and so is
      ' away from the intersection points where the test would be ambiguous.
      Dim res As New List(Of TopologicalRelation)(segments.Count)

      For i As Int32 = 0 To segments.Count - 1
        'parameter at mid-point
        Dim t_mid As Double = segments(i).Domain.Mid

        'sample mid-point position
        Dim pmid_on_crv As On3dPoint = segments(i).PointAt(t_mid)
        Dim vecmid_on_crv As On3dVector = segments(i).TangentAt(t_mid)

        'closest point
        Dim cp_t As Double
        region.GetClosestPoint(pmid_on_crv, cp_t)
        Dim reg_pt As On3dPoint = region.PointAt(cp_t)
        Dim vecmid_on_reg As On3dVector = region.TangentAt(cp_t)

        'coincident
        If pmid_on_crv.DistanceTo(reg_pt) < 0.001 Then
          If vecmid_on_crv.IsParallelTo(vecmid_on_reg, 0.7853981633974483) < 0 Then
            res.Add(TopologicalRelation.anti_coincident)
          Else
            res.Add(TopologicalRelation.coincident)
          End If
          Continue For
        End If

        'point inside/outside test
        Dim pin_brep As Int32 = RhUtil.RhinoPointInPlanarClosedCurve(pmid_on_crv, region, OnPlane.World_xy)

        If pin_brep = 0 Then
          res.Add(TopologicalRelation.outside)
        Else
          If pin_brep = 1 Then
            res.Add(TopologicalRelation.inside)
          Else
            If pin_brep = 2 Then
              res.Add(TopologicalRelation.coincident)
            End If
          End If
        End If
      Next
      Return res
    End Function

#End Region

  End Class
End Namespace
