' Stand-in for the CAD system's SDK (RMA.Rhino): the document's tolerances, the argument classes of
' the surface commands, and the utility calls the plug-in makes.

Imports RMA.OpenNURBS

Namespace RMA.Rhino

  Public Class IRhinoCommand
    Public Enum result
      success = 0
      cancel = 1
      [nothing] = 2
      failure = 3
    End Enum
  End Class

  ''' <summary>The document: absolute tolerance 0.01, angle tolerance 1 degree, unit symbol mm.</summary>
  Public Class MRhinoDoc
    Public Function AbsoluteTolerance() As Double
      Return 0.01
    End Function
    Public Function AngleToleranceRadians() As Double
      Return Math.PI / 180.0
    End Function
    Public Function UnitSymbol() As String
      Return "mm"
    End Function
  End Class

  Public Class MRhinoApp
    Private ReadOnly m_doc As New MRhinoDoc()

    Public Function ActiveDoc() As MRhinoDoc
      Return m_doc
    End Function
  End Class

  Public Class MRhinoLoftCurve
    Public m_curve As OnCurve
    Public m_bPlanar As Boolean
    Public m_bClosed As Boolean
  End Class

  Public Class IArgsRhinoLoft
    Public Enum eLoftType
      Normal = 0
      Loose = 1
      Tight = 2
      Straight = 3
      Developable = 4
      Uniform = 5
    End Enum
    Public Enum eLoftEnds
      Free = 0
      StartTangent = 1
      EndTangent = 2
      BothTangent = 3
    End Enum
    Public Enum eLoftSimplify
      None = 0
      Rebuild = 1
      Refit = 2
    End Enum

    Public m_bClosed As Boolean
    Public m_loft_type As Integer
    Public m_simplify_method As Integer
    Public m_rebuild_point_count As Integer = 10
    Public m_refit_tolerance As Double = 0.01
    Public m_loftcurves As MRhinoLoftCurve()
  End Class

  Public Class MArgsRhinoLoft
    Inherits IArgsRhinoLoft

    Public Sub SetClosed(ByVal b As Boolean)
      m_bClosed = b
    End Sub
    Public Sub SetLoftType(ByVal t As Integer)
      m_loft_type = t
    End Sub
    Public Sub SetSimplifyMethod(ByVal m As Integer)
      m_simplify_method = m
    End Sub
    Public Sub SetRebuildPointCount(ByVal n As Integer)
      m_rebuild_point_count = n
    End Sub
    Public Sub SetRefitTolerance(ByVal t As Double)
      m_refit_tolerance = t
    End Sub
  End Class

  Public Class MArgsRhinoSweep1
    Public m_rail_curve As MRhinoPolyEdge
    Public m_bClosed As Boolean
    Public m_rail_params As New Arraydouble()
    Public m_shape_curves As OnCurve()
    Public m_pivot_point As On3dPoint
    Public m_angle_tolerance As Double
    Public m_miter_attempts As Integer
    Public m_miter_count As Integer
    Public m_bUsePivotPoint As Boolean
    Public m_bUsePoints As Integer() = {0, 0}
    Public m_miter_type As Integer
    Public m_simplify As Integer
    Public m_style As Integer

    Public Sub set_m_bUsePoints(ByVal index As Integer, ByVal value As Integer)
      m_bUsePoints(index) = value
    End Sub
  End Class

  Public Class MArgsRhinoSweep2
    Public m_rail_curves As MRhinoPolyEdge() = New MRhinoPolyEdge(1) {}
    Public m_bClosed As Boolean
    Public m_rail_params As Arraydouble() = {New Arraydouble(), New Arraydouble()}
    Public m_shape_curves As OnCurve()
    Public m_angle_tolerance As Double
    Public m_simplify As Integer
    Public m_bSimpleSweep As Boolean
    Public m_bSameHeight As Boolean
  End Class

  Public Class MRhinoObjectAttributes
    Public m_wire_density As Integer = 1

    Public Sub New()
    End Sub
    Public Sub New(ByVal other As MRhinoObjectAttributes)
      m_wire_density = other.m_wire_density
    End Sub
  End Class

  ''' <summary>A brep held as a document object, for its wireframe.</summary>
  Public Class MRhinoBrepObject
    Private m_brep As OnBrep
    Private m_attributes As New MRhinoObjectAttributes()

    Public Sub SetBrep(ByVal brep As OnBrep)
      m_brep = brep
    End Sub
    Public Function Attributes() As MRhinoObjectAttributes
      Return m_attributes
    End Function
    Public Function ModifyAttributes(ByVal attributes As MRhinoObjectAttributes) As Boolean
      m_attributes = New MRhinoObjectAttributes(attributes)
      Return True
    End Function

    ''' <summary>The edges, plus density isocurves per direction on each face when the density is above 0.</summary>
    Public Function GetWireframeCurves(ByRef curves As OnCurve()) As Integer
      Throw New NotImplementedException()
    End Function
  End Class

  Partial Public Class RhUtil
    Private Shared ReadOnly m_app As New MRhinoApp()

    Public Shared Function RhinoApp() As MRhinoApp
      Return m_app
    End Function
  End Class

End Namespace
