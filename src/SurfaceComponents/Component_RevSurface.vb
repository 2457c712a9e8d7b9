' Builds a Grasshopper component that revolves a profile curve about an axis line through an angle
' interval and outputs the result as a Brep. SolveInstance checks the three inputs and copies them
' into plain OpenNURBS objects. It calls Rhino's revolve, then converts the surface to a Brep with
' faces split at kinks, falling back to the raw surface when no Brep form exists.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_RevSurface
	Inherits GH_Component

	Public Sub New()
		MyBase.New("Revolution", "RevSrf", "Create a surface of revolution.", "Surface", "Freeform")
	End Sub

	Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
		pManager.Register_CurveParam("Curve", "P", "Profile curve", False)
        pManager.Register_LineParam("Axis", "A", "Revolution axis", False)
        ' The angle interval is in radians and defaults to 0 to 2π, a full turn.
        pManager.Register_IntervalParam("Interval", "I", "Angle interval", New OnInterval(0, 2 * Math.PI), False)
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
		pManager.Register_BRepParam("Surface", "S", "Brep representing the revolution result.")
	End Sub

	Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
		Dim gpProfile As GH_Curve = Nothing
		Dim lnAxis As GH_Line = Nothing
        Dim gpInterval As GH_Interval = Nothing
        If Not iData.GetData(0, gpProfile) Then Return
        If Not iData.GetData(1, lnAxis) Then Return
        If Not iData.GetData(2, gpInterval) Then Return

		If Not gpInterval.IsValid Then Return
		If Not gpProfile.IsValid Then Return
		If Not lnAxis.IsValid Then Return

        ' The curve, line and interval are copied before the revolve, so the input goo objects are
        ' not passed to Rhino directly.
        Dim iCurve As OnCurve = gpProfile.Curve.DuplicateCurve
        Dim iLine As New OnLine(lnAxis)
        Dim iInterval As New OnInterval(gpInterval)
        Dim iSrf As OnSurface = RhUtil.RhinoRevolve(iCurve, iLine, iInterval)
		' A revolve that returns Nothing ends the solve and leaves the output empty.
		If iSrf Is Nothing Then Return
		Dim iBrep As OnBrep = iSrf.BrepForm
		' Without a Brep form, the plain surface is output instead. Otherwise its faces are split
		' at kinks, so a profile with corners gives separate faces.
		If iBrep Is Nothing Then
			iData.SetData(0, iSrf)
			Return
		End If
		iBrep.SplitKinkyFaces()
		iData.SetData(0, New Types.GH_Brep(iBrep))
	End Sub

	Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
		Get
			Return GH_Exposure.primary
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New System.Guid("{CDEE962F-4202-456b-A1B4-F3ED9AA0DC29}")
		End Get
	End Property

	Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_Revolve
		End Get
	End Property
End Class
End Namespace
