' Grasshopper component that takes one BRep and a density integer and outputs the BRep's wireframe
' curves. SolveInstance clamps the density to the range -1 to 99 and wraps the BRep in a Rhino
' brep object. It then writes the density into that object's attributes and asks the object for
' its wireframe curves. A zero return or a missing curve array gives a warning and leaves the
' output unset.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel

Imports G = Grasshopper
Imports GH = Grasshopper.Kernel
Imports GHT = Grasshopper.Kernel.Types

Namespace SurfaceComponents

  Public Class Component_BRepWireframe
    Inherits GH_Component

    Public Sub New()
      MyBase.New("BRep Wireframe", "Wires", "Extract the wireframe curves of a BRep object.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
      pManager.Register_IntegerParam("Density", "D", "Wireframe isocurve density", -1, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.Register_CurveParam("Wireframe", "W", "Wireframe curves")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim ghBrep As GHT.GH_Brep = Nothing
      Dim ghDensity As GHT.GH_Integer = Nothing

      If (iData.GetData(0, ghBrep) = False) Then Return
      If (iData.GetData(1, ghDensity) = False) Then Return

      If (ghBrep.IsValid = False) Then Return
      If (ghDensity.IsValid = False) Then Return

      Dim iDensity As Integer = ghDensity.Value
      ' Clamp the density into -1 to 99: for example, -5 becomes -1 and 150 becomes 99, while
      ' values inside the range pass through unchanged.
      iDensity = Math.Max(iDensity, -1)
      iDensity = Math.Min(iDensity, 99)

      Dim ccBrep As RMA.OpenNURBS.OnBrep = ghBrep.BRep
      ' Wireframe curves are requested from a Rhino brep object rather than from the bare OnBrep,
      ' so the input brep is hosted in an MRhinoBrepObject here.
      Dim ccHost As New RMA.Rhino.MRhinoBrepObject
      ccHost.SetBrep(ccBrep)

      ' Copy the host's attributes, set the wire density on the copy, then write it back so that
      ' GetWireframeCurves below sees the clamped density.
      Dim ccAttr As New RMA.Rhino.MRhinoObjectAttributes(ccHost.Attributes())
      ccAttr.m_wire_density = iDensity
      ccHost.ModifyAttributes(ccAttr)

      Dim ccCurves() As RMA.OpenNURBS.OnCurve = Nothing
      ' A zero count and a Nothing array both end the solve with the same warning and no curves on
      ' output W.
      If (ccHost.GetWireframeCurves(ccCurves) = 0) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No wireframe curves could be extracted from the object")
        Return
      End If
      If (ccCurves Is Nothing) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No wireframe curves could be extracted from the object")
        Return
      End If

      iData.SetDataList(0, ccCurves)
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{AC750E41-2450-4f98-9658-98FEF97B01B2}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_BRepWireframe
      End Get
    End Property

  End Class

End Namespace
