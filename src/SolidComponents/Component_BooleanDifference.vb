Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS


Namespace SolidComponents
    ''' <summary>
    ''' Component to create the solid difference of two sets of BReps. 
    ''' Breps do not necessarily need to be 'solid'.
    ''' </summary>
    Public Class Component_BooleanDifference
        Inherits GH_Component

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New("Solid Difference", "SDiff", "Perform a solid difference on two BRep sets.", "Intersect", "Boolean")
        End Sub

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            ' A is the set being cut and B holds the cutters, so swapping the inputs changes the
            ' result.
            pManager.Register_BRepParam("First set", "A", "First BRep set", True)
            pManager.Register_BRepParam("Second set", "B", "Second BRep set", True)
        End Sub

        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Difference result")
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData"></param>
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            ' Declare placeholder variables and assign initial invalid data. 
            ' This way, if the input parameters fail to supply valid data, we know when to bail out.
            Dim hasVoids As Boolean
            ' This is passed as the difference call's cutter-keep argument and never read
            ' afterwards.
            Dim optionalCutterKeep As New Arrayint()

            Dim brepSetA As New List(Of GH_Brep)()
            Dim brepSetB As New List(Of GH_Brep)()

            ' Attempt to fetch data
            If Not iData.GetDataList(0, brepSetA) Then Return
            If Not iData.GetDataList(1, brepSetB) Then Return

            ' Check to see if data is valid
            '------------------------------------------------------------------------
            Dim brepsA As New List(Of OnBrep)
            ' Null and invalid items are dropped from both sets without a message.
            For Each iBrep As GH_Brep In brepSetA
                If iBrep Is Nothing Then Continue For
                If iBrep.IsValid Then brepsA.Add(iBrep.BRep)
            Next
            Dim brepsB As New List(Of OnBrep)
            For Each iBrep As GH_Brep In brepSetB
                If iBrep Is Nothing Then Continue For
                If iBrep.IsValid Then brepsB.Add(iBrep.BRep)
            Next
            ' Both sets need at least one valid BRep before the call. An empty cutter set
            ' therefore gives a warning instead of returning A unchanged.
            If brepsA.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "First BRep set is empty")
                Return
            End If
            If brepsB.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Second BRep set is empty")
                Return
            End If

            Dim iDifference() As OnBrep = Nothing
            ' Both whole sets go into one call at the active Rhino document tolerance. Failure
            ' gives a warning here, not an error. hasVoids is filled but never read.
            If Not RhUtil.RhinoBooleanDifference(brepsA.ToArray(), brepsB.ToArray(), RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, hasVoids, iDifference, optionalCutterKeep) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Difference operation failed")
                Return
            End If
            ' A successful call with a Nothing array is reported as an empty result rather than a
            ' failure.
            If iDifference Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Difference set is empty")
                Return
            End If

            ' Assign data to output parameter
            iData.SetDataList(0, iDifference)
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
                Return New Guid("{FAB11C30-2D9C-4d15-AB3C-2289F1AE5C21}")
            End Get
        End Property

        ''' <summary>
        ''' Gets an icon for the component.
        ''' </summary>
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_BooleanDifference
            End Get
        End Property

    End Class
End Namespace
