Imports RMA
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_OffsetSurface : Inherits GH_Component

    Public Sub New()
      MyBase.New("Offset", "Offset", "Offset a surface by a fixed amount.", "Surface", "Freeform")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Base surface")
      pManager.Register_DoubleParam("Distance", "D", "Offset distance", 0.0)
      pManager.Register_BooleanParam("Retrim", "T", "Retrim offset", True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Offset result")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim geom As GH_Surface = Nothing
      Dim dist As GH_Number = Nothing
      Dim rtrim As GH_Boolean = Nothing
      If Not iData.GetData(0, geom) Then Return
      If Not iData.GetData(1, dist) Then Return
      If Not iData.GetData(2, rtrim) Then Return

      If Not geom.IsValid Then Return
      If Not dist.IsValid Then Return
      If Not rtrim.IsValid Then Return


      ' A zero distance skips the offset call entirely and outputs a duplicate of the input.
      If dist.Value = 0.0 Then
        iData.SetData(0, geom.DuplicateSurfaceGeometry)
        Return
      End If

      Dim min_dist As Double = 0.0
      ' The offset is taken from the untrimmed base surface, so trims are only restored by the
      ' retrim step below. min_dist is filled by the call but never read.
      Dim os As OnSurface = geom.Surface.Offset(dist.Value, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, min_dist)
      If os Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Offset failed")
        Return
      End If

      If geom.Trimmed And rtrim.Value Then
        Dim brep As OnBrep = RhUtil.RhinoRetrimSurface(geom.BRep.m_F.Item(0), os)
        iData.SetData(0, brep)
      Else
        iData.SetData(0, os)
      End If
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{B25C5762-F90E-4839-9FC5-74B74AB42B1E}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SurfaceOffset
      End Get
    End Property
  End Class
End Namespace
