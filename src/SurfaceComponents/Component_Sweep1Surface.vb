Imports RMA
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_Sweep1Surface : Inherits GH_Component

    Public Sub New()
      MyBase.New("Sweep1", "Swp1", "Create a sweep surface with one rail curve.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.Register_CurveParam("Rail", "R", "Rail curve")
      pManager.Register_CurveParam("Sections", "S", "Section curves", True)
      pManager.Register_BooleanParam("Trim", "T", "Trim at kinks", True)
    End Sub


    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
      Dim railC As GH_Curve = Nothing
      Dim shapeC As New List(Of GH_Curve)
      Dim hasTrim As GH_Boolean = Nothing

      ' Having no section data at all ends the solve before any input is read.
      If Params.Input(1).VolatileDataCount = 0 Then Return

      If Not iData.GetData(0, railC) Then Return
      If Not iData.GetData(2, hasTrim) Then Return
      If Not iData.GetDataList(1, shapeC) Then Return

      If railC Is Nothing Then Return
      If Not railC.IsValid Then Return
      If Not hasTrim.IsValid Then Return
      If shapeC.Count = 0 Then Return

      Dim sweep As MArgsRhinoSweep1 = New MArgsRhinoSweep1()
      Dim perimeter As MRhinoPolyEdge = New MRhinoPolyEdge()
      Call perimeter.Append(railC.Curve.DuplicateCurve)

      If Not perimeter.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "MRhinoPolyEdge rail curve is not valid...")
        Return
      End If

      sweep.m_rail_curve = perimeter
      sweep.m_bClosed = perimeter.IsClosed()

      Dim shape_list As New List(Of OnCurve)
      For Each geo As GH_Curve In shapeC
        ' Null or invalid sections are skipped without adding a rail parameter, so m_shape_curves
        ' and m_rail_params keep the same count and order.
        If geo Is Nothing Then Continue For

        If Not geo.IsValid Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Section curve geometry failed to load or is invalid")
          Continue For
        End If

        Dim crv As OnCurve = geo.Curve.DuplicateCurve

        shape_list.Add(crv)
        Dim crv_param As Double = Nothing
        Dim rail_param As Double = Nothing
        Dim cResult As Double = Nothing
        Dim pings As Integer = Nothing

        ' The search's Boolean result is not read. When it returns False, rail_param keeps its
        ' initial 0.0 and that value is appended.
        Call CurveCPCP_Simple(crv, perimeter, crv_param, rail_param, cResult, pings)
        ' Needing more than 20 alternating steps is only reported as a warning; the parameter
        ' found is still used.
        If pings > 20 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, pings & " iterations were required to find the section/rail cp param")
        sweep.m_rail_params.Append(rail_param)

      Next
      If shape_list.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient section curves could be constructed")
        Return
      End If

      sweep.m_shape_curves = shape_list.ToArray()
      sweep.m_angle_tolerance = RhUtil.RhinoApp.ActiveDoc.AngleToleranceRadians
      sweep.m_miter_attempts = 0
      sweep.m_miter_count = 0
      sweep.m_bUsePivotPoint = False
      sweep.set_m_bUsePoints(0, 0)
      sweep.set_m_bUsePoints(1, 0)
      sweep.m_pivot_point = perimeter.PointAtStart
      If hasTrim.Value Then
        sweep.m_miter_type = 1
      Else
        sweep.m_miter_type = 2
      End If
      sweep.m_simplify = 0
      sweep.m_style = 0

      Dim brep() As OnBrep = Nothing
      If RhUtil.RhinoSweep1(sweep, brep) Then
        ' A sweep that reports success but leaves the array Nothing is treated as a failure too.
        If (brep Is Nothing) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sweep1 operation failed")
        Else
          iData.SetDataList(0, brep)
        End If
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sweep1 operation failed")
      End If

    End Sub
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CF2799CC-C200-4424-AA53-EDD97A551470}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Sweep1
      End Get
    End Property


    ''' <summary>
    ''' Finds nearby points on curves A and B by alternating projections. It returns their
    ''' parameters in tA and tB and their gap in distance, and pings counts the refinement steps
    ''' taken. It returns False only when the starting projection fails; later projection failures
    ''' just stop refining.
    ''' </summary>
    Public Shared Function CurveCPCP_Simple(ByVal A As IOnCurve, ByVal B As IOnCurve, ByRef tA As Double, ByRef tB As Double, ByRef distance As Double, ByRef pings As Integer) As Boolean
      pings = 0
      Dim edist As Double = Double.MaxValue

      ' For the starting guess, a closed A is tried from its start point only. An open A uses
      ' whichever endpoint projects closer onto B: with ends 2 and 5 units away, it picks the
      ' start, with tA at the domain minimum.
      If A.IsClosed() Then
        Dim d1v_param As Double = 0.0
        Dim d1v As Double = ProjectParam(A.PointAtStart, B, d1v_param)
        If Double.IsNaN(d1v) Then Return False
        edist = d1v
        tA = A.Domain.Min()
        tB = d1v_param
      Else
        Dim d1_param As Double = 0.0
        Dim d2_param As Double = 0.0
        Dim d1 As Double = ProjectParam(A.PointAtStart(), B, d1_param)
        Dim d2 As Double = ProjectParam(A.PointAtEnd(), B, d2_param)
        If Double.IsNaN(d1) Or Double.IsNaN(d2) Then Return False
        If d1 < d2 Then
          edist = d1
          tA = A.Domain.Min()
          tB = d1_param
        Else
          edist = d2
          tA = A.Domain.Max()
          tB = d2_param
        End If
      End If

      Dim dist As Double = 0.0
      Dim nx_param As Double = 0.0

      ' Odd passes project B's current point onto A to improve tA, and even passes project A's
      ' point onto B to improve tB. The loop stops when the gap is under 1e-7, when a step fails
      ' to shrink it by more than 1e-7, when a projection fails, or after 100 passes.
      For i As Integer = 1 To 100
        If Math.Abs(edist) < 0.0000001 Then Exit For
        pings = pings + 1

        If i Mod 2 = 0 Then
          dist = ProjectParam(A.PointAt(tA), B, nx_param)
          If Double.IsNaN(dist) Then Exit For
          If dist >= edist - 0.0000001 Then Exit For

          edist = dist
          tB = nx_param
        Else
          dist = ProjectParam(B.PointAt(tB), A, nx_param)
          If Double.IsNaN(dist) Then Exit For
          If dist >= edist - 0.0000001 Then Exit For

          edist = dist
          tA = nx_param
        End If
      Next

      distance = edist
      Return True
    End Function

    ''' <summary>
    ''' Returns the distance from p to its closest point on c and writes that point's parameter into
    ''' t, or returns NaN when no closest point is found.
    ''' </summary>
    Protected Shared Function ProjectParam(ByVal p As IOn3dPoint, ByVal c As IOnCurve, ByRef t As Double) As Double
      If c.GetClosestPoint(p, t) Then
        Return p.DistanceTo(c.PointAt(t))
      End If
      Return Double.NaN
    End Function

  End Class
End Namespace
