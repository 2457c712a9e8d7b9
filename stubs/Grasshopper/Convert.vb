' Stand-in for the node editor's SDK (Grasshopper.Kernel.GH_Convert): conversions from goo to the CAD
' stand-in's geometry.

Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel

  ''' <summary>
  ''' Conversions from goo to the CAD stand-in's geometry. Primary gives the goo's own kind (a curve
  ''' goo's curve, a surface or brep goo's brep); Secondary converts from another kind (a line to a
  ''' line curve, a box to a closed brep of six faces). Nothing when the goo does not convert.
  ''' </summary>
  Public Class GH_Convert
    Public Shared Function ToOnCurve_Primary(ByVal goo As IGH_GeometricGoo) As OnCurve
      If TypeOf goo Is GH_Curve Then Return CType(goo, GH_Curve).Curve
      Return Nothing
    End Function

    Public Shared Function ToOnCurve_Secondary(ByVal goo As IGH_GeometricGoo) As OnCurve
      If TypeOf goo Is GH_Line Then Return New OnLineCurve(CType(goo, GH_Line))
      Return Nothing
    End Function

    Public Shared Function ToOnBrep_Primary(ByVal goo As IGH_GeometricGoo) As OnBrep
      If TypeOf goo Is GH_Brep Then Return CType(goo, GH_Brep).BRep
      If TypeOf goo Is GH_Surface Then Return CType(goo, GH_Surface).BRep
      Return Nothing
    End Function

    Public Shared Function ToOnBrep_Secondary(ByVal goo As IGH_GeometricGoo) As OnBrep
      If TypeOf goo Is GH_Box Then Return CType(goo, GH_Box).BrepForm()
      Return Nothing
    End Function
  End Class

End Namespace
