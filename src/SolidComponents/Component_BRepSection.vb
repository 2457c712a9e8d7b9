Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace SolidComponents
    ''' <summary>
    ''' Component to section a BRep with a plane.
    ''' </summary>
    Public Class Component_BRepSection
        Inherits GH_Component

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New("BRep | Plane", "Sec", "Solve intersection events for a BRep and a plane (otherwise known as section).", "Intersect", "Mathematical")
        End Sub

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
            pManager.Register_PlaneParam("Plane", "P", "Section plane", False)
        End Sub

        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Section curves")
            pManager.Register_PointParam("Points", "P", "Section points")
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData"></param>
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            ' Declare placeholder variables and assign initial invalid data. 
            ' This way, if the input parameters fail to supply valid data, we know when to bail out.
            Dim ghBrep As GH_Brep = Nothing
            Dim ghPlane As GH_Plane = Nothing

            ' Attempt to fetch data
            If Not iData.GetData(0, ghBrep) Then Return
            If Not iData.GetData(1, ghPlane) Then Return

            If Not ghBrep.IsValid Then Return
            If Not ghPlane.IsValid Then Return

            ' The plane becomes a finite plane surface sized from the BRep's bounding box, because
            ' the intersection below works between two BReps and needs a bounded second shape.
            Dim oPlane As OnPlaneSurface = Param_Plane.PlaneThroughBox(ghPlane, ghBrep.Boundingbox)
            If oPlane Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Section plane could not be constructed")
                Return
            End If
            ' Converting the plane surface to a BRep lets the BRep-BRep intersection take it. A
            ' failed conversion ends the solve without any message.
            Dim oISec As OnBrep = oPlane.BrepForm()
            If oISec Is Nothing Then Return

            Dim iIntrs() As OnCurve = Nothing
            Dim oPoints As On3dPointArray = New On3dPointArray()
            ' Curves and points come back through separate arguments. The intersection uses the
            ' active Rhino document tolerance.
            If Not RhUtil.RhinoIntersectBreps(ghBrep.BRep, oISec, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iIntrs, oPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Return
            End If

            ' When there are no section curves, the curve output is left unset. The point output
            ' below is still written, even if it is empty.
            If iIntrs IsNot Nothing AndAlso iIntrs.Length > 0 Then
                'Join curves aggressively
                Dim iJoinedCurve() As OnCurve = Nothing
                ' The join tolerance is a hundredth of the Grasshopper document tolerance, so 0.01
                ' gives 0.0001 and only ends closer than that are merged. The return value is not
                ' checked, and an empty result falls back to the unjoined pieces.
                RhUtil.RhinoMergeCurves(iIntrs, iJoinedCurve, GH_Component.DocumentTolerance * 0.01)

                'Break up into separate curves, as component specifically requests
                If iJoinedCurve IsNot Nothing AndAlso iJoinedCurve.Length > 0 Then
                    ' Assign data to output parameter
                    iData.SetDataList(0, iJoinedCurve)
                Else
                    'Fallback in case joining failed
                    iData.SetDataList(0, iIntrs)
                End If
            End If

            'Assign Section Points to output
            iData.SetDataList(1, oPoints)
        End Sub

        ''' <summary>
        ''' Gets the unique ID for this component. Do not change this ID after release.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4FE828E8-FA95-4cc5-9A8C-C33856ECC783}")
            End Get
        End Property

        ''' <summary>
        ''' Gets an icon for the component.
        ''' </summary>
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_Section
            End Get
        End Property
    End Class
End Namespace
