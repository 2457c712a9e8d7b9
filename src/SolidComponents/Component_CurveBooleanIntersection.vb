' Intersects two sets of planar closed curves and outputs the outlines of the areas they share.
' SolveInstance collects the usable curves from both lists and picks one solution plane: the
' optional plane input, or a plane fitted to all curves by the shared helpers on
' Component_CurveBooleanUnion. It then projects both sets onto that plane and fills them into
' planar breps. Each A region is intersected with every B region through RegionIntersection, and
' the borders of the overlap breps go into the single output list. RegionIntersection can move
' both regions and the plane through a GH_SanityXForm before the Rhino call and moves the results
' back afterwards.
Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SolidComponents
  Public Class Component_CurveBooleanIntersection
    Inherits GH_Component

#Region "COMPONENT_REGISTRATION"
    Public Sub New()
      ' Arguments are name, nickname, description, then the toolbar category "Intersect" and
      ' subcategory "Boolean".
      MyBase.New("Region Intersection", "RInt", "Intersection between two sets of planar closed curves (regions)", "Intersect", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      ' True makes these list inputs, which is why SolveInstance reads them with GetDataList,
      ' while the plane below is an item read with GetData.
      pManager.Register_CurveParam("Group A", "A", "First set of regions.", True)
      pManager.Register_CurveParam("Group B", "B", "Second set of regions.", True)
      pManager.Register_PlaneParam("Plane", "P", "Optional plane for boolean solution", False)
      ' Because the plane is optional, the component still solves without it; GetData then leaves
      ' gh_plane as Nothing and a plane is fitted instead.
      pManager.Param(2).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.Register_CurveParam("Result", "R", "Result outlines of boolean intersection (A and B)")
    End Sub

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_RegionIntersection
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' Saved definitions find the component by this identifier, so it must stay fixed.
        Return New Guid("{477C2E7B-C5E5-421e-B8B2-BA60CDF5398B}")
      End Get
    End Property
#End Region

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
      'input
      Dim Crv_A_GH As New List(Of GH_Curve)
      Dim Crv_B_GH As New List(Of GH_Curve)
      ' If either list cannot be read, the solution ends with no output and no message.
      If Not iData.GetDataList(0, Crv_A_GH) Then
        Return
      End If
      If Not iData.GetDataList(1, Crv_B_GH) Then
        Return
      End If

      Dim Crv_A As New List(Of OnCurve)
      Dim Crv_B As New List(Of OnCurve)

      For Each crv_gh As GH_Curve In Crv_A_GH
        ' Null and invalid items are dropped silently, so only the count checks below report a set
        ' that ends up empty.
        If crv_gh Is Nothing Then Continue For
        If Not crv_gh.IsValid Then Continue For
        Crv_A.Add(crv_gh.Curve)
      Next
      For Each crv_gh As GH_Curve In Crv_B_GH
        If crv_gh Is Nothing Then Continue For
        If Not crv_gh.IsValid Then Continue For
        Crv_B.Add(crv_gh.Curve)
      Next

      If Crv_A.Count = 0 Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient curves for Region Intersection")
        Return
      End If

      If Crv_B.Count = 0 Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient curves for Region Intersection")
        Return
      End If

      'input
      Dim gh_plane As GH_Plane = Nothing
      Dim sol_plane As OnPlane = Nothing
      ' The return value is ignored; a missing or invalid plane is caught by the check that
      ' follows.
      iData.GetData(2, gh_plane)
      If gh_plane Is Nothing OrElse Not gh_plane.IsValid Then
        Dim crv_all As New List(Of OnCurve)
        crv_all.AddRange(Crv_A)
        crv_all.AddRange(Crv_B)
        ' The plane is fitted to both sets together so that A and B are projected onto the same
        ' plane and can overlap there.
        sol_plane = Component_CurveBooleanUnion.FindPlane(crv_all)
      Else
        sol_plane = gh_plane.DuplicatePlaneGeometry
      End If

      'project (A and B)
      Dim prj_A As List(Of OnCurve) = Component_CurveBooleanUnion.ProjectClosedCurves(Crv_A, sol_plane)
      Dim prj_B As List(Of OnCurve) = Component_CurveBooleanUnion.ProjectClosedCurves(Crv_B, sol_plane)

      'create planar regions (A and B)
      Dim reg_A As List(Of OnBrep) = Component_CurveBooleanUnion.FillCurves(prj_A)
      Dim reg_B As List(Of OnBrep) = Component_CurveBooleanUnion.FillCurves(prj_B)

      ' Projection or filling can drop every curve of a set, which is reported as an error rather
      ' than a warning.
      If reg_A.Count = 0 Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection in Group A")
        Return
      End If

      If reg_B.Count = 0 Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection in Group B")
        Return
      End If

      'intersection
      Dim list_boundary As New List(Of OnCurve)
      ' The overlaps list collects, for one A region, the pieces it shares with every B region,
      ' because RegionIntersection appends to it. For example, if A1 crosses B1 and B2, it gets
      ' two breps and their borders are taken in one call.
      For Each brep_A As OnBrep In reg_A
        Dim overlaps As New List(Of OnBrep)
        For Each brep_B As OnBrep In reg_B
          Component_CurveBooleanIntersection.RegionIntersection(brep_B, brep_A, overlaps, sol_plane)
        Next
        If overlaps.Count = 0 Then Continue For
        Dim borders As List(Of OnCurve) = Component_CurveBooleanUnion.DuplicateBorders(overlaps)
        If borders Is Nothing Then Continue For
        If borders.Count = 0 Then Continue For
        list_boundary.AddRange(borders)
      Next

      'output
      If list_boundary.Count > 0 Then
        iData.SetDataList(0, list_boundary)
      End If

    End Sub

    ''' <summary>
    ''' Appends the overlap breps of two planar regions to list_result and returns how many were
    ''' added. It returns 0 when the Rhino call fails or returns no array. When a sanity transform
    ''' is built, the work is done on duplicates of the breps and a new plane, so the caller's
    ''' objects are not moved.
    ''' </summary>
    Public Shared Function RegionIntersection(ByVal reg_A As OnBrep, ByVal reg_B As OnBrep, ByVal list_result As List(Of OnBrep), ByVal sol_plane As IOnPlane) As Integer
      'bounding box
      Dim bbox As New OnBoundingBox(reg_A.BoundingBox)
      ' One joint box means both regions and the plane share a single transform and stay aligned
      ' with each other.
      bbox.Union(reg_B.BoundingBox)

      'PRE: sanity
      Dim xf As New Grasshopper.Kernel.Geometry.GH_SanityXForm
      If xf.CreateSanityXForms(bbox) Then
        reg_A = reg_A.Duplicate
        reg_B = reg_B.Duplicate
        xf.MakeSane(reg_A)
        xf.MakeSane(reg_B)
        ' The parameter is an IOnPlane, so a new OnPlane is built; this lets the cast to OnPlane
        ' for MakeSane succeed without transforming the caller's plane.
        sol_plane = New OnPlane(sol_plane)
        xf.MakeSane(DirectCast(sol_plane, OnPlane))
      Else
        ' Nothing marks that no back-transform is needed after the intersection.
        xf = Nothing
      End If

      Dim out_R As OnBrep() = Nothing
      If Not RhUtil.RhPlanarRegionIntersection(reg_A, reg_B, sol_plane, GH_Component.DocumentTolerance, out_R) Then
        Return 0
      End If

      'POST: insane
      If xf IsNot Nothing AndAlso out_R IsNot Nothing Then
        For Each overlap As OnBrep In out_R
          xf.MakeInsane(overlap)
        Next
      End If

      If out_R IsNot Nothing Then
        list_result.AddRange(out_R)
        Return out_R.Length
      Else
        Return 0
      End If
    End Function

  End Class
End Namespace
