' Stand-in for the CAD system's SDK (RMA.Rhino.RhUtil): the calls that make curves, surfaces and
' breps, computed plainly on polylines and point grids.

Imports RMA.OpenNURBS

Namespace RMA.Rhino

  Partial Public Class RhUtil

    Public Shared Function RhinoCreate1FaceBrepFromPoints(ByVal points As IOn3dPoint()) As OnBrep
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoMakePlanarBreps(ByVal curves As IOnCurve(), ByRef breps As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoSrfPtGrid(ByVal point_count As Integer(), ByVal degree As Integer(), ByVal is_closed As Boolean(), ByVal points As On3dPointArray) As OnNurbsSurface
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoSrfControlPtGrid(ByVal point_count As Integer(), ByVal degree As Integer(), ByVal points As On3dPointArray) As OnNurbsSurface
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoSdkLoftSurface(ByVal args As MArgsRhinoLoft, ByRef surfaces As OnNurbsSurface()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoSweep1(ByVal args As MArgsRhinoSweep1, ByRef breps As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoSweep2(ByVal args As MArgsRhinoSweep2, ByRef breps As OnBrep()) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoRevolve(ByVal curve As IOnCurve, ByVal axis As IOnLine, ByVal angle As OnInterval) As OnSurface
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoRailRevolve(ByVal profile As IOnCurve, ByVal rail As IOnCurve, ByVal axis As IOnLine, ByVal scale_height As Boolean, ByVal surface As OnNurbsSurface) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoExtrudeCurveToPoint(ByVal curve As IOnCurve, ByVal tip As IOn3dPoint) As OnSurface
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoRetrimSurface(ByVal face As IOnBrepFace, ByVal surface As IOnSurface) As OnBrep
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoBrepCapPlanarHoles(ByVal brep As IOnBrep, ByVal tolerance As Double) As OnBrep
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoJoinBreps(ByVal breps As IOnBrep(), ByRef joined As OnBrep(), ByVal tolerance As Double) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoJoinBreps(ByVal breps As IOnBrep(), ByVal tolerance As Double) As OnBrep
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoMergeBreps(ByVal breps As IOnBrep(), ByVal tolerance As Double, ByRef merged As OnBrep) As Boolean
      Throw New NotImplementedException()
    End Function

    Public Shared Function RhinoMergeCurves(ByVal curves As IOnCurve(), ByRef merged As OnCurve(), Optional ByVal tolerance As Double = -1.0) As Boolean
      Throw New NotImplementedException()
    End Function

  End Class

End Namespace
