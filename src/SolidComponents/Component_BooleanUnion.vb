Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS


Namespace SolidComponents
    ''' <summary>
    ''' Component to create solid union of two or more existing BReps. 
    ''' Breps do not necessarily need to be 'solid'.
    ''' </summary>
    Public Class Component_BooleanUnion
        Inherits GH_Component

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New("Solid Union", "SUnion", "Perform a solid union on a set of BReps.", "Intersect", "Boolean")
        End Sub

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            ' List access: all BReps arrive in one solve and are unioned together in a single
            ' call.
            pManager.Register_BRepParam("BReps", "B", "BReps to union", True)
        End Sub

        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Union result")
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData"></param>
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            ' Declare placeholder variables and assign initial invalid data. 
            ' This way, if the input parameters fail to supply valid data, we know when to bail out.
            Dim hasVoids As Boolean
            Dim iBrep As GH_Brep

            Dim iBreps As New List(Of GH_Brep)()

            ' Attempt to fetch data
            If Not iData.GetDataList(0, iBreps) Then Return

            ' Check to see if data is valid
            Dim breps As New List(Of OnBrep)
            ' Null and invalid items are skipped without a message. A warning appears only when no
            ' usable BRep is left.
            For Each iBrep In iBreps
                If iBrep Is Nothing Then Continue For
                If iBrep.IsValid Then breps.Add(iBrep.BRep)
            Next
            If breps.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No BRep geometry could be reconstructed")
                Return
            End If

            ' The result is an array, because a union may produce several separate BReps.
            Dim iUnion() As OnBrep = Nothing
            ' A failed call gives a warning here, while the intersection component raises an
            ' error. The tolerance is the active Rhino document's absolute tolerance. hasVoids is
            ' filled by the call but never read.
            If Not RhUtil.RhinoBooleanUnion(breps.ToArray(), RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, hasVoids, iUnion) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Union operation failed")
                Return
            End If
            ' The call can succeed yet return no array. That case is reported as an empty result,
            ' not as a failure.
            If iUnion Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Union set is empty")
                Return
            End If

            ' Assign data to output parameter - array set
            iData.SetDataList(0, iUnion)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        ''' <summary>
        ''' Gets the unique ID for this component. Do not change this ID after release.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{10434A15-DA85-4281-BB64-A2B3A995B9C6}")
            End Get
        End Property

        ''' <summary>
        ''' Gets an icon for the component.
        ''' </summary>
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_BooleanUnion
            End Get
        End Property

    End Class
End Namespace
