' Cuts an isoparametric piece out of a surface using a 2D parameter interval. The interval is
' copied, made increasing in both directions and clamped to the surface's domain. If the result is
' too narrow in either direction an error is raised. Otherwise the surface is split four times,
' each time keeping the side that lies between the bounds.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports System.Drawing
Imports System

Namespace SurfaceComponents

  Public Class Component_SubSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Isotrim", "SubSrf", "Extract an isoparametric subset of a surface.", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
      pManager.Register_2DIntervalParam("Domain", "D", "Domain of subset", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Subset of base surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
      Dim srf As GH_Surface = Nothing
      Dim dom As GH_Interval2D = Nothing

      If Not iData.GetData(0, srf) Then Return
      If Not iData.GetData(1, dom) Then Return

      If Not srf.IsValid Then Return
      If Not dom.IsValid Then Return

      ' Working on a duplicate stops MakeIncreasing from reversing the caller's interval.
      dom = dom.DuplicateInterval

      dom.MakeIncreasing(0)
      dom.MakeIncreasing(1)

      Dim sub_surface As OnSurface = srf.Surface
      Dim umin As Double = sub_surface.Domain(0).Min
      Dim umax As Double = sub_surface.Domain(0).Max
      Dim vmin As Double = sub_surface.Domain(1).Min
      Dim vmax As Double = sub_surface.Domain(1).Max


      Dim u0 As Double = dom.U0
      Dim u1 As Double = dom.U1
      Dim v0 As Double = dom.V0
      Dim v1 As Double = dom.V1


      ' Clamping pulls out-of-range bounds onto the surface edge, so a domain of [0,10] with a
      ' requested U of [-2,4] becomes [0,4].
      Limit(u0, umin, umax)
      Limit(u1, umin, umax)
      Limit(v0, vmin, vmax)
      Limit(v1, vmin, vmax)

      ' An interval that clamps to nothing, such as [12,15] on [0,10], ends up with zero width and
      ' is reported below.
      Dim epsilon As Double = 1.0E-08

      If (u1 - u0) < epsilon Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Subsurface is invalid due to zero-length dimensions of the cutting domain")
        Return
      End If
      If (v1 - v0) < epsilon Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Subsurface is invalid due to zero-length dimensions of the cutting domain")
        Return
      End If

      If u0 > umax + epsilon Then Return
      If u1 < umin - epsilon Then Return
      If v0 > vmax + epsilon Then Return
      If v1 < vmin - epsilon Then Return

      Dim a As OnSurface = Nothing
      Dim b As OnSurface = Nothing

      ' Splits at the lower U bound and keeps the upper piece, then splits at the upper U bound
      ' and keeps the lower piece; V repeats the same pattern. If a Split call fails or leaves the
      ' wanted side Nothing, the surface from the previous step carries on.
      If sub_surface.Split(0, u0, a, b) Then
        If Not (b Is Nothing) Then
          sub_surface = b
        End If
      End If


      a = Nothing
      b = Nothing
      If sub_surface.Split(0, u1, a, b) Then
        If Not (a Is Nothing) Then
          sub_surface = a
        End If
      End If

      a = Nothing
      b = Nothing
      If sub_surface.Split(1, v0, a, b) Then
        If Not (b Is Nothing) Then
          sub_surface = b
        End If
      End If

      a = Nothing
      b = Nothing
      If sub_surface.Split(1, v1, a, b) Then
        If Not (a Is Nothing) Then
          sub_surface = a
        End If
      End If

      If Not (sub_surface Is Nothing) Then
        iData.SetData(0, New GH_Surface(sub_surface))
      End If

    End Sub

    ''' <summary>
    ''' Clamps v to [min, max] in place; when min is above max the result is min.
    ''' </summary>
    Protected Sub Limit(ByRef v As Double, ByVal min As Double, ByVal max As Double)
      v = Math.Min(v, max)
      v = Math.Max(v, min)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property


    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{6A9CCAAB-1B03-484e-BBDA-BE9C81584A66}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SubSurface
      End Get
    End Property
  End Class

End Namespace
