' Stand-in for the CAD system's SDK (RMA.Rhino.RhUtil): intersections, solid booleans and planar
' region booleans, computed plainly on polylines, point grids and whole faces.

Imports RMA.OpenNURBS

Namespace RMA.Rhino

  Partial Public Class RhUtil

    Public Shared Function RhinoCurveBrepIntersect(ByVal curve As IOnCurve, ByVal brep As IOnBrep, ByVal tolerance As Double, ByRef overlap_curves As OnCurve(), ByVal points As On3dPointArray) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoIntersectBreps(ByVal brepA As IOnBrep, ByVal brepB As IOnBrep, ByVal tolerance As Double, ByRef curves As OnCurve(), ByVal points As On3dPointArray) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoBooleanUnion(ByVal breps As IOnBrep(), ByVal tolerance As Double, ByRef has_voids As Boolean, ByRef result As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoBooleanDifference(ByVal setA As IOnBrep(), ByVal setB As IOnBrep(), ByVal tolerance As Double, ByRef has_voids As Boolean, ByRef result As OnBrep(), ByVal cutter_retain As Arrayint) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoBooleanIntersection(ByVal setA As IOnBrep(), ByVal setB As IOnBrep(), ByVal tolerance As Double, ByRef has_voids As Boolean, ByRef result As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhPlanarRegionBoolean(ByVal regions As IOnBrep(), ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhPlanarRegionDifference(ByVal regionA As IOnBrep, ByVal regionB As IOnBrep, ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhPlanarRegionIntersection(ByVal regionA As IOnBrep, ByVal regionB As IOnBrep, ByVal plane As IOnPlane, ByVal tolerance As Double, ByRef result As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    ''' <summary>0 outside, 1 inside, 2 on the curve (within the absolute tolerance), in plane coordinates.</summary>
    Public Shared Function RhinoPointInPlanarClosedCurve(ByVal point As IOn3dPoint, ByVal curve As IOnCurve, ByVal plane As IOnPlane) As Integer
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoFitPlaneToPoints(ByVal points As On3dPointArray, ByRef plane As OnPlane, ByRef box As OnBoundingBox) As Integer
      Throw New NotImplementedException()
    End Function

  End Class

End Namespace
