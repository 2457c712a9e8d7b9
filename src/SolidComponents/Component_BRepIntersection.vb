' Intersects two BReps at the active document's absolute tolerance and writes the intersection
' curves to output 0 and the points to output 1. Curve pieces from RhinoIntersectBreps are first
' joined with RhinoMergeCurves at a finer tolerance, and the raw pieces are written when the merge
' yields nothing. Missing or invalid inputs end the solve quietly; a failed intersection ends it
' with an error.
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.Rhino.RhUtil

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Documentation


Namespace SolidComponents
    Public Class Component_BRepIntersection
        Inherits GH_Component

        Sub New()
            MyBase.New("BRep | BRep", "BBX", "Solve intersection events for two BReps.", "Intersect", "Physical")
        End Sub

#Region "Input and output"
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_BRepParam("BRep", "A", "First BRep", False)
            pManager.Register_BRepParam("BRep", "B", "Second BRep", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
        End Sub
#End Region

#Region "Solve instance"
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
            Dim A, B As GH_Brep : A = Nothing : B = Nothing
            If Not iData.GetData(0, A) Then Exit Sub
            If Not iData.GetData(1, B) Then Exit Sub

            If Not A.IsValid Then Exit Sub
            If Not B.IsValid Then Exit Sub

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            If Not RhinoIntersectBreps(A.BRep, B.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            ' With no curves, output 0 is not set at all, while output 1 is still set below even
            ' when it is empty.
            If iCurves IsNot Nothing AndAlso iCurves.Length > 0 Then
                Dim FinalCurves() As OnCurve = Nothing
                ' The merge tolerance is one hundredth of DocumentTolerance(): a value of 0.01
                ' gives 0.0001, much finer than the tolerance used for the intersection.
                RhinoMergeCurves(iCurves, FinalCurves, 0.01 * DocumentTolerance())

                ' Falls back to the unmerged pieces when FinalCurves is Nothing or empty, so a
                ' merge that yields nothing does not drop the curves that were found.
                If FinalCurves IsNot Nothing AndAlso FinalCurves.Length > 0 Then iData.SetDataList(0, FinalCurves) Else iData.SetDataList(0, iCurves)
            End If

            iData.SetDataList(1, iPoints)
        End Sub
#End Region

#Region "Menu items and other options"
        ''' <summary>
        ''' Grasshopper finds this component in saved definitions by this GUID, so it must not
        ''' change.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{904E4B56-484A-4814-B35F-AA4BAF362117}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_BRepBrepIntersection
            End Get
        End Property
#End Region

    End Class
End Namespace
