' Stand-in for the node editor's SDK (Grasshopper.Kernel.GH_Convert): conversions from goo to the CAD
' stand-in's geometry.

Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel

  ''' <summary>Conversions from goo to the CAD stand-in's geometry.</summary>
  Public Class GH_Convert
    Public Shared Function ToOnCurve_Primary(ByVal goo As IGH_GeometricGoo) As OnCurve
      Throw New NotImplementedException()
    End Function
    Public Shared Function ToOnCurve_Secondary(ByVal goo As IGH_GeometricGoo) As OnCurve
      Throw New NotImplementedException()
    End Function
    Public Shared Function ToOnBrep_Primary(ByVal goo As IGH_GeometricGoo) As OnBrep
      Throw New NotImplementedException()
    End Function
    Public Shared Function ToOnBrep_Secondary(ByVal goo As IGH_GeometricGoo) As OnBrep
      Throw New NotImplementedException()
    End Function
  End Class

End Namespace
