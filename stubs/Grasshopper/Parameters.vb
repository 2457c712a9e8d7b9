' Stand-in for the node editor's SDK (Grasshopper.Kernel.Parameters): one persistent parameter per
' goo type, and the plane and line helpers the plug-in calls.

Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel.Parameters

  Public Class Param_Curve
    Inherits GH_PersistentParam(Of GH_Curve)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Curve", "Crv", "Contains a collection of curves", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Surface
    Inherits GH_PersistentParam(Of GH_Surface)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Surface", "Srf", "Contains a collection of surfaces", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Brep
    Inherits GH_PersistentParam(Of GH_Brep)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Brep", "B", "Contains a collection of breps", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Point
    Inherits GH_PersistentParam(Of GH_Point)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Point", "Pt", "Contains a collection of points", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Vector
    Inherits GH_PersistentParam(Of GH_Vector)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Vector", "Vec", "Contains a collection of vectors", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Line
    Inherits GH_PersistentParam(Of GH_Line)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Line", "Ln", "Contains a collection of lines", "Params", "Geometry"), False)
    End Sub

  End Class

  Public Class Param_Plane
    Inherits GH_PersistentParam(Of GH_Plane)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Plane", "Pln", "Contains a collection of planes", "Params", "Geometry"), False)
    End Sub

    ''' <summary>A plane surface over the plane's section of the box; Nothing when the plane misses it.</summary>
    Public Shared Function PlaneThroughBox(ByVal plane As IOnPlane, ByVal box As IOnBoundingBox) As OnPlaneSurface
      Throw New NotImplementedException()
    End Function
  End Class

  Public Class Param_Box
    Inherits GH_PersistentParam(Of GH_Box)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Box", "Box", "Contains a collection of boxes", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Geometry
    Inherits GH_PersistentParam(Of IGH_GeometricGoo)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Geometry", "Geo", "Contains a collection of generic geometry", "Params", "Geometry"), False)
    End Sub
  End Class

  Public Class Param_Number
    Inherits GH_PersistentParam(Of GH_Number)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Number", "Num", "Contains a collection of floating point numbers", "Params", "Primitive"), False)
    End Sub
  End Class

  Public Class Param_Integer
    Inherits GH_PersistentParam(Of GH_Integer)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Integer", "Int", "Contains a collection of integer numbers", "Params", "Primitive"), False)
    End Sub
  End Class

  Public Class Param_Boolean
    Inherits GH_PersistentParam(Of GH_Boolean)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Boolean", "Bool", "Contains a collection of boolean values", "Params", "Primitive"), False)
    End Sub
  End Class

  Public Class Param_Interval
    Inherits GH_PersistentParam(Of GH_Interval)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Domain", "Dom", "Contains a collection of numeric domains", "Params", "Primitive"), False)
    End Sub
  End Class

  Public Class Param_Interval2D
    Inherits GH_PersistentParam(Of GH_Interval2D)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Domain²", "Dom²", "Contains a collection of two-dimensional domains", "Params", "Primitive"), False)
    End Sub
  End Class

End Namespace
