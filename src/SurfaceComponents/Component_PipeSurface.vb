Imports RMA
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_PipeSurface : Inherits GH_Component

    Public Sub New()
      MyBase.New("Pipe", "Pipe", "Create a pipe surface around a rail curve.", "Surface", "Freeform")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.Register_CurveParam("Curve", "C", "Base curve")
      pManager.Register_DoubleParam("Radius", "R", "Pipe radius", 1.0)
      pManager.Register_IntegerParam("Caps", "E", "Specifies the type of caps (0 = none, 1 = flat, 2 = round)", 0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim crv As GH_Curve = Nothing
      Dim rad As GH_Number = Nothing
      Dim caps As GH_Integer = Nothing
      If Not iData.GetData(0, crv) Then Return
      If Not iData.GetData(1, rad) Then Return
      If Not iData.GetData(2, caps) Then Return

      If Not crv.IsValid Then Return
      If Not rad.IsValid Then Return

      ' An out-of-range cap type is reported as an error but does not stop the solve; the pipe is
      ' still built, without caps.
      If caps.Value < 0 OrElse caps.Value > 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid cap type. Only 0, 1 and 2 are allowed")
        caps = New GH_Integer(0)
      End If

      ' A zero or negative radius ends the solve, unlike a bad cap type.
      If rad.Value <= 0.0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid radius value")
        Return
      End If

      Dim perimeter As MRhinoPolyEdge = Nothing

      Dim sweep As MArgsRhinoSweep1 = New MArgsRhinoSweep1()
      perimeter = New MRhinoPolyEdge()
      perimeter.Append(crv.Curve.DuplicateCurve)

      Dim rail_domain As OnInterval = perimeter.Domain()
      sweep.m_rail_curve = perimeter
      sweep.m_bClosed = perimeter.IsClosed

      Dim shape_curves(0) As OnCurve
      ' The profile circle lies in the plane through the rail start whose normal is the start
      ' tangent, so it is perpendicular to the rail there. Its one rail parameter is the domain
      ' start, to match.
      shape_curves(0) = New OnArcCurve(New OnCircle(New OnPlane(perimeter.PointAtStart(), perimeter.TangentAt(rail_domain.Min())), rad.Value))
      sweep.m_rail_params.Append(rail_domain.Min())

      sweep.m_shape_curves = shape_curves
      sweep.m_pivot_point = perimeter.PointAtStart()

      sweep.m_angle_tolerance = RhUtil.RhinoApp().ActiveDoc.AngleToleranceRadians
      sweep.m_miter_attempts = 0
      sweep.m_miter_count = 0
      sweep.m_bUsePivotPoint = False
      sweep.set_m_bUsePoints(0, 0)
      sweep.set_m_bUsePoints(1, 0)
      sweep.m_pivot_point = perimeter.PointAtStart()
      sweep.m_miter_type = 1
      sweep.m_simplify = 0
      sweep.m_style = 0

      Dim breps() As OnBrep = Nothing
      If (RhUtil.RhinoSweep1(sweep, breps)) Then
        ' Caps are only attempted when the sweep returned exactly one BRep; with several pieces
        ' the sweep output is passed on uncapped.
        If (breps IsNot Nothing AndAlso breps.Length = 1) Then
          Dim cap0 As OnBrep = Nothing
          Dim cap1 As OnBrep = Nothing
          Select Case caps.Value
            Case 0
              ' Nothing to do
            Case 1
              CreateFlatCaps(perimeter, rad.Value, cap0, cap1)
            Case 2
              CreateRoundCaps(perimeter, rad.Value, cap0, cap1)
          End Select


          ' For cap type 0 or a closed rail, cap0 and cap1 stay Nothing, so JoinBreps just returns
          ' the sweep. If joining yields Nothing, the uncapped sweep is kept.
          Dim joined As OnBrep = JoinBreps(breps(0), cap0, cap1)
          If joined IsNot Nothing Then breps(0) = joined
        End If
        iData.SetDataList(0, breps)
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe operation failed")
      End If
    End Sub


    ''' <summary>
    ''' Makes two planar discs, one at each rail end, each perpendicular to the local tangent.
    ''' Returns False and leaves both caps Nothing for a negligible radius or a closed rail, because
    ''' a closed pipe has no open ends.
    ''' </summary>
    Private Function CreateFlatCaps(ByVal spline As MRhinoPolyEdge, ByVal radius As Double, ByRef cap0 As OnBrep, ByRef cap1 As OnBrep) As Boolean
      If radius <= Math.Sqrt(Double.Epsilon) Then Return False
      If spline.IsClosed Then Return False

      Dim circle As OnCircle = New OnCircle(New OnPlane(spline.PointAtStart, spline.TangentAt(spline.Domain().Min())), radius)
      cap0 = PlanarFace(New OnArcCurve(circle))

      circle = New OnCircle(New OnPlane(spline.PointAtEnd, spline.TangentAt(spline.Domain().Max())), radius)
      cap1 = PlanarFace(New OnArcCurve(circle))

      Return True
    End Function
    ''' <summary>
    ''' Turns one closed curve into a planar BRep, returning the first BRep made or Nothing when
    ''' none came back.
    ''' </summary>
    Private Function PlanarFace(ByVal crv As IOnCurve) As OnBrep
      Dim brs() As OnBrep = Nothing
      Dim curves() As IOnCurve = {crv}
      RhUtil.RhinoMakePlanarBreps(curves, brs)
      If brs Is Nothing Then
        Return Nothing
      ElseIf brs.Length = 0 Then
        Return Nothing
      End If

      Return brs(0)
    End Function
    Private Function CreateRoundCaps(ByVal spline As MRhinoPolyEdge, ByVal radius As Double, ByRef cap0 As OnBrep, ByRef cap1 As OnBrep) As Boolean
      If radius <= Math.Sqrt(Double.Epsilon) Then Return False
      If spline.IsClosed Then Return False

      cap0 = RoundFace(spline.PointAtStart, spline.TangentAt(spline.Domain().Min()), radius)
      ' The end cap uses the reversed end tangent, so its plane is flipped relative to the start
      ' cap's and the two domes are built mirrored.
      cap1 = RoundFace(spline.PointAtEnd, -spline.TangentAt(spline.Domain().Max()), radius)
      Return True
    End Function
    ''' <summary>
    ''' Draws a half circle of radius r in the plane through c normal to t. It then revolves the arc
    ''' by pi about its own chord, which is a diameter. The result is a half sphere bounded by the
    ''' radius-r circle in that plane, which matches the pipe's cross-section.
    ''' </summary>
    Private Function RoundFace(ByVal c As On3dPoint, ByVal t As On3dVector, ByVal r As Double) As OnBrep
      Dim pl As OnPlane = New OnPlane(c, t)
      Dim arc As OnArc = New OnArc(pl, r, Math.PI)
      Dim curve As OnArcCurve = New OnArcCurve(arc)
      Return RhUtil.RhinoRevolve(curve, New OnLine(curve.PointAtStart, curve.PointAtEnd), New OnInterval(0, Math.PI)).BrepForm
    End Function
    ''' <summary>
    ''' Gathers the pieces that are not Nothing. None gives Nothing, one is returned as is without a
    ''' join, and two or three are joined at the Grasshopper document tolerance.
    ''' </summary>
    Private Function JoinBreps(ByVal A As OnBrep, ByVal B As OnBrep, ByVal C As OnBrep) As OnBrep
      Dim breps As List(Of OnBrep) = New List(Of OnBrep)(3)
      If A IsNot Nothing Then breps.Add(A)
      If B IsNot Nothing Then breps.Add(B)
      If C IsNot Nothing Then breps.Add(C)

      If breps.Count = 0 Then
        Return Nothing
      ElseIf (breps.Count = 1) Then
        Return breps(0)
      Else
        Return RhUtil.RhinoJoinBreps(breps.ToArray(), GH_Component.DocumentTolerance)
      End If
    End Function


    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{E58817D1-11F9-44e5-B204-322CF3CBC118}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Pipe
      End Get
    End Property
  End Class
End Namespace
