' Unions two single closed curves. It flattens both onto the world XY plane and hands them to
' CurveRegionTopology, whose Region_Addition keeps the pieces of each curve that lie outside the
' other and merges them into outlines. There is no plane fitting, so curves lying in another plane
' are flattened straight onto XY.
Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SolidComponents
  Public Class Component_RegionAddition
    Inherits GH_Component

#Region "COMPONENT_REGISTRATION"
    Public Sub New()
      MyBase.New("Simple Region Union", "SRUnion", "Union of two closed curve regions (fast).", "Intersect", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      ' False makes both inputs single items, which matches the GetData calls in SolveInstance.
      pManager.Register_CurveParam("Curve A", "A", "First curve", False)
      pManager.Register_CurveParam("Curve B", "B", "Second curve", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.Register_CurveParam("Result", "R", "Resulting outline of region union.")
    End Sub

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SimpleRegionUnion
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        ' Hidden exposure keeps the component out of the toolbar, although it still loads.
        Return Grasshopper.Kernel.GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{E0BD1756-A38F-4d03-9DE3-02D12090C7BB}")
      End Get
    End Property
#End Region

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
      Dim gh_A As GH_Curve = Nothing
      Dim gh_B As GH_Curve = Nothing
      If Not iData.GetData(0, gh_A) Then
        Return
      End If
      If Not iData.GetData(1, gh_B) Then
        Return
      End If

      If Not gh_A.IsValid Then
        Return
      End If

      If Not gh_B.IsValid Then
        Return
      End If

      'input
      Dim crv_A As OnCurve = gh_A.Curve.DuplicateCurve
      Dim crv_B As OnCurve = gh_B.Curve.DuplicateCurve

      'project
      Dim xf_to_planar As New OnXform
      ' PlanarProjection onto World_xy sets Z to zero, so (3, 4, 7) becomes (3, 4, 0). The
      ' topology class tests inclusion in World_xy, so both curves must lie there.
      xf_to_planar.PlanarProjection(OnPlane.World_xy)
      crv_A.Transform(xf_to_planar)
      crv_B.Transform(xf_to_planar)

      Dim crvs_union As OnCurve() = Nothing
      Dim topo As New CurveRegionTopology(crv_A, crv_B)
      ' Region_Addition returns Nothing if no piece qualifies, and otherwise the merged outline
      ' or, if merging fails, the unmerged pieces.
      crvs_union = topo.Region_Addition

      'output
      iData.SetDataList(0, crvs_union)
    End Sub
  End Class
End Namespace
