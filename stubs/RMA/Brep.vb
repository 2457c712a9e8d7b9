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
    ''' its loops) becomes edges, and edges that coincide within the tolerance are merged into one
    ''' edge with two trims.
    ''' </summary>
    Public Sub RebuildTopology(Optional ByVal tolerance As Double = 0.01)
      Throw New NotImplementedException()
    End Sub

    Public Function IsValid() As Boolean
      Return m_F.Count > 0
    End Function

    Public Function Duplicate() As OnBrep
      Throw New NotImplementedException()
    End Function

    Public Function DuplicateFace(ByVal face_index As Integer, ByVal bDuplicateMeshes As Boolean) As OnBrep
      Throw New NotImplementedException()
    End Function

    Public Function RebuildEdges(ByVal face As IOnBrepFace, ByVal tolerance As Double, ByVal bRebuildSharedEdges As Boolean, ByVal bRebuildVertices As Boolean) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Function CullUnusedSurfaces() As Boolean
      Throw New NotImplementedException()
    End Function

    ''' <summary>Sum of the faces' areas (inside their loops when trimmed).</summary>
    Public Function Area() As Double
      Throw New NotImplementedException()
    End Function

    ''' <summary>Enclosed volume when closed, else 0.</summary>
    Public Function Volume() As Double
      Throw New NotImplementedException()
    End Function

    Public Function IsSolid() As Boolean
      Throw New NotImplementedException()
    End Function

    Public Function SolidOrientation() As Integer
      Throw New NotImplementedException()
    End Function

    Public Sub Flip()
      Throw New NotImplementedException()
    End Sub

    Public Function SplitKinkyFaces() As Boolean
      Throw New NotImplementedException()
    End Function

    Public Overrides Function BrepForm() As OnBrep
      Return Duplicate()
    End Function

    Public Overrides Function Transform(ByVal xform As OnXform) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Overrides Function BoundingBox() As OnBoundingBox
      Throw New NotImplementedException()
    End Function
  End Class

  Public Class OnBrep
    Inherits IOnBrep

    Public Sub New()
    End Sub
    Public Sub New(ByVal other As IOnBrep)
      Throw New NotImplementedException()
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

    Public Function ChangeSurface(ByVal si As Integer) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Function BrepForm() As OnBrep
      Return m_brep.DuplicateFace(m_brep.m_F.IndexOf(CType(Me, OnBrepFace)), False)
    End Function
  End Class

  Public Class OnBrepFace
    Inherits IOnBrepFace
  End Class

  Public Class OnBrepEdge
    Inherits OnCurve

    Public m_ti As New List(Of Integer)
    Public m_c3i As Integer
    Public m_vi As Integer() = {-1, -1}
  End Class

  Public Class OnBrepTrim
    Public m_ei As Integer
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
