' Three Grasshopper components intersect a BRep with a curve or a line and publish the overlap
' curves on output 0 and the intersection points on output 1. Each SolveInstance reads its inputs
' by index, ends quietly when one is missing or invalid, and calls RhinoCurveBrepIntersect with
' the active Rhino document's absolute tolerance. The two line components do not intersect the
' input line itself. They take the BRep's bounding box and intersect the line that
' Param_Line.LineThroughBox returns for the input line and that box. The obsolete line component
' is hidden from the toolbar, and the current one adds a Limit flag that trims the output to one
' point.
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.Rhino.RhUtil

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Documentation


Namespace SolidComponents
    ''' <summary>
    ''' Solve intersection events for a BRep and a Curve.
    ''' </summary>
    Public Class Component_BRepCurveIntersect
        Inherits GH_Component


        ''' <summary>
        ''' The arguments are name, nickname, description, tab and panel, in the order the
        ''' Grasshopper base constructor takes them, so this component appears under Intersect,
        ''' Physical.
        ''' </summary>
        Sub New()
            MyBase.New("BRep | Curve", "BCX", "Solve intersection events for a BRep and a curve.", "Intersect", "Physical")
        End Sub
#Region "Input and output"
        ''' <summary>
        ''' Registration order fixes the input indices: BRep is 0 and Curve is 1, matching the
        ''' GetData calls in SolveInstance.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
            pManager.Register_CurveParam("Curve", "C", "Intersection curve", False)
        End Sub
        ''' <summary>
        ''' Curves become output 0 and points output 1, and SolveInstance writes by these indices,
        ''' so any reordering here must be matched there.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
        End Sub
#End Region

#Region "Solve instance"
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
            Dim B As GH_Brep = Nothing
            Dim C As GH_Curve = Nothing

            ' GetData returns False when an input has no item, and the method then ends with no
            ' output and no runtime message.
            If Not iData.GetData(0, B) Then Exit Sub
            If Not iData.GetData(1, C) Then Exit Sub

            ' Invalid geometry is also skipped silently; only a failed intersection raises an
            ' error message.
            If Not B.IsValid Then Exit Sub
            If Not C.IsValid Then Exit Sub

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            ' The tolerance is read from whichever Rhino document is active when the solution
            ' runs, so the same inputs can give different results under different document
            ' settings. The call fills iCurves and iPoints.
            If Not RhinoCurveBrepIntersect(C.Curve, B.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            iData.SetDataList(0, iCurves)
            iData.SetDataList(1, iPoints)
        End Sub
#End Region

#Region "Menu items and other options"
        ''' <summary>
        ''' Grasshopper identifies the component in saved definitions by this GUID, so it must stay
        ''' unchanged and distinct from the other components' GUIDs.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{20EF81E8-DF15-4a0c-ACF1-993A7607CAFB}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_BRepCurveIntersection
            End Get
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Solve intersection events for a BRep and a Line.
    ''' </summary>
    Public Class Component_BRepLineIntersect_OBSOLETE
        Inherits GH_Component

        ''' <summary>
        ''' Shares the nickname BLX and the Mathematical panel with Component_BRepLineIntersect; the
        ''' name suffix, the hidden exposure and the GUID tell them apart.
        ''' </summary>
        Sub New()
            MyBase.New("BRep | Line [OBSOLETE]", "BLX", "Solve intersection events for a BRep and a line.", "Intersect", "Mathematical")
        End Sub

        ''' <summary>
        ''' Hidden exposure keeps the component off the toolbar, while its GUID still lets saved
        ''' definitions that use it load.
        ''' </summary>
        Public Overrides ReadOnly Property Exposure() As Kernel.GH_Exposure
            Get
                Return Kernel.GH_Exposure.hidden
            End Get
        End Property
#Region "Input and output"
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
            pManager.Register_LineParam("Line", "L", "Intersection line", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
        End Sub
#End Region

#Region "Solve instance"
        ''' <summary>
        ''' Compared with Component_BRepLineIntersect, this version has no Limit input and always
        ''' writes every curve and point as whole lists.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
            Dim B As GH_Brep = Nothing
            Dim L As GH_Line = Nothing

            If Not iData.GetData(0, B) Then Exit Sub
            If Not iData.GetData(1, L) Then Exit Sub

            If Not B.IsValid Then Exit Sub
            If Not L.IsValid Then Exit Sub

            ' The bounding box is the only thing besides the line that LineThroughBox gets, so a
            ' missing box aborts with an error rather than falling back to the raw line.
            Dim iBox As IOnBoundingBox = B.Boundingbox
            If iBox Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "BRep bounding box could not be resolved")
                Exit Sub
            End If

            ' LineThroughBox returns Nothing when it cannot build the line; this check turns that
            ' into an error message instead of passing Nothing on to OnLineCurve.
            Dim iLine As OnLine = Param_Line.LineThroughBox(L, iBox)
            If iLine Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Line through box operation could not be resolved")
                Exit Sub
            End If

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            ' The intersector takes a curve, so the OnLine is wrapped in an OnLineCurve before the
            ' call.
            If Not RhinoCurveBrepIntersect(New OnLineCurve(iLine), B.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            ' All overlap curves and points are set as whole lists, as the current component does.
            iData.SetDataList(0, iCurves)
            iData.SetDataList(1, iPoints)
        End Sub
#End Region

#Region "Menu items and other options"
        ''' <summary>
        ''' This GUID is distinct from the current line component's, so saved definitions load the
        ''' hidden version wherever it was used.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{56D07F15-E6D5-448c-B96F-6B36AF0F5547}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_BRepLineIntersection
            End Get
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Solve intersection events for a BRep and a Line.
    ''' </summary>
    Public Class Component_BRepLineIntersect
        Inherits GH_Component


        Sub New()
            MyBase.New("BRep | Line", "BLX", "Solve intersection events for a BRep and a line.", "Intersect", "Mathematical")
        End Sub

#Region "Input and output"
        ''' <summary>
        ''' Inputs 0 and 1 match the obsolete component; input 2 is the Limit flag that
        ''' SolveInstance reads into F.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
            pManager.Register_LineParam("Line", "L", "Intersection line", False)

            pManager.Register_BooleanParam("Limit", "Lf", "Limit to first intersection", False, False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
        End Sub
#End Region

#Region "Solve instance"
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)

            Dim B As GH_Brep = Nothing
            Dim L As GH_Line = Nothing
            Dim F As GH_Boolean = Nothing

            If Not iData.GetData(0, B) Then Exit Sub
            If Not iData.GetData(1, L) Then Exit Sub
            ' Limit is required like the geometry inputs, so a missing value ends the solve with
            ' no output.
            If Not iData.GetData(2, F) Then Exit Sub

            If Not B.IsValid Then Exit Sub
            If Not L.IsValid Then Exit Sub
            If Not F.IsValid Then Exit Sub

            Dim iBox As IOnBoundingBox = B.Boundingbox
            If iBox Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "BRep bounding box could not be resolved")
                Exit Sub
            End If

            Dim iLine As OnLine = Param_Line.LineThroughBox(L, iBox)
            If iLine Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Line through box operation could not be resolved")
                Exit Sub
            End If

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            If Not RhinoCurveBrepIntersect(New OnLineCurve(iLine), B.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            ' With Limit set, output 0 stays empty even when overlap curves exist. Without it,
            ' curves are written only when there is at least one.
            If iCurves.Length > 0 AndAlso Not F.Value Then
                iData.SetDataList(0, iCurves)
            End If
            ' When no point is found, output 1 stays empty in both modes. With Limit set, only
            ' iPoints(0) is written as a single item. For example, if three points are found,
            ' output 1 holds just the first entry of the array in the order the intersector
            ' returned them.
            If iPoints.Count > 0 Then
                If F.Value Then
                    iData.SetData(1, iPoints(0))
                Else
                    iData.SetDataList(1, iPoints)
                End If
            End If
        End Sub
#End Region

#Region "Menu items and other options"
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{FF880808-6DAF-4f6c-88C1-058120AD6BA9}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_BRepLineIntersection
            End Get
        End Property
#End Region
    End Class
End Namespace
