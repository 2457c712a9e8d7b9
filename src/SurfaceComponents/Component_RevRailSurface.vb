' Builds a Grasshopper component that sweeps a profile curve around an axis while following a rail
' curve, and outputs the result as a Brep. SolveInstance requires all four inputs and checks the
' three geometric ones. It lets Rhino's rail revolve fill a NURBS surface, then converts that
' surface to a Brep with its faces split at kinks.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_RevRailSurface
	Inherits GH_Component

	Public Sub New()
		MyBase.New("Rail Revolution", "RailRev", "Create a surface of revolution using a sweep rail.", "Surface", "Freeform")
	End Sub

	Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
		pManager.Register_CurveParam("Curve", "P", "Profile curve", False)
		pManager.Register_CurveParam("Rail", "R", "Rail curve", False)
		pManager.Register_LineParam("Axis", "A", "Revolution axis", False)
		' Scale defaults to False and is passed straight to the rail revolve.
		pManager.Register_BooleanParam("Scale", "S", "Scale height of profile curve", False, False)
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
		pManager.Register_BRepParam("Surface", "S", "Brep representing the Rail-Revolve result.")
	End Sub

	Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
		Dim crProfile As GH_Curve = Nothing
		Dim crRail As GH_Curve = Nothing
		Dim axVector As GH_Line = Nothing
		Dim blScale As GH_Boolean = Nothing
		If Not iData.GetData(0, crProfile) Then Return
		If Not iData.GetData(1, crRail) Then Return
		If Not iData.GetData(2, axVector) Then Return
		' The Scale value is required like the others, so a missing boolean also ends the solve
		' with no output.
		If Not iData.GetData(3, blScale) Then Return

		If Not crProfile.IsValid Then Return
		If Not crRail.IsValid Then Return
		If Not axVector.IsValid Then Return

		Dim iSweep As New OnNurbsSurface
		' The call's return value is not checked. Success is judged only by whether the filled
		' surface is valid, so a failed revolve ends the solve with no output.
		RhUtil.RhinoRailRevolve(crProfile.Curve, crRail.Curve, axVector, blScale.Value, iSweep)
		If Not iSweep.IsValid Then Return

		Dim iBrep As OnBrep = iSweep.BrepForm
		' If the surface has no Brep form, the bare NURBS surface is written out in its place, so
		' the output is not left empty.
		If iBrep Is Nothing Then
			iData.SetData(0, iSweep)
		Else
			iBrep.SplitKinkyFaces()
			iData.SetData(0, iBrep)
		End If
	End Sub

	Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
		Get
			Return GH_Exposure.primary
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New System.Guid("{D8D68C35-F869-486d-ADF3-69EE3CC2D501}")
		End Get
	End Property

	Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_RailRevolve
		End Get
	End Property
End Class
End Namespace
