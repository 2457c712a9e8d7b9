' Stand-in for the node editor's SDK: the line and placement helpers that the intersection
' components call.

Namespace Grasshopper.Kernel.Parameters

  Partial Public Class Param_Line
    ''' <summary>The infinite line through the segment, clipped to the box; Nothing when it misses.</summary>
    Public Shared Function LineThroughBox(ByVal line As IOnLine, ByVal box As IOnBoundingBox) As OnLine
      Throw New NotImplementedException()
    End Function
  End Class

End Namespace

Namespace Grasshopper.Kernel.Geometry

  ''' <summary>Moves geometry near the origin for robust computation, and back.</summary>
  Public Class GH_SanityXForm
    Public Function CreateSanityXForms(ByVal box As IOnBoundingBox) As Boolean
      Throw New NotImplementedException()
    End Function
    Public Sub MakeSane(ByVal geometry As OnGeometry)
      Throw New NotImplementedException()
    End Sub
    Public Sub MakeSane(ByVal plane As OnPlane)
      Throw New NotImplementedException()
    End Sub
    Public Sub MakeInsane(ByVal geometry As OnGeometry)
      Throw New NotImplementedException()
    End Sub
  End Class

End Namespace
