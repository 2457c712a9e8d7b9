' Grasshopper component that joins a list of Breps and reports whether each result is closed.
' SolveInstance drops null and invalid inputs and passes a lone Brep straight through with its
' IsSolid flag. With two or more Breps it calls RhinoJoinBreps at the document tolerance instead.
' Joined solids whose orientation is -1 are flipped in place, and the two outputs stay
' index-aligned, with one Closed flag per emitted Brep.
Imports System
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports G = Grasshopper.Kernel
Imports GT = Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents

  Public Class Component_BrepJoin
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Brep Join", "Join", "Join a number of Breps together", "Surface", "Util")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.Register_BRepParam("Breps", "B", "Breps to join", True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.Register_BRepParam("Breps", "B", "Joined breps")
      pManager.Register_BooleanParam("Closed", "C", "Closed flag for each resulting Brep")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim ghBreps As New List(Of GT.GH_Brep)
      If (Not DA.GetDataList(0, ghBreps)) Then Return

      Dim ccBreps As New List(Of OnBrep)
      Dim ccJoinedBreps() As OnBrep = Nothing

      ' Filled in step with the Brep output, so flag i always describes Brep i.
      Dim ghIsClosed As New List(Of GT.GH_Boolean)
      For Each ghBrep As GT.GH_Brep In ghBreps
        If (ghBrep Is Nothing) Then Continue For
        If (Not ghBrep.IsValid) Then Continue For
        ccBreps.Add(ghBrep.BRep)
      Next
      ' If no input is valid, the solve sets neither output rather than emitting empty lists.
      If (ccBreps.Count = 0) Then Return

      ' A single Brep skips the join call and is emitted as given, without the orientation flip
      ' that joined solids receive.
      If (ccBreps.Count = 1) Then
        ghIsClosed.Add(New GT.GH_Boolean(ccBreps(0).IsSolid()))
        DA.SetDataList(0, ccBreps)
        DA.SetDataList(1, ghIsClosed)
      Else
        ' A failed join is reported as an error and both outputs stay unset.
        If (Not RhUtil.RhinoJoinBreps(ccBreps.ToArray(), ccJoinedBreps, GH_Component.DocumentTolerance())) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep join operation failed")
          Return
        End If
        ' Even when the join reports success, a Nothing or empty result ends the solve without a
        ' message.
        If (ccJoinedBreps Is Nothing) Then Return
        If (ccJoinedBreps.Length = 0) Then Return

        For Each ccBrep As OnBrep In ccJoinedBreps
          If (ccBrep.IsSolid()) Then
            ghIsClosed.Add(New GT.GH_Boolean(True))
            ' Solids whose SolidOrientation is -1 are flipped in place before output, while open
            ' Breps are emitted exactly as joined.
            If (ccBrep.SolidOrientation() = -1) Then
              ccBrep.Flip()
            End If
          Else
            ghIsClosed.Add(New GT.GH_Boolean(False))
          End If
        Next

        DA.SetDataList(0, ccJoinedBreps)
        DA.SetDataList(1, ghIsClosed)
      End If

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{1ADDCC85-B04E-46e6-BD4A-6F6C93BF7EFD}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_JoinBreps
      End Get
    End Property

  End Class

End Namespace
