' Two components intersect a surface with a curve by passing the surface's BRep form to
' RhinoCurveBrepIntersect at the active document's absolute tolerance. After writing the overlap
' curves and points, each one projects every intersection point back onto the surface with
' GetClosestPoint to get its UV coordinates and the surface normal there. The current component
' also finds the curve parameter and tangent at each point. All per-point outputs are filled in
' one loop, so item i of each belongs to point i. The obsolete version is hidden and checks its
' inputs with LoadGeometry rather than IsValid.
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
    ''' <summary>
    ''' Solve intersection events for a Surface and a Curve.
    ''' </summary>
    Public Class Component_SurfaceCurveIntersect_OBSOLETE
        Inherits GH_Component

        Sub New()
            MyBase.New("SC Intersect [OBSOLETE]", "SCX", "Solve intersection events for a surface and a curve.", "Intersect", "Physical")
        End Sub

        ''' <summary>
        ''' Hidden exposure keeps it off the toolbar, while saved definitions still find it by its
        ''' GUID.
        ''' </summary>
        Public Overrides ReadOnly Property Exposure() As Kernel.GH_Exposure
            Get
                Return Kernel.GH_Exposure.hidden
            End Get
        End Property

#Region "Input and output"
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
            pManager.Register_CurveParam("Curve", "C", "Intersection curve", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
            pManager.Register_PointParam("UV Points", "uvP", "Intersection {uv} coordinates")
            pManager.Register_VectorParam("Normal", "N", "Normal vector at intersection")
            ' Output 2, the UV points, is marked hidden, so its points, which hold surface
            ' parameters rather than model coordinates, are not previewed.
            pManager.Param(2).Hidden = True
        End Sub
#End Region

#Region "Solve instance"
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
            Dim S As GH_Surface = Nothing
            Dim C As GH_Curve = Nothing

            If Not iData.GetData(0, S) Then Exit Sub
            If Not iData.GetData(1, C) Then Exit Sub

            ' Unlike the IsValid checks elsewhere, a load failure here reports an error instead of
            ' exiting silently.
            If Not S.LoadGeometry() Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface geometry failed to load")
                Exit Sub
            End If
            If Not C.LoadGeometry() Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve geometry failed to load")
                Exit Sub
            End If

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            ' The surface is passed in as S.BRep, so the same curve–BRep routine serves both kinds
            ' of input.
            If Not RhinoCurveBrepIntersect(C.Curve, S.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            iData.SetDataList(0, iCurves)
            iData.SetDataList(1, iPoints)
            Dim iPoint2D As New List(Of On3dPoint)
            Dim iNormals As New List(Of On3dVector)
            ' Only points get per-point data; overlap curves in iCurves have no UV or normal
            ' entries.
            For i As Integer = 0 To iPoints.Count - 1
                Dim U, V As Double
                ' Each 3D point is mapped back to surface parameters by closest-point search
                ' rather than taken from the intersector. If that search gives U = 0.25 and V =
                ' 0.5, the UV output gets (0.25, 0.5, 0).
                S.Surface.GetClosestPoint(iPoints(i), U, V)

                iPoint2D.Add(New On3dPoint(U, V, 0.0))
                iNormals.Add(S.Surface.NormalAt(U, V))
            Next
            iData.SetDataList(2, iPoint2D)
            iData.SetDataList(3, iNormals)
        End Sub
#End Region

#Region "Menu items and other options"
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{BDA0FF8B-C83A-4c3b-A11E-053756812F53}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SurfaceCurveIntersection
            End Get
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Solve intersection events for a Surface and a Curve.
    ''' </summary>
    Public Class Component_SurfaceCurveIntersect
        Inherits GH_Component

        ''' <summary>
        ''' Uses the same nickname SCX as the obsolete class; the obsolete one is told apart by its
        ''' name suffix, hidden exposure and GUID.
        ''' </summary>
        Sub New()
            MyBase.New("Surface | Curve", "SCX", "Solve intersection events for a surface and a curve.", "Intersect", "Physical")
        End Sub

#Region "Input and output"
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
            pManager.Register_CurveParam("Curve", "C", "Intersection curve", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
            pManager.Register_PointParam("UV Points", "uv", "Surface {uv} coordinates at intersection events")
            pManager.Register_VectorParam("Normal", "N", "Surface normal vector at intersection events")
            ' Outputs 4 and 5, the curve parameter and tangent, exist only in this version;
            ' indices 0 to 3 match the obsolete component.
            pManager.Register_DoubleParam("Parameters", "t", "Curve parameter at intersection events")
            pManager.Register_VectorParam("Tangent", "T", "Curve tangent vector at intersection events")
            pManager.Param(2).Hidden = True
        End Sub
#End Region

#Region "Solve instance"
        Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
            Dim S As GH_Surface = Nothing
            Dim C As GH_Curve = Nothing

            If Not iData.GetData(0, S) Then Exit Sub
            If Not iData.GetData(1, C) Then Exit Sub

            ' Invalid input ends the solve silently, unlike the LoadGeometry checks of the
            ' obsolete class.
            If Not S.IsValid Then Exit Sub
            If Not C.IsValid Then Exit Sub

            Dim iCurves() As OnCurve = Nothing
            Dim iPoints As New On3dPointArray()

            If Not RhinoCurveBrepIntersect(C.Curve, S.BRep, RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            iData.SetDataList(0, iCurves)
            iData.SetDataList(1, iPoints)

            ' Results are wrapped in Grasshopper types (GH_Point, GH_Vector, GH_Number) instead of
            ' the raw OpenNURBS values the obsolete class outputs.
            Dim iPoint2D As New List(Of GH_Point)
            Dim iNormals, iTangents As New List(Of GH_Vector)
            Dim iParameters As New List(Of GH_Number)

            For i As Integer = 0 To iPoints.Count - 1
                Dim U, V As Double
                S.Surface.GetClosestPoint(iPoints(i), U, V)

                Dim t As Double
                ' The curve parameter is also recovered by closest-point search from the 3D point,
                ' so t is in the curve's own parameterization rather than normalized.
                C.Curve.GetClosestPoint(iPoints(i), t)

                iPoint2D.Add(New GH_Point(U, V, 0.0))

                iNormals.Add(New GH_Vector(S.Surface.NormalAt(U, V)))
                iParameters.Add(New GH_Number(t))
                ' The tangent is evaluated at the same t, so parameters and tangents line up by
                ' index with the points.
                iTangents.Add(New GH_Vector(C.Curve.TangentAt(t)))
            Next

            iData.SetDataList(2, iPoint2D)
            iData.SetDataList(3, iNormals)
            iData.SetDataList(4, iParameters)
            iData.SetDataList(5, iTangents)
        End Sub
#End Region

#Region "Menu items and other options"
        ''' <summary>
        ''' Grasshopper identifies the component in saved definitions by this GUID, so it must stay
        ''' unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{68546DD0-AA82-471c-87E9-81CB16AC50ED}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SurfaceCurveIntersection
            End Get
        End Property

#End Region
    End Class
End Namespace
