' Flips the normals of a surface, either unconditionally or only when they oppose a guide surface
' where the two come closest. The closest spot is found by brute-force sampling of the target and
' projecting each sample onto the guide. The normals at that pair, corrected for each face's
' reversal flag, decide whether to flip. Flipping is applied to a duplicate of the input surface.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports System
Imports System.Drawing

Namespace SurfaceComponents

  Public Class Component_FlipSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Flip", "Flip", "Flip the normals of a surface based on local or remote geometry", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Surface to flip", False)
      pManager.Register_SurfaceParam("Guide", "G", "Optional guide surface to match", False)
      pManager.Param(1).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Flipped surface")
      pManager.Register_BooleanParam("Result", "R", "Result: True if surface was flipped")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)

      Dim target As GH_Surface = Nothing
      Dim guide As GH_Surface = Nothing
      If Not iData.GetData(0, target) Then Return
      iData.GetData(1, guide)

      ' Without a guide the surface is always flipped and Result is True.
      If guide Is Nothing Then
        target = target.DuplicateSurfaceGeometry
        target.BRep.Flip()
        iData.SetData(0, target)
        iData.SetData(1, True)
        Return
      End If

      ' With a guide, the input passes through unchanged and Result is False when no flip is
      ' needed or no closest point was found.
      If DetermineFlipTarget(target.Face, guide.Face) Then
        target = target.DuplicateSurfaceGeometry
        target.BRep.Flip()
        iData.SetData(0, target)
        iData.SetData(1, True)
      Else
        iData.SetData(0, target)
        iData.SetData(1, False)
      End If

    End Sub

    ''' <summary>
    ''' Returns True only when the target's normal opposes the guide's normal at their closest
    ''' sampled pair.
    ''' </summary>
    Protected Function DetermineFlipTarget(ByVal target As RMA.OpenNURBS.IOnBrepFace, ByVal guide As RMA.OpenNURBS.IOnBrepFace) As Boolean

      Dim domU As OnInterval = target.Domain(0)
      Dim domV As OnInterval = target.Domain(1)
      Dim uC As Integer = target.SpanCount(0)
      Dim vC As Integer = target.SpanCount(1)
      ' Gives about three samples per span in each direction, so a domain of length 1 with one
      ' span steps by 1/3.
      Dim stepU As Double = domU.Length / (3 * uC)
      Dim stepV As Double = domV.Length / (3 * vC)
      Dim dist As Double
      Dim shortest As Double = Double.MaxValue

      Dim [uShort] As Double = Double.NaN
      Dim vShort As Double = Double.NaN
      Dim dU As Double = Double.NaN
      Dim dV As Double = Double.NaN

      ' dividing the domain is not sufficient, so we do it quite brute force.
      ' In the future this should work with bounding box trees and copy the
      ' other strategies used for implementing closest point from surface to surface

      Dim sU As Double
      Dim sV As Double
      Dim u As Double
      Dim v As Double
      Dim pt As On3dPoint

      For sU = domU.Min To domU.Max Step stepU
        For sV = domV.Min To domV.Max Step stepV

          pt = target.PointAt(sU, sV)

          ' Samples whose projection onto the guide fails are skipped, and the nearest successful
          ' sample wins.
          If guide.GetClosestPoint(pt, u, v) Then
            dist = pt.DistanceTo(guide.PointAt(u, v))
            If dist < shortest Then
              shortest = dist
              [uShort] = sU
              vShort = sV
              dU = u
              dV = v
            End If
          End If

        Next
      Next

      ' No sample projected onto the guide, so no flip is requested.
      If Double.IsNaN(dU) Then
        Return False
      End If

      Dim tNorm As On3dVector = target.NormalAt([uShort], vShort)
      Dim gNorm As On3dVector = guide.NormalAt(dU, dV)

      ' Reversing each normal according to its face's m_bRev flag makes both vectors follow the
      ' face orientation.
      If target.m_bRev Then tNorm.Reverse()
      If guide.m_bRev Then gNorm.Reverse()

      ' IsParallelTo returns -1 for opposing vectors within the tolerance; with a right-angle
      ' tolerance, normals more than 90 degrees apart count as opposing.
      Return (tNorm.IsParallelTo(gNorm, Math.PI / 2) = -1)

    End Function

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{C3D1F2B8-8596-4e8d-8861-C28BA8FFB4F4}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_FlipNormals
      End Get
    End Property
  End Class
End Namespace
