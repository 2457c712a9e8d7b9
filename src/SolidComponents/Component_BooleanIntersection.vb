Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace SolidComponents
    ''' <summary>
    ''' Component to create the solid intersection of two sets of BReps. 
    ''' Breps do not necessarily need to be 'solid'.
    ''' </summary>
    Public Class Component_BooleanIntersection
        Inherits GH_Component

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New("Solid Intersection", "SInt", "Perform a solid intersection on two BRep sets.", "Intersect", "Boolean")
        End Sub

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
            ' Both inputs use list access, so each set is passed whole to one boolean call rather
            ' than matched item by item.
            pManager.Register_BRepParam("First set", "A", "First BRep set", True)
            pManager.Register_BRepParam("Second set", "B", "Second BRep set", True)
        End Sub

        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Intersection result")
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData"></param>
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            ' Declare placeholder variables and assign initial invalid data. 
            ' This way, if the input parameters fail to supply valid data, we know when to bail out.
            Dim hasVoids As Boolean

            Dim brepSetA As New List(Of GH_Brep)()
            Dim brepSetB As New List(Of GH_Brep)()

            ' Attempt to fetch data
            If Not iData.GetDataList(0, brepSetA) Then Return
            If Not iData.GetDataList(1, brepSetB) Then Return

            ' Check to see if data is valid
            '------------------------------------------------------------------------
            Dim brepsA As New List(Of OnBrep)
            ' Null and invalid items are dropped from each set without a message. The checks below
            ' fire only when a set ends up empty.
            For Each iBrep As GH_Brep In brepSetA
                If iBrep Is Nothing Then Continue For
                If iBrep.IsValid Then brepsA.Add(iBrep.BRep)
            Next
            Dim brepsB As New List(Of OnBrep)
            For Each iBrep As GH_Brep In brepSetB
                If iBrep Is Nothing Then Continue For
                If iBrep.IsValid Then brepsB.Add(iBrep.BRep)
            Next
            ' Both sets need at least one valid BRep. Set A is checked first, so when both sets
            ' are empty only its warning appears.
            If brepsA.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "First BRep set is empty")
                Return
            End If
            If brepsB.Count = 0 Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Second BRep set is empty")
                Return
            End If

            Dim iIntersection() As OnBrep = Nothing
            ' The sets are passed in the order A, then B. A failed call raises an error, while the
            ' union, difference and trim components only warn. hasVoids is filled but never read.
            If Not RhUtil.RhinoBooleanIntersection(brepsA.ToArray(), brepsB.ToArray(), RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, hasVoids, iIntersection) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Boolean Intersection operation failed")
                Return
            End If
            ' A successful call with a Nothing array is reported as an empty intersection rather
            ' than a failure.
            If iIntersection Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Boolean Intersection set is empty")
                Return
            End If

            ' Assign data to output parameter
            iData.SetDataList(0, iIntersection)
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
                Return New Guid("{5723C845-CAFC-442d-A667-8C76532845E6}")
            End Get
        End Property

        ''' <summary>
        ''' Gets an icon for the component.
        ''' </summary>
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_BooleanIntersection
            End Get
        End Property

    End Class
End Namespace
