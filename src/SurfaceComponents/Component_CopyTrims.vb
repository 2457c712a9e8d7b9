' Moves a one-face trimmed surface onto a different underlying surface while keeping its trim
' loops in parameter space, and outputs the result. SolveInstance reads both surfaces and stops
' without a message when either is missing or invalid. It then hands the source BRep and the
' target's base surface to ReplaceBRepFace. That shared function copies the source, swaps the
' face's surface and rebuilds the 3D edges. It returns Nothing on any failure, so the component
' reports an error instead of giving output.
Imports RMA
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_CopyTrims : Inherits GH_Component

    Public Sub New()
      MyBase.New("Copy Trim", "Trim", "Copy UV trim data from one surface to another.", "Surface", "Util")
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

      ' Only the target's base surface is used, so any trims the target carries are ignored.
      Dim brep As OnBrep = ReplaceBRepFace(_source.BRep, _target.Surface)
      If brep Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Trim data could not be copied")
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
        Return New Guid("{5D192B90-1AE3-4439-BBDE-B05976FC4AC3}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_ReTrim
      End Get
    End Property

    ''' <summary>
    ''' Works on a copy, so the caller's BRep is left as it was; BReps with zero faces or several
    ''' faces are rejected.
    ''' </summary>
    Public Shared Function ReplaceBRepFace(ByVal source As IOnBrep, ByVal target As IOnSurface) As OnBrep
      If source Is Nothing Then Return Nothing
      If target Is Nothing Then Return Nothing
      If source.m_F.Count <> 1 Then Return Nothing

      Dim brep As OnBrep = New OnBrep(source)
      Dim face As OnBrepFace = brep.m_F.Item(0)

      Dim si As Integer
      Dim srf As OnSurface = target.DuplicateSurface

      ' The duplicate becomes a new entry in the copy's surface table and the face is repointed at
      ' its index. The old surface stays unreferenced until CullUnusedSurfaces removes it after a
      ' successful edge rebuild.
      si = brep.AddSurface(srf)
      face.ChangeSurface(si)

      ' Edges are recomputed on the new surface within the active document's absolute tolerance.
      ' If that fails, the half-edited copy is discarded and Nothing is returned.
      If brep.RebuildEdges(face, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, True, True) Then
        brep.CullUnusedSurfaces()
        Return brep
      Else
        Return Nothing
      End If
    End Function
End Class
End Namespace
