' Defines a hidden rail-revolution component with the same inputs as the current one. It posts an
' obsolescence error on every solve but still computes and outputs the surface. It lets Rhino's
' rail revolve fill a NURBS surface and outputs it as a raw surface, not a Brep.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_RevRailSurface_OBSOLETE
	Inherits GH_Component

	Public Sub New()
		MyBase.New("Rail Revolution", "RailRev", "This component is obsolete, please replace it with a newer version.", "Surface", "Freeform")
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
		pManager.Register_CurveParam("Rail", "R", "Rail curve", False)
		pManager.Register_LineParam("Axis", "A", "Revolution axis", False)
		pManager.Register_BooleanParam("Scale", "S", "Scale height of profile curve", False, False)
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
		' The output is a surface parameter, unlike the Brep output of the current rail-revolution
		' component.
		pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
	End Sub

	Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
		' The error is posted before any input is read. It therefore shows on every solve, even
		' when the inputs are fine and a surface is produced.
		Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "This component is obsolete, please replace it with a newer version.")

		Dim gpProfile As GH_Curve = Nothing
		Dim gpRail As GH_Curve = Nothing
		Dim gpAxis As GH_Line = Nothing
		Dim gpScale As GH_Boolean = Nothing
		If Not iData.GetData(0, gpProfile) Then Return
		If Not iData.GetData(1, gpRail) Then Return
		If Not iData.GetData(2, gpAxis) Then Return
		If Not iData.GetData(3, gpScale) Then Return

		If Not gpProfile.IsValid Then Return
		If Not gpRail.IsValid Then Return
		If Not gpAxis.IsValid Then Return

		Dim iSweep As New OnNurbsSurface
		' The return value is not checked. The result depends only on the validity of the filled
		' surface.
		RhUtil.RhinoRailRevolve(gpProfile.Curve, gpRail.Curve, gpAxis, gpScale.Value, iSweep)
		If Not iSweep.IsValid Then Return
		' The surface goes out as it is, with no Brep conversion and no splitting at kinks.
		iData.SetData(0, iSweep)
	End Sub

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New System.Guid("{88F845CC-C344-4033-9A75-8232A0F85D1A}")
		End Get
	End Property

	Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_RailRevolve
		End Get
	End Property
End Class
End Namespace
