' A hidden component intersects a surface with a line. It takes the surface's bounding box, then
' intersects the line that Param_Line.LineThroughBox returns for it with the surface's BRep form,
' at the active document's absolute tolerance, and writes the overlap curves and points. It then
' finds UV coordinates and the surface normal for each point by closest-point search, as the
' surface–curve components do.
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
    ''' Solve intersection events for a Surface and a Line.
    ''' </summary>
    Public Class Component_SurfaceLineIntersect_OBSOLETE
        Inherits GH_Component

        ''' <summary>
        ''' Shares the nickname SCX with both surface–curve components but sits in the Mathematical
        ''' panel.
        ''' </summary>
        Sub New()
            MyBase.New("Surface | Line [OBSOLETE]", "SCX", "Solve intersection events for a surface and a line.", "Intersect", "Mathematical")
        End Sub
        Public Overrides ReadOnly Property Exposure() As Kernel.GH_Exposure
            Get
                Return Kernel.GH_Exposure.hidden
            End Get
        End Property

#Region "Input and output"
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
            pManager.Register_LineParam("Line", "L", "Intersection line", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
            pManager.Register_PointParam("UV Points", "uv", "Surface {uv} coordinates at intersection events")
            pManager.Register_VectorParam("Normal", "N", "Surface normal vector at intersection events")
            ' The UV output at index 2 is hidden from preview, since its coordinates are surface
            ' parameters rather than model positions.
            pManager.Param(2).Hidden = True
        End Sub
#End Region

#Region "Solve instance"
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
            Dim S As GH_Surface = Nothing
            Dim L As GH_Line = Nothing

            If Not iData.GetData(0, S) Then Exit Sub
            If Not iData.GetData(1, L) Then Exit Sub

            ' Invalid inputs end the solve silently; the later failures add error messages.
            If Not S.IsValid Then Exit Sub
            If Not L.IsValid Then Exit Sub

            ' LineThroughBox works from this box, so without it there is no line to intersect.
            Dim iBox As IOnBoundingBox = S.Boundingbox
            If iBox Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Bounding box computatation failed")
                Exit Sub
            End If

            ' A Nothing result from LineThroughBox is reported as an error rather than passed on
            ' to OnLineCurve.
            Dim iLine As OnLine = Param_Line.LineThroughBox(L, iBox)
            If iLine Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Ray could not be projected.")
                Exit Sub
            End If

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            ' OnLineCurve wraps the OnLine because RhinoCurveBrepIntersect expects a curve.
            If Not RhinoCurveBrepIntersect(New OnLineCurve(iLine), S.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            iData.SetDataList(0, iCurves)
            iData.SetDataList(1, iPoints)

            ' Outputs 2 and 3 are filled once per point in the same order, so the UV and normal
            ' items line up with the points.
            Dim iPoint2D As New List(Of On3dPoint)
            Dim iNormals As New List(Of On3dVector)
            For i As Integer = 0 To iPoints.Count - 1
                Dim U, V As Double
                ' Closest-point search maps each 3D point to U and V. A point found at U = 1, V =
                ' 2 yields the UV item (1, 2, 0), and the normal below is taken at those same
                ' values.
                S.Surface.GetClosestPoint(iPoints(i), U, V)

                iPoint2D.Add(New On3dPoint(U, V, 0.0))
                iNormals.Add(S.Surface.NormalAt(U, V))
            Next
            iData.SetDataList(2, iPoint2D)
            iData.SetDataList(3, iNormals)
        End Sub
#End Region

#Region "Menu items and other options"
        ''' <summary>
        ''' Grasshopper finds this component in saved definitions by this GUID, so it must not
        ''' change.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{F61160FC-CBED-4de2-A9E2-5B1D03C97303}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SurfaceLineIntersection
            End Get
        End Property
#End Region

    End Class
End Namespace
