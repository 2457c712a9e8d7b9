' Builds a Grasshopper component that extrudes a curve or Brep toward a single tip point, so the
' sides taper to that point. SolveInstance checks the profile and tip, then tries curve and Brep
' conversions from primary to secondary and passes the first match to Extrude_Curve or
' Extrude_Face. Extrude_Face collects the Brep's boundary edges and merges them into curves. It
' runs Extrude_Curve on each merged curve and joins those sides to a copy of the base.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports System.Drawing

Namespace SurfaceComponents
Public Class Component_ExtrudeToPoint
    Inherits GH_Component

    Public Sub New()
        MyBase.New("Extrude Point", "Extr", "Extrude curves and surfaces to a point.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.Register_GeometryParam("Base", "B", "Profile curve or surface", False)
        pManager.Register_PointParam("Point", "P", "Extrusion tip", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.Register_BRepParam("Extrusion", "E", "Extrusion result")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
        Dim iBrep As IOnBrep
        Dim iCurve As IOnCurve
        Dim geomGoo As IGH_GeometricGoo = Nothing
        Dim ptTipGoo As GH_Point = Nothing
        If Not iData.GetData(0, geomGoo) Then Return
        If Not iData.GetData(1, ptTipGoo) Then Return
        If Not geomGoo.IsValid Then Return
        If Not ptTipGoo.IsValid Then Return

        ' The first conversion that succeeds decides the path. A failed extrusion reports an error
        ' and returns without trying the remaining conversions.
        iCurve = GH_Convert.ToOnCurve_Primary(geomGoo)
        If iCurve IsNot Nothing Then
            Dim brp As OnBrep = Extrude_Curve(iCurve, ptTipGoo.Point)
            If (brp Is Nothing) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve could not be extruded.")
            Else
                iData.SetData(0, New Types.GH_Brep(brp))
            End If
            Return
        End If

        iBrep = GH_Convert.ToOnBrep_Primary(geomGoo)
        If iBrep IsNot Nothing Then
            Dim brp As OnBrep = Extrude_Face(iBrep, ptTipGoo.Point)
            If brp Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "BRep could not be extruded.")
            Else
                iData.SetData(0, New Types.GH_Brep(brp))
            End If
            Return
        End If

        iCurve = GH_Convert.ToOnCurve_Secondary(geomGoo)
        If iCurve IsNot Nothing Then
            Dim brp As OnBrep = Extrude_Curve(iCurve, ptTipGoo.Point)
            If (brp Is Nothing) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("{0} could not be extruded.", geomGoo.TypeName))
            Else
                iData.SetData(0, New Types.GH_Brep(brp))
            End If
            Return
        End If

        iBrep = GH_Convert.ToOnBrep_Secondary(geomGoo)
        If iBrep IsNot Nothing Then
            Dim brp As OnBrep = Extrude_Face(iBrep, ptTipGoo.Point)
            If brp Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("{0} could not be extruded.", geomGoo.TypeName))
            Else
                iData.SetData(0, New Types.GH_Brep(brp))
            End If
            Return
        End If

        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("Cannot extrude {0} geometry.", geomGoo.TypeName))
    End Sub

    ''' <summary>
    ''' Returns Nothing when Rhino cannot build the surface. Otherwise the surface is turned into a
    ''' Brep and its faces are split at kinks, so a profile with corners gives separate side faces.
    ''' </summary>
    Public Overloads Shared Function Extrude_Curve(ByVal iCurve As IOnCurve, ByVal iTip As IOn3dPoint) As OnBrep
        Dim iSrf As OnSurface = RhUtil.RhinoExtrudeCurveToPoint(iCurve, iTip)
        If iSrf Is Nothing Then Return Nothing
        Dim oBrep As OnBrep = iSrf.BrepForm
        oBrep.SplitKinkyFaces()
        Return oBrep
    End Function

    Public Overloads Shared Function Extrude_Face(ByVal iBase As IOnBrep, ByVal iTip As IOn3dPoint) As OnBrep
        Dim crExtruded As New List(Of OnCurve)

        For iEdge As Integer = 0 To iBase.m_E.Count - 1
            ' An edge used by exactly one trim belongs to only one face, so it lies on the
            ' outline. Interior edges shared by two faces are skipped.
            If iBase.m_E(iEdge).m_ti.Count = 1 Then
                crExtruded.Add(iBase.m_E(iEdge).DuplicateCurve)
            End If
        Next

        Dim crMerged As OnCurve() = Nothing
        ' Joins the loose boundary edges into longer curves. If merging fails or returns Nothing,
        ' the whole face extrusion returns Nothing.
        If Not RhUtil.RhinoMergeCurves(crExtruded.ToArray, crMerged) OrElse crMerged Is Nothing Then Return Nothing

        Dim brExtruded As New List(Of OnBrep)

        ' The base itself is part of the join, so the result closes over the profile.
        brExtruded.Add(New OnBrep(iBase))

        For Each iCrv As OnCurve In crMerged
            Dim brp As OnBrep = Extrude_Curve(iCrv, iTip)
            ' A curve that fails to extrude is dropped without a message, so the join goes ahead
            ' with the sides that did succeed.
            If brp IsNot Nothing Then brExtruded.Add(brp)
        Next

        ' The base copy and all side Breps are joined within the document tolerance. If the join
        ' fails, Nothing is returned.
        Dim oBrep As OnBrep = RhUtil.RhinoJoinBreps(brExtruded.ToArray, DocumentTolerance)
        If oBrep Is Nothing Then Return Nothing

        ' A SolidOrientation of -1 marks a closed solid whose normals point inward, so flipping
        ' makes them point outward. Results with any other value are left as they are.
        If oBrep.SolidOrientation = -1 Then oBrep.Flip()

        Return oBrep
    End Function

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.secondary
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_ExtrudeToPoint
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New System.Guid("{BE6636B2-2F1A-4d42-897B-FDEF429B6F17}")
        End Get
    End Property
End Class
End Namespace
