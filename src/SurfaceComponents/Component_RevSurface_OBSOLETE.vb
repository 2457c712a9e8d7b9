' Defines a hidden revolution component with the same inputs and angle default as the current one.
' It posts an obsolescence error on every solve but still computes a result. It copies the curve,
' axis and interval and calls Rhino's revolve. It outputs the raw surface through a surface
' parameter, not a Brep.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_RevSurface_OBSOLETE
	Inherits GH_Component

	Public Sub New()
		MyBase.New("Revolution", "RevSrf", "This component is obsolete, please replace it with a newer version.", "Surface", "Freeform")
	End Sub

	Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
		Get
			' Hidden exposure keeps the component off the toolbar, while its own GUID still
			' identifies it.
			Return GH_Exposure.hidden
		End Get
	End Property

	Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
		pManager.Register_CurveParam("Curve", "P", "Profile curve", False)
		pManager.Register_LineParam("Axis", "A", "Revolution axis", False)
		pManager.Register_IntervalParam("Interval", "I", "Angle interval", New OnInterval(0, 2 * Math.PI), False)
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
		pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
	End Sub

	Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
		' Posted before any input is read, so the error shows even when the revolve succeeds.
		Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "This component is obsolete, please replace it with a newer version")

		Dim gpProfile As GH_Curve = Nothing
		Dim lnAxis As GH_Line = Nothing
		Dim gpInterval As GH_Interval = Nothing
		If Not iData.GetData(0, gpProfile) Then Return
		If Not iData.GetData(1, lnAxis) Then Return
		If Not iData.GetData(2, gpInterval) Then Return

		If Not gpInterval.IsValid Then Return
		If Not gpProfile.IsValid Then Return
		If Not lnAxis.IsValid Then Return

		Dim iCurve As OnCurve = gpProfile.Curve.DuplicateCurve
		Dim iLine As New OnLine(lnAxis)
		Dim iInterval As New OnInterval(gpInterval)
		' This is the same revolve as the current component, but there is no Brep conversion or
		' splitting at kinks afterwards.
		Dim iSrf As OnSurface = RhUtil.RhinoRevolve(iCurve, iLine, iInterval)

		' A revolve that returns Nothing leaves the output empty without any further message.
		If iSrf IsNot Nothing Then
			iData.SetData(0, iSrf)
		End If
	End Sub

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New System.Guid("{65E52089-A64E-4eb4-A46A-8822887478FF}")
		End Get
	End Property

	Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_Revolve
		End Get
	End Property
End Class
End Namespace
