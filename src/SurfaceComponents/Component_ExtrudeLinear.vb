' Builds a Grasshopper component that extrudes a curve or Brep profile in a straight line along an
' axis segment, after moving the profile from its own plane onto a frame tied to the axis.
' SolveInstance reads and checks the inputs, then tries four conversions of the profile in a fixed
' order and passes the first match to Extrude_Curve or Extrude_Face. Both helpers get the axis
' frame from AxisFrame when no axis plane is given. Each applies a change-of-basis transform
' between the profile plane and that frame to a copy of the profile, then hands the extrusion
' itself to Component_Extrude along the axis direction.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports System.Drawing

Namespace SurfaceComponents
Public Class Component_ExtrudeLinear
	Inherits GH_Component

	Public Sub New()
		MyBase.New("Extrude Linear", "Extrude", "Extrude curves and surfaces along a straight path.", "Surface", "Freeform")
	End Sub

	Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.Register_GeometryParam("Profile", "P", "Profile curve or surface", False)
        ' The profile plane defaults to world XY, so a profile drawn on XY needs no plane input.
        pManager.Register_PlaneParam("Profile Orientation", "Po", "Plane indicating orientation of profile shape", New OnPlane(OnPlane.World_xy), False)
		pManager.Register_LineParam("Axis", "A", "Extrusion axis", False)
		pManager.Register_PlaneParam("Axis Orientation", "Ao", "Optional orientational planes for each axis", False)
		' Index 3 is the axis plane. When it is absent, pnAxis stays Nothing and the helpers
		' derive a frame from the axis line instead.
		pManager.Param(3).Optional = True
	End Sub

	Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
		pManager.Register_BRepParam("Extrusion", "E", "Extrusion result")
	End Sub

	Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
		Dim geomProfile As IGH_GeometricGoo = Nothing
		Dim pnProfile As GH_Plane = Nothing
		Dim lnAxis As GH_Line = Nothing
		Dim pnAxis As GH_Plane = Nothing
		Dim iBrep As IOnBrep
		Dim iCurve As IOnCurve

		If Not iData.GetData(0, geomProfile) Then Return
		If Not iData.GetData(1, pnProfile) Then Return
		If Not iData.GetData(2, lnAxis) Then Return
		iData.GetData(3, pnAxis)

		If Not geomProfile.IsValid Then Return
		If Not lnAxis.IsValid Then Return
		If Not pnProfile.IsValid Then Return
		' An invalid axis plane is treated as absent rather than ending the solve, so AxisFrame
		' supplies the frame.
		If pnAxis IsNot Nothing AndAlso Not pnAxis.IsValid Then pnAxis = Nothing

		' The first conversion that gives a non-Nothing result decides the path. The method
		' returns even if that extrusion fails, so later conversions are never tried as a
		' fallback.
		iCurve = GH_Convert.ToOnCurve_Primary(geomProfile)
		If iCurve IsNot Nothing Then
			Dim brp As OnBrep = Extrude_Curve(iCurve, pnProfile, lnAxis, pnAxis)
			If (brp Is Nothing) Then
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve could not be extruded.")
			Else
				iData.SetData(0, New Types.GH_Brep(brp))
			End If
			Return
		End If

		iBrep = GH_Convert.ToOnBrep_Primary(geomProfile)
		If iBrep IsNot Nothing Then
			Dim brp As OnBrep = Extrude_Face(iBrep, pnProfile, lnAxis, pnAxis)
			If brp Is Nothing Then
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "BRep could not be extruded.")
			Else
				iData.SetData(0, New Types.GH_Brep(brp))
			End If
			Return
		End If

		iCurve = GH_Convert.ToOnCurve_Secondary(geomProfile)
		If iCurve IsNot Nothing Then
			Dim brp As OnBrep = Extrude_Curve(iCurve, pnProfile, lnAxis, pnAxis)
			If (brp Is Nothing) Then
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("{0} could not be extruded.", geomProfile.TypeName))
			Else
				iData.SetData(0, New Types.GH_Brep(brp))
			End If
			Return
		End If

		iBrep = GH_Convert.ToOnBrep_Secondary(geomProfile)
		If iBrep IsNot Nothing Then
			Dim brp As OnBrep = Extrude_Face(iBrep, pnProfile, lnAxis, pnAxis)
			If brp Is Nothing Then
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("{0} could not be extruded.", geomProfile.TypeName))
			Else
				iData.SetData(0, New Types.GH_Brep(brp))
			End If
			Return
		End If

		AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("Cannot extrude {0} geometry.", geomProfile.TypeName))
	End Sub

	''' <summary>
	''' Builds a frame at the axis start whose Z is the axis tangent and whose Y is world Z
	''' projected into the plane. For an axis along world X, projecting origin+(0,0,1) leaves
	''' Y=(0,0,1), and X = Y × tangent = (0,1,0). A tangent with exactly zero X and Y, pointing
	''' straight up or down, returns a frame with world X and Y axes instead.
	''' </summary>
	Private Overloads Shared Function AxisFrame(ByVal axis As IOnLine) As OnPlane
		Dim pl As New OnPlane(axis.from, axis.Tangent)

		If pl.zaxis.x = 0 AndAlso pl.zaxis.y = 0 Then _
		  Return New OnPlane(axis.from, New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))

		Dim d1, d2 As Double
		pl.ClosestPointTo(pl.origin + New On3dVector(0, 0, 1), d1, d2)

		Dim yaxis As On3dVector = pl.PointAt(d1, d2) - pl.origin
		' If the projected vector cannot be normalized, the plane keeps the axes its constructor
		' chose.
		If Not yaxis.Unitize Then Return pl
		pl.yaxis = yaxis
		pl.xaxis = OnUtil.ON_CrossProduct(yaxis, axis.Tangent)

		Return pl
	End Function

	Public Overloads Shared Function Extrude_Curve(ByVal prCurve As IOnCurve, ByVal prBase As IOnPlane, ByVal axLine As IOnLine, Optional ByVal axBase As IOnPlane = Nothing) As OnBrep
		' Transforms a duplicate, so the caller's curve is left unchanged.
		Dim crCurve As OnCurve = prCurve.DuplicateCurve
		If axBase Is Nothing Then axBase = AxisFrame(axLine)
		Dim xform As New OnXform
		xform.ChangeBasis(axBase, prBase)
		crCurve.Transform(xform)
		' The full from-to vector of the axis is passed, not a unit tangent, so the axis length
		' also reaches Component_Extrude.
		Return Component_Extrude.Extrude_Curve(crCurve, axLine.Direction)
	End Function

	Public Overloads Shared Function Extrude_Face(ByVal prFace As IOnBrep, ByVal prBase As IOnPlane, ByVal axLine As IOnLine, Optional ByVal axBase As IOnPlane = Nothing) As OnBrep
		If axBase Is Nothing Then axBase = AxisFrame(axLine)
		Dim xform As New OnXform
		xform.ChangeBasis(axBase, prBase)
		' The Brep is copied before it is transformed, so the input geometry is not altered.
		Dim brFace As New OnBrep(prFace)
		brFace.Transform(xform)
		Return Component_Extrude.Extrude_Face(brFace, axLine.Direction)
	End Function

	Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
		Get
			Return GH_Exposure.secondary
		End Get
	End Property

	Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_ExtrudeLinear
		End Get
	End Property

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New System.Guid("{8EFD5EB9-A896-486e-9F98-D8D1A07A49F3}")
		End Get
	End Property
End Class
End Namespace
