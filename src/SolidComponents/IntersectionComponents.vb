' Three Grasshopper components are defined here. The first intersects a surface with a line and
' reports the hit points, their surface {u,v} parameters and the surface normals. The other two
' work on planar regions: they flatten closed curves onto one plane, fill each curve into a planar
' Brep, combine those Breps with Rhino's planar region booleans, and then rebuild outline curves
' from the naked edges of the results. Region Difference calls the union class's shared helpers in
' the same order as Region Union: choose the plane, project, fill, run the boolean, then extract
' the borders. Tolerances come from the active Rhino document.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports GH_IO.Serialization

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SolidComponents

    ''' <summary>
    ''' The intersection is run against whatever Param_Line.LineThroughBox returns for the input
    ''' line and the surface's bounding box, not against the input line itself.
    ''' </summary>
    Public Class Component_SurfaceLineIntersect
        Inherits GH_Component

#Region " Constructors "


        Sub New()
            MyBase.New("Surface | Line", "SCX", "Solve intersection events for a surface and a line.", "Intersect", "Mathematical")
        End Sub

#End Region

#Region " Auxiliary classes "

#End Region

#Region " Inputs and outputs "


        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
            pManager.Register_LineParam("Line", "L", "Intersection line", False)
            pManager.Register_BooleanParam("Limit", "Lf", "Limit to first intersection", False, False)
        End Sub

        ''' <summary>
        ''' SolveInstance writes to these outputs by index: 0 is the curves, 1 the points, 2 the uv
        ''' points and 3 the normals.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
            pManager.Register_PointParam("Points", "P", "Intersection points")
            pManager.Register_PointParam("UV Points", "uv", "Surface {uv} coordinates at intersection events")
            pManager.Register_VectorParam("Normal", "N", "Surface normal vector at intersection events")
            ' The uv points are emitted as (u, v, 0), which are parameter-space values rather than
            ' world positions, so their preview is switched off.
            pManager(2).Hidden = True
        End Sub

#End Region

#Region " Computation body "


        ''' <summary>
        ''' If any of the three inputs is missing or invalid, the method exits silently, with no
        ''' message and no outputs.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
            Dim RhBRep As GH_Surface = Nothing
            Dim RhLine As GH_Line = Nothing
            Dim FlgFirstOnly As GH_Boolean = Nothing

            If Not iData.GetData(0, RhBRep) Then Exit Sub
            If Not iData.GetData(1, RhLine) Then Exit Sub
            If Not iData.GetData(2, FlgFirstOnly) Then Exit Sub

            If Not RhBRep.IsValid Then Exit Sub
            If Not RhLine.IsValid Then Exit Sub
            If Not FlgFirstOnly.IsValid Then Exit Sub

            Dim BBox As IOnBoundingBox = RhBRep.Boundingbox

            If (BBox Is Nothing) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Bounding box computatation failed")
                Exit Sub
            End If

            ' A Nothing result is treated as an error, and the method stops before any
            ' intersection is attempted.
            Dim lnProjec As OnLine = Param_Line.LineThroughBox(RhLine, BBox)

            If (lnProjec Is Nothing) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Ray could not be projected.")
                Exit Sub
            End If

            ' icCurves receives the overlap curves from the intersector, while IntPts collects the
            ' isolated hit points.
            Dim icCurves() As OnCurve = Nothing
            Dim IntPts As On3dPointArray = New On3dPointArray

            ' The tolerance is the active document's absolute tolerance, so results follow that
            ' document's settings. A False return sets no outputs.
            If (Not RhUtil.RhinoCurveBrepIntersect(New OnLineCurve(lnProjec), RhBRep.BRep, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance, icCurves, IntPts)) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Exit Sub
            End If

            ' Overlap curves are output only when Limit is off. With Limit on, output 0 stays
            ' empty even if overlaps were found.
            If ((icCurves IsNot Nothing) AndAlso Not FlgFirstOnly.Value) Then iData.SetDataList(0, icCurves)

            ' With no points, outputs 1 to 3 stay empty, although output 0 may already hold
            ' curves.
            If (IntPts.Count > 0) Then
                Dim uParam As Double
                Dim vParam As Double

                ' "First" here means element 0 of the array as the intersector filled it; the code
                ' does not sort the points along the line.
                If FlgFirstOnly.Value Then
                    ' The {u,v} values come from the closest-point search on the underlying
                    ' surface, not from the intersector. A hit lying at parameters (0.5, 0.25) is
                    ' emitted as the point (0.5, 0.25, 0), and its normal is evaluated there.
                    RhBRep.Surface.GetClosestPoint(IntPts(0), uParam, vParam)
                    iData.SetData(1, IntPts(0))
                    iData.SetData(2, New GH_Point(uParam, vParam, 0))
                    iData.SetData(3, New GH_Vector(RhBRep.Surface.NormalAt(uParam, vParam)))
                Else
                    iData.SetDataList(1, IntPts)

                    Dim uvPoints As New List(Of GH_Point)
                    Dim normals As New List(Of GH_Vector)

                    ' Both lists are built in IntPts order, so item i of outputs 1, 2 and 3
                    ' describes the same event.
                    For Each point As On3dPoint In IntPts
                        RhBRep.Surface.GetClosestPoint(point, uParam, vParam)
                        uvPoints.Add(New GH_Point(uParam, vParam, 0.0))
                        normals.Add(New GH_Vector(RhBRep.Surface.NormalAt(uParam, vParam)))
                    Next

                    iData.SetDataList(2, uvPoints)
                    iData.SetDataList(3, normals)
                End If
            End If

        End Sub

#End Region

#Region " Component properties "
        ''' <summary>
        ''' This GUID identifies the component inside saved Grasshopper files, so changing it breaks
        ''' existing definitions that use it.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{C2C73357-BFD2-45af-89FF-40CA02A3442F}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SurfaceLineIntersection
            End Get
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Besides the union component, this class hosts the shared helpers FindPlane,
    ''' ProjectClosedCurves, FillCurves and DuplicateBorders, which Region Difference also calls.
    ''' </summary>
    Public Class Component_CurveBooleanUnion
        Inherits GH_Component
        Sub New()
            MyBase.New("Region Union", "RUnion", "Union of a set of planar closed curves (regions)", "Intersect", "Boolean")
        End Sub

        Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_CurveParam("Curves", "C", "Curves for boolean union operation", True)
            pManager.Register_PlaneParam("Plane", "P", "Optional plane for boolean solution")
            ' When the plane is absent or invalid, SolveInstance fits a plane to the curves
            ' instead.
            pManager(1).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Result", "R", "Result outlines of boolean union")
        End Sub
        ''' <summary>
        ''' Null and invalid curves are dropped without a message. Open curves survive this step and
        ''' are discarded later, during projection.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
            Dim GhCurves As New List(Of GH_Curve)
            Dim GhPlane As GH_Plane = Nothing
            Dim plSolve As OnPlane = Nothing

            If Not iData.GetDataList(0, GhCurves) Then Exit Sub

            Dim icAll As New List(Of OnCurve)

            For Each ghCrv As GH_Curve In GhCurves
                If (ghCrv Is Nothing) Then Continue For
                If (ghCrv.IsValid) Then icAll.Add(ghCrv.Curve)
            Next

            ' The return value is ignored because the plane is optional; GhPlane stays Nothing
            ' when no plane is supplied.
            iData.GetData(1, GhPlane)

            If (GhPlane Is Nothing) Then
                plSolve = FindPlane(icAll)
            Else
                If GhPlane.IsValid Then plSolve = GhPlane.DuplicatePlaneGeometry Else plSolve = FindPlane(icAll)
            End If

            ' Only closed curves come back from this call, already flattened onto plSolve.
            Dim icProjec As List(Of OnCurve) = ProjectClosedCurves(icAll, plSolve)

            ' When no closed curves are supplied, the result is an empty output rather than an
            ' error.
            If (icProjec.Count = 0) Then
                iData.SetDataList(0, icProjec)
                Exit Sub
            End If

            Dim brFilled As List(Of OnBrep) = FillCurves(icProjec)

            If (brFilled.Count = 0) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection")
                Exit Sub
            End If

            Dim brSolve() As OnBrep = Nothing

            ' Only a Nothing result array is treated as failure here; the Boolean return value is
            ' not checked.
            RhUtil.RhPlanarRegionBoolean(brFilled.ToArray, plSolve, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance, brSolve)

            If (brSolve Is Nothing) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Region union returned no results.")
                Exit Sub
            End If

            Dim icResult As List(Of OnCurve) = DuplicateBorders(brSolve)

            If (icResult Is Nothing) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Outlines failed to join.")
                Exit Sub
            End If

            iData.SetDataList(0, icResult)
        End Sub

        ''' <summary>
        ''' The plane is fitted to the control points of each curve's NURBS form, and curves with no
        ''' NURBS form are skipped. A closed degree-1 square in z = 0 contributes five control
        ''' points, all with z = 0, so the fitted plane lies in z = 0. boxFit receives the fitting
        ''' bounding box, but that box is discarded.
        ''' </summary>
        Public Shared Function FindPlane(ByVal C As List(Of OnCurve)) As OnPlane

            ' 500 is only the starting capacity; Append grows the array beyond it.
            Dim vePoints As New ArrayOn3dPoint(500)

            For Each crv As OnCurve In C
                Dim nc As OnNurbsCurve = crv.NurbsCurve()
                If (nc Is Nothing) Then Continue For

                For i As Integer = 0 To nc.CVCount - 1
                    Dim vep As New On3dPoint
                    nc.GetCV(i, vep)
                    vePoints.Append(vep)
                Next
            Next

            Dim plSolve As New OnPlane
            Dim boxFit As New OnBoundingBox

            RhUtil.RhinoFitPlaneToPoints(vePoints, plSolve, boxFit)

            Return plSolve
        End Function

        ''' <summary>
        ''' Each closed curve is copied and the copy is flattened with a planar projection onto P,
        ''' so the input curves are left unchanged. For example, a closed curve at z = 5 projected
        ''' onto the world XY plane lands at z = 0. Open curves and copies that are invalid after
        ''' the transform are dropped.
        ''' </summary>
        Public Shared Function ProjectClosedCurves(ByVal C As List(Of OnCurve), ByVal P As IOnPlane) As List(Of OnCurve)
            Dim icProjec As New List(Of OnCurve)

            Dim xfProjec As New OnXform

            xfProjec.PlanarProjection(P)

            For Each crv As OnCurve In C
                If Not (crv.IsClosed) Then Continue For
                Dim rgOut As OnCurve = crv.DuplicateCurve
                rgOut.Transform(xfProjec)
                If (rgOut.IsValid) Then icProjec.Add(rgOut)
            Next

            Return icProjec
        End Function

        ''' <summary>
        ''' Each curve is filled on its own, so a curve that fails to fill contributes nothing
        ''' without stopping the others. The Breps are returned in input order.
        ''' </summary>
        Public Shared Function FillCurves(ByVal C As List(Of OnCurve)) As List(Of OnBrep)
            Dim rgFilled As New List(Of OnBrep)

            For Each crv As IOnCurve In C
                Dim brTemp() As OnBrep = Nothing
                If (RhUtil.RhinoMakePlanarBreps(New IOnCurve() {crv}, brTemp) AndAlso (brTemp IsNot Nothing)) Then rgFilled.AddRange(brTemp)
            Next


            Return rgFilled
        End Function

        ''' <summary>
        ''' For each Brep, the naked edges (edges used by exactly one trim and carrying a 3D curve)
        ''' are duplicated and joined into outlines. If merging fails for a Brep, its unjoined
        ''' pieces are returned instead. The results from all Breps are concatenated in input order.
        ''' </summary>
        Public Shared Function DuplicateBorders(ByVal breps As IEnumerable(Of OnBrep)) As List(Of OnCurve)
            Dim icResult As New List(Of OnCurve)

            For Each RhBrep As OnBrep In breps
                Dim icPieces As New List(Of OnCurve)

                For Each edge As OnBrepEdge In RhBrep.m_E
                    If ((edge.m_ti.Count <> 1) OrElse (edge.m_c3i < 0)) Then Continue For

                    Dim rgEdge As OnCurve = edge.DuplicateCurve()

                    ' The edge is flipped once when its trim runs against it and again when the
                    ' face is reversed. When both flags are True, the two flips cancel and the
                    ' edge keeps its own direction.
                    If (RhBrep.m_T(edge.m_ti(0)).m_bRev3d) Then rgEdge.Reverse()
                    If (RhBrep.m_T(edge.m_ti(0)).Face.m_bRev) Then rgEdge.Reverse()

                    icPieces.Add(rgEdge)
                Next

                Dim icMerged() As OnCurve = Nothing

                If Not RhUtil.RhinoMergeCurves(icPieces.ToArray, icMerged) Then
                    icResult.AddRange(icPieces)
                Else
                    icResult.AddRange(icMerged)
                End If
            Next

            Return icResult
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{1222394F-0D33-4f31-9101-7281BDE89FE5}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_RegionUnion
            End Get
        End Property

    End Class

    ''' <summary>
    ''' This component subtracts the regions of group B from those of group A, using the union
    ''' class's helpers for plane selection, projection, filling and outline extraction.
    ''' </summary>
    Public Class Component_CurveBooleanDifference
        Inherits GH_Component

        Sub New()
            MyBase.New("Region Difference", "RDiff", "Difference between two sets of planar closed curves (regions)", "Intersect", "Boolean")
        End Sub

        Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
            Get
                Return GH_Exposure.secondary
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            pManager.Register_CurveParam("Group A", "A", "Curves to subtract from.", True)
            pManager.Register_CurveParam("Group B", "B", "Curves to subtract.", True)
            pManager.Register_PlaneParam("Plane", "P", "Optional plane for boolean solution")
            pManager(2).Optional = True
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.Register_CurveParam("Result", "R", "Result outlines of boolean difference (A - B)")
        End Sub
        ''' <summary>
        ''' The method collects A and B, exits early when B is empty, then projects and fills both
        ''' groups, subtracts B region by region, and outputs the merged borders.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
            Dim ghCrvA As New List(Of GH_Curve)
            Dim ghCrvB As New List(Of GH_Curve)

            If Not iData.GetDataList(0, ghCrvA) Then Exit Sub
            If Not iData.GetDataList(1, ghCrvB) Then Exit Sub

            Dim ghPlane As GH_Plane = Nothing

            Dim icRegionsA As New List(Of OnCurve)
            Dim icRegionsB As New List(Of OnCurve)
            Dim plTarget As OnPlane = Nothing

            For Each ghCrv As GH_Curve In ghCrvA
                If (ghCrv Is Nothing) Then Continue For
                If (ghCrv.IsValid) Then icRegionsA.Add(ghCrv.Curve)
            Next

            For Each ghCrv As GH_Curve In ghCrvB
                If (ghCrv Is Nothing) Then Continue For
                If (ghCrv.IsValid) Then icRegionsB.Add(ghCrv.Curve)
            Next

            ' When B has no usable curves, the A curves are passed through as given, without
            ' projection or any closed-curve filtering.
            If icRegionsB.Count = 0 Then
                iData.SetDataList(0, icRegionsA)
                Exit Sub
            End If

            iData.GetData(2, ghPlane)

            ' Fitting the plane to A and B together puts both groups on one common plane, which
            ' the region difference requires.
            If (ghPlane Is Nothing) OrElse Not ghPlane.IsValid Then
                Dim allCurves As New List(Of OnCurve)

                allCurves.AddRange(icRegionsA)
                allCurves.AddRange(icRegionsB)

                plTarget = Component_CurveBooleanUnion.FindPlane(allCurves)
            Else
                plTarget = ghPlane.DuplicatePlaneGeometry
            End If

            Dim icProjeA As List(Of OnCurve) = Component_CurveBooleanUnion.ProjectClosedCurves(icRegionsA, plTarget)
            Dim icProjeB As List(Of OnCurve) = Component_CurveBooleanUnion.ProjectClosedCurves(icRegionsB, plTarget)

            Dim brRegionsA As List(Of OnBrep) = Component_CurveBooleanUnion.FillCurves(icProjeA)
            Dim brRegionsB As List(Of OnBrep) = Component_CurveBooleanUnion.FillCurves(icProjeB)

            If brRegionsA.Count = 0 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection in Group A")
                Exit Sub
            End If
            ' In this case the projected A curves are output unchanged alongside the error
            ' message.
            If brRegionsB.Count = 0 Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection in Group B")
                iData.SetDataList(0, icProjeA)
                Exit Sub
            End If

            ' The subtraction proceeds in rounds, one per B region. Each round subtracts that
            ' region from every current piece, and its output becomes the input to the next round.
            ' With two A regions and three B regions there are three rounds. A piece for which
            ' RegionDifference returns nothing, whether it was consumed or the call failed, is not
            ' carried forward.
            Dim brCurrent As New List(Of OnBrep)
            Dim brOutput As List(Of OnBrep)

            brCurrent.AddRange(brRegionsA)

            For Each brTearB As OnBrep In brRegionsB

                brOutput = New List(Of OnBrep)

                For Each brRegionA As OnBrep In brCurrent
                    RegionDifference(brRegionA, brTearB, brOutput, plTarget)
                Next

                brCurrent = brOutput

            Next

            Dim icResult As List(Of OnCurve) = Component_CurveBooleanUnion.DuplicateBorders(brCurrent)

            If (icResult Is Nothing) Then
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Outlines failed to join.")
                Exit Sub
            End If

            iData.SetDataList(0, icResult)

        End Sub

        ''' <summary>
        ''' The method appends the pieces of reg_A minus reg_B to list_result and returns how many
        ''' were added, or 0 when the call fails or no pieces remain. Its tolerance is
        ''' GH_Component.DocumentTolerance rather than the active document's absolute tolerance.
        ''' </summary>
        Public Shared Function RegionDifference(ByVal reg_A As OnBrep, ByVal reg_B As OnBrep, ByVal list_result As List(Of OnBrep), ByVal sol_plane As IOnPlane) As Integer
            Dim NewParts() As OnBrep = Nothing

            If Not RhUtil.RhPlanarRegionDifference(reg_A, reg_B, sol_plane, GH_Component.DocumentTolerance, NewParts) Then
                Return 0
            End If

            If (NewParts Is Nothing) Then
                'No parts remained
                Return 0
            End If

            list_result.AddRange(NewParts)
            Return NewParts.Length
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{F72C480B-7EE6-42ef-9821-C371E9203B44}")
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_RegionDifference
            End Get
        End Property
    End Class

End Namespace
