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

    ''' <summary>
    ''' A plane surface over the plane's section of the box: the section polygon's extents in the
    ''' plane's coordinates. Nothing when the plane misses the box.
    ''' </summary>
    Public Shared Function PlaneThroughBox(ByVal plane As IOnPlane, ByVal box As IOnBoundingBox) As OnPlaneSurface
      If plane Is Nothing OrElse box Is Nothing OrElse Not box.IsValid() Then Return Nothing
      Dim corners As New List(Of On3dPoint)
      For k As Integer = 0 To 7
        corners.Add(New On3dPoint(If((k And 1) = 0, box.m_min.x, box.m_max.x), If((k And 2) = 0, box.m_min.y, box.m_max.y), If((k And 4) = 0, box.m_min.z, box.m_max.z)))
      Next
      Dim section As New List(Of On3dPoint)
      ' The twelve edges join corners that differ in one bit.
      For a As Integer = 0 To 7
        For Each bit As Integer In New Integer() {1, 2, 4}
          If (a And bit) <> 0 Then Continue For
          Dim p0 As On3dPoint = corners(a), p1 As On3dPoint = corners(a Or bit)
          Dim d0 As Double = (p0 - plane.origin) * plane.zaxis
          Dim d1 As Double = (p1 - plane.origin) * plane.zaxis
          If d0 = 0 AndAlso d1 = 0 Then
            section.Add(p0) : section.Add(p1)
          ElseIf (d0 <= 0 AndAlso d1 >= 0) OrElse (d0 >= 0 AndAlso d1 <= 0) Then
            section.Add(p0 + (p1 - p0) * (d0 / (d0 - d1)))
          End If
        Next
      Next
      If section.Count = 0 Then Return Nothing
      Dim s0 As Double = Double.MaxValue, s1 As Double = Double.MinValue
      Dim t0 As Double = Double.MaxValue, t1 As Double = Double.MinValue
      For Each p As On3dPoint In section
        Dim s As Double, t As Double
        plane.ClosestPointTo(p, s, t)
        s0 = Math.Min(s0, s) : s1 = Math.Max(s1, s)
        t0 = Math.Min(t0, t) : t1 = Math.Max(t1, t)
      Next
      Dim srf As New OnPlaneSurface(plane)
      srf.SetExtents(0, New OnInterval(s0, s1))
      srf.SetExtents(1, New OnInterval(t0, t1))
      Return srf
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
