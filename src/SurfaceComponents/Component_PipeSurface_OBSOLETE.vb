' Sweeps a circle along an input curve to make a pipe-shaped Brep. SolveInstance reads the curve
' and radius and rejects radii of zero or below. It builds a rail from a copy of the curve and
' puts one circular profile at the rail's start. It hands both to the Rhino one-rail sweep and
' outputs the resulting Breps, or shows a warning when the sweep reports failure.
Imports System
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.Rhino.RhUtil

Namespace SurfaceComponents

  Public Class Component_PipeSurface_OBSOLETE : Inherits GH_Component
    Public Sub New()
      MyBase.New("Pipe", "Pipe", "Create a pipe surface around a rail curve.", "Surface", "Freeform")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.Register_CurveParam("Curve", "C", "Base curve", False)
      pManager.Register_DoubleParam("Radius", "R", "Pipe radius", 1, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
    End Sub

    ''' <summary>
    ''' Missing or invalid inputs end the solve silently; only a non-positive radius raises an
    ''' error, so 0.5 sweeps while 0 or -1 stops with a message.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim iG_Crv As Grasshopper.Kernel.Types.GH_Curve = Nothing
      Dim iG_Rad As Grasshopper.Kernel.Types.GH_Number = Nothing

      If Not iData.GetData(0, iG_Crv) Then Exit Sub
      If Not iData.GetData(1, iG_Rad) Then Exit Sub

      If Not (iG_Crv.IsValid) Then Exit Sub
      If Not (iG_Rad.IsValid) Then Exit Sub
      If iG_Rad.Value <= 0.0 Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid radius value")
        Exit Sub
      End If

      Dim i_dom As OnInterval

      Dim rcrv As OnCurve()
      Dim swp_args As New MArgsRhinoSweep1
      Dim rail_crv As MRhinoPolyEdge

      rail_crv = New MRhinoPolyEdge
      rail_crv.Append(iG_Crv.Curve.DuplicateCurve)
      i_dom = rail_crv.Domain

      swp_args.m_rail_curve = rail_crv
      swp_args.m_bClosed = rail_crv.IsClosed

      ReDim rcrv(0)
      ' The profile plane has the rail's start point as origin and the start tangent as normal, so
      ' a circle of radius 2 sits square across the rail where the sweep begins.
      rcrv(0) = New OnArcCurve(New OnCircle(New OnPlane(rail_crv.PointAtStart, rail_crv.TangentAt(i_dom.Min)), iG_Rad.Value))

      ' The lone circle is tied to the domain start, matching the point where it was built.
      swp_args.m_rail_params.Append(i_dom.Min)
      swp_args.m_shape_curves = rcrv

      swp_args.m_pivot_point = rail_crv.PointAtStart
      ' The angle tolerance is read from the active Rhino document rather than fixed here.
      swp_args.m_angle_tolerance = RhinoApp.ActiveDoc.AngleToleranceRadians
      swp_args.m_miter_attempts = 0
      swp_args.m_miter_count = 0
      swp_args.m_bUsePivotPoint = False
      swp_args.set_m_bUsePoints(0, 0)
      swp_args.set_m_bUsePoints(1, 0)

      swp_args.m_pivot_point = rail_crv.PointAtStart
      swp_args.m_miter_type = 1
      swp_args.m_simplify = 0
      swp_args.m_style = 0

      Dim swp_brps() As OnBrep = Nothing
      ' On success every Brep from the sweep goes to the output as one list; on failure the output
      ' stays empty and a warning is shown.
      If RhinoSweep1(swp_args, swp_brps) = True Then
        Call iData.SetDataList(0, swp_brps)
      Else
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe operation failed")
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden exposure keeps this component off the toolbar.
        Return GH_Exposure.hidden
      End Get
    End Property

    ''' <summary>
    ''' Fixed identifier that saved definitions use to find this component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{427019BA-933E-40fe-B78A-2212714767A5}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Pipe
      End Get
    End Property

  End Class

End Namespace
