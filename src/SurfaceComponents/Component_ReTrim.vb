Imports RMA
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_ReTrim : Inherits GH_Component

    Public Sub New()
      MyBase.New("Retrim", "Retrim", "Retrim a surface based on 3D trim data from another surface.", "Surface", "Util")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.Register_SurfaceParam("Source", "S", "Source surface")
      pManager.Register_SurfaceParam("Target", "T", "Target distance")
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Retrimmed surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim _source As GH_Surface = Nothing
      Dim _target As GH_Surface = Nothing
      If Not iData.GetData(0, _source) Then Return
      If Not iData.GetData(1, _target) Then Return

      If Not _source.IsValid Then Return
      If Not _target.IsValid Then Return

      ' Taking only the base surface drops any trims the target itself had.
      Dim surface As OnSurface = _target.Surface.DuplicateSurface

      If Not _source.Trimmed Then
        iData.SetData(0, surface)
        Return
      End If

      Dim brep As OnBrep = RhUtil.RhinoRetrimSurface(_source.BRep.m_F.Item(0), surface)
      ' On failure an error is raised, but the untrimmed copy is still output so downstream
      ' components keep receiving a surface.
      If brep Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Retrim operation failed")
        iData.SetData(0, surface)
      Else
        iData.SetData(0, brep)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{A1DA39B7-6387-4522-BF2B-2EAEE6B14072}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_CopyTrims
      End Get
    End Property
  End Class
End Namespace
