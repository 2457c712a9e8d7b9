' Defines Grasshopper components for the Surface tab that build surfaces or BReps from curves,
' corner points, planes, intervals and point grids, and one that splits a BRep into faces, edges
' and vertices. Each component declares its inputs and outputs by position. SolveInstance then
' reads those inputs by index, checks them, turns the Grasshopper wrappers into OpenNURBS
' geometry, calls a Rhino or OpenNURBS routine, and writes either the result or a runtime message.
' The components share no state. Sweep2 calls Component_Sweep1Surface.CurveCPCP_Simple to get a
' parameter on each rail for each section, and Box Plane calls Param_Plane.PlaneThroughBox.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace SurfaceComponents

  ''' <summary>
  ''' Builds a two-rail sweep, handing RhinoSweep2 the rails, the section curves and, for every
  ''' section, one parameter on each rail.
  ''' </summary>
  Public Class Component_Sweep2Surface
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("Sweep2", "Swp2", "Create a sweep surface with two rail curves.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_CurveParam("Rail 1", "R¹", "First rail curve", False)
      pManager.Register_CurveParam("Rail 2", "R²", "Second rail curve", False)
      ' Sections is a list input, so GetDataList at index 2 gets every section in one solve, while
      ' the two rails are single items.
      pManager.Register_CurveParam("Sections", "S", "Section curves", True)
      pManager.Register_BooleanParam("Same Height", "H", "Create a sweep with same-height properties.", False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim railCurveGoo1 As GH_Curve = Nothing
      Dim railCurveGoo2 As GH_Curve = Nothing
      Dim sectionCurveGoos As New List(Of GH_Curve)()
      Dim bSameHeight As Boolean = False

      ' The section parameter is checked for any data at all before other inputs are read, so an
      ' unconnected Sections input gives a warning instead of a silent return.
      Dim sectionRefCount As Integer = Params.Input(2).VolatileDataCount
      If sectionRefCount = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient sweep sections defined")
        Return
      End If

      If Not iData.GetData(0, railCurveGoo1) Then Return
      If Not iData.GetData(1, railCurveGoo2) Then Return
      If Not iData.GetDataList(2, sectionCurveGoos) Then Return
      ' If the Same Height value cannot be read, the sweep goes ahead with False instead of
      ' stopping.
      If Not iData.GetData(3, bSameHeight) Then
        bSameHeight = False
      End If

      ' LoadGeometry must succeed before Curve is used further down, so a failed load stops with
      ' an error.
      If Not railCurveGoo1.LoadGeometry() Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "First rail curve geometry failed to load")
        Return
      End If

      If Not railCurveGoo2.LoadGeometry() Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Second rail curve geometry failed to load")
        Return
      End If

      ' The list can still be empty for this particular data-access iteration, even when the
      ' parameter as a whole has data; in that case nothing is output and no message is added.
      If sectionCurveGoos.Count = 0 Then
        Return
      End If

      Dim sweepArgs As New RMA.Rhino.MArgsRhinoSweep2()
      ' Each rail is wrapped in a poly edge that holds a DuplicateCurve of the input, not the
      ' input goo's curve itself.
      Dim railCurve1 As New RMA.Rhino.MRhinoPolyEdge()
      Dim railCurve2 As New RMA.Rhino.MRhinoPolyEdge()
      railCurve1.Append(railCurveGoo1.Curve.DuplicateCurve())
      railCurve2.Append(railCurveGoo2.Curve.DuplicateCurve())

      ' An invalid poly edge only adds an error message; execution goes on to the closed check and
      ' the sweep call.
      If (Not railCurve1.IsValid()) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "MRhinoPolyEdge1 is invalid")
      End If

      If (Not railCurve2.IsValid()) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "MRhinoPolyEdge2 is invalid")
      End If

      ' Xor is true when exactly one rail is closed: closed plus open gives the error, while two
      ' closed or two open rails pass.
      If railCurve1.IsClosed() Xor railCurve2.IsClosed() Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Rail curves must either both be open or closed")
        Return
      End If

      sweepArgs.m_rail_curves(0) = railCurve1
      sweepArgs.m_rail_curves(1) = railCurve2

      ' The check above guarantees both rails agree, so rail 1's closed state stands for both.
      sweepArgs.m_bClosed = railCurve1.IsClosed()

      ' WIRE UP THE SECTION CURVES
      Dim sectionCurveList As New List(Of RMA.OpenNURBS.OnCurve)()
      ' These four outputs are reused for every call; only tRail and iCount are read after each
      ' one.
      Dim tEdge As Double, tRail As Double, dDist As Double, iCount As Integer
      ' A Nothing section is skipped without a message, and one that fails to load is warned about
      ' and skipped. Only loaded sections reach the list and both rail parameter arrays, so all
      ' three stay the same length and in the same order.
      For Each goo As GH_Curve In sectionCurveGoos
        Dim crvSectionCrv As RMA.OpenNURBS.OnCurve
        If goo Is Nothing Then
          Continue For
        ElseIf Not goo.LoadGeometry() Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Section curve geometry failed to load")
          Continue For
        Else
          crvSectionCrv = goo.Curve.DuplicateCurve()
          sectionCurveList.Add(crvSectionCrv)
        End If

        ' The tRail set by this call is appended as the section's parameter on rail 1; an iCount
        ' above 20 adds a warning such as "23 iterations were required...".
        Component_Sweep1Surface.CurveCPCP_Simple(crvSectionCrv, railCurve1, tEdge, tRail, dDist, iCount)
        If iCount > 20 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, iCount.ToString() + " iterations were required to find the section/rail cp param")
        sweepArgs.m_rail_params(0).Append(tRail)

        ' Rail 2 is handled only after rail 1's value has been appended, because this call
        ' overwrites tRail.
        Component_Sweep1Surface.CurveCPCP_Simple(crvSectionCrv, railCurve2, tEdge, tRail, dDist, iCount)
        If iCount > 20 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, iCount.ToString() + " iterations were required to find the section/rail cp param")
        sweepArgs.m_rail_params(1).Append(tRail)
      Next

      ' Reached when every section was Nothing or failed to load.
      If sectionCurveList.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient section curves could be constructed")
        Return
      End If

      'need to set up the rest of the sweep args parameters
      sweepArgs.m_shape_curves = sectionCurveList.ToArray()

      'I'm not sure this is an intuitive place to pick up the model tolerance
      sweepArgs.m_angle_tolerance = RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians()
      ' The sweep runs with no simplification, not as a simple sweep, and takes its same-height
      ' setting from input H.
      sweepArgs.m_simplify = 0
      sweepArgs.m_bSimpleSweep = False
      sweepArgs.m_bSameHeight = bSameHeight

      'call the sweep routine
      Dim breps As RMA.OpenNURBS.OnBrep() = Nothing

      ' A False return and a True return with a Nothing array both give the same error; on success
      ' the whole BRep array goes to output 0.
      If RMA.Rhino.RhUtil.RhinoSweep2(sweepArgs, breps) Then
        If breps Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sweep2 operation failed")
          Return
        End If

        iData.SetDataList(0, breps)
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sweep2 operation failed")
        Return
      End If

    End Sub

#End Region

#Region "Component Settings"

    ''' <summary>
    ''' Exposure places the component in the tertiary toolbar section.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    ''' <summary>
    ''' A fixed GUID is what Grasshopper uses to identify this component type in saved files.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{F2935F94-8E47-45df-919B-797044C1BACD}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Sweep2
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Makes a ruled four-sided surface when a valid D is given, and otherwise a single triangular
  ''' face through A, B and C.
  ''' </summary>
  Public Class Component_Corners
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("4Point Surface", "Srf4Pt", "Create a surface connecting three or four corner points.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PointParam("Corner A", "A", "First corner", False)
      pManager.Register_PointParam("Corner B", "B", "Second corner", False)
      pManager.Register_PointParam("Corner C", "C", "Third corner", False)
      pManager.Register_PointParam("Corner D", "D", "Optional fourth corner", False)
      ' D is optional and the GetData result for it is ignored, so ptD stays Nothing when D has no
      ' data.
      pManager.Param(3).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim ptA As GH_Point = Nothing
      Dim ptB As GH_Point = Nothing
      Dim ptC As GH_Point = Nothing
      Dim ptD As GH_Point = Nothing

      If Not iData.GetData(0, ptA) Then Return
      If Not iData.GetData(1, ptB) Then Return
      If Not iData.GetData(2, ptC) Then Return
      iData.GetData(3, ptD)

      ' An invalid A, B or C ends the solve with no output and no message.
      If Not ptA.IsValid Then Return
      If Not ptB.IsValid Then Return
      If Not ptC.IsValid Then Return

      If ptD IsNot Nothing Then

        ' An invalid D only gives a warning, and execution falls through to the triangle path
        ' below.
        If Not ptD.IsValid Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Corner D could not be reconstructed and will be ignored")
        Else

          'build the surface as four joined sides
          Dim lineSegmentAB As RMA.OpenNURBS.OnLineCurve = New RMA.OpenNURBS.OnLineCurve(ptA.Point, ptB.Point)
          ' Ruling line A→B against line D→C joins A to D and B to C, so the corners run around in
          ' order A, B, C, D. For example, A(0,0,0), B(1,0,0), C(1,1,0) and D(0,1,0) give the unit
          ' square.
          Dim lineSegmentDC As RMA.OpenNURBS.OnLineCurve = New RMA.OpenNURBS.OnLineCurve(ptD.Point, ptC.Point)
          Dim sfQuad As RMA.OpenNURBS.OnNurbsSurface = New RMA.OpenNURBS.OnNurbsSurface()

          'not sure if this ruled surface operation is the one in OnNurbsSurface
          'should return the direction of the resulting surfae
          If sfQuad.CreateRuledSurface(lineSegmentAB, lineSegmentDC) > 0 Then
            ' Output is set only when CreateRuledSurface returns a positive value; otherwise the
            ' component outputs nothing and adds no message.
            iData.SetData(0, New GH_Surface(sfQuad))
          End If
          ' Returning here keeps the quad path from also building the triangle.
          Return

        End If
      End If

      'build a triangular planar surface
      Dim ptList(2) As RMA.OpenNURBS.On3dPoint
      ptList(0) = ptA.Point
      ptList(1) = ptB.Point
      ptList(2) = ptC.Point

      ' A Nothing result leaves the output empty with no message.
      Dim sfBrep As RMA.OpenNURBS.OnBrep = RMA.Rhino.RhUtil.RhinoCreate1FaceBrepFromPoints(ptList)
      If sfBrep IsNot Nothing Then
        iData.SetData(0, New GH_Surface(sfBrep))
      End If
    End Sub

#End Region

#Region "Component Settings"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{C77A8B3B-C569-4d81-9B59-1C27299A1C45}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SrfCorners
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Passes all edge curves to RhinoMakePlanarBreps in a single call, so one solve can produce
  ''' several planar BReps.
  ''' </summary>
  Public Class Component_PlanarSurfaces
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("Planar Srf", "Planar", "Create planar surfaces from a collection of edge curves.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_CurveParam("Edges", "E", "Edge curves", True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surfaces", "S", "Resulting planar surfaces")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim edgeCurveGoos As New List(Of GH_Curve)()

      If Not iData.GetDataList(0, edgeCurveGoos) Then Return

      ' An empty or Nothing list returns without a message.
      If edgeCurveGoos Is Nothing Then Return
      If edgeCurveGoos.Count = 0 Then Return

      Dim edgeCurves As New List(Of RMA.OpenNURBS.OnCurve)()

      For Each goo As GH_Curve In edgeCurveGoos
        ' A Nothing entry is skipped silently, and only invalid curves get a warning.
        If goo Is Nothing Then
        ElseIf goo.IsValid Then
          ' The curve goes in as it is, without the DuplicateCurve that Sweep2 uses.
          edgeCurves.Add(goo.Curve)
        Else
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Curve geometry failed to load and will be ignored")
        End If
      Next

      If edgeCurves.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "All curves failed to load")
        Return
      End If

      Dim resultBreps As RMA.OpenNURBS.OnBrep() = Nothing

      ' The routine sees every edge at once, and whatever BReps it returns are all written to
      ' output 0.
      If Not RMA.Rhino.RhUtil.RhinoMakePlanarBreps(edgeCurves.ToArray(), resultBreps) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Planar surface routine failed")
        Return
      End If

      ' A successful call that gives back no array is treated as a warning, not an error.
      If resultBreps Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Planar surface routine returned no results")
        Return
      Else
        iData.SetDataList(0, resultBreps)
      End If
    End Sub

#End Region

#Region "Component Settings"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{D51E9B65-AA4E-4fd6-976C-CEF35D421D05}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_PlanarSrf
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Fits a rectangular plane surface through an inflated box by doing the work in the box's own
  ''' frame and then mapping the result back.
  ''' </summary>
  Public Class Component_PlaneThroughBox
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("Box Plane", "PxB", "Fit a rectangular surface through a Box.", "Surface", "Primitive")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "Section plane", False)
      pManager.Register_BoxParam("Box", "B", "Box to intersect", False)
      ' Inflation defaults to 1.0 unit.
      pManager.Register_DoubleParam("Inflate", "I", "Box inflation value", 1.0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surfaces", "S", "Resulting planar surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim dInflation As GH_Number = Nothing
      Dim pGoo As GH_Plane = Nothing
      Dim bGoo As GH_Box = Nothing

      If Not iData.GetData(0, pGoo) Then Return
      If Not iData.GetData(1, bGoo) Then Return
      If Not iData.GetData(2, dInflation) Then Return

      If Not pGoo.IsValid Then Return
      If Not bGoo.IsValid Then Return
      If Not dInflation.IsValid Then Return

      'household our double precision parameter
      Dim d As Double = dInflation.Value
      ' Negative inflation is clamped to 0, so -2 becomes 0 and the box never shrinks.
      d = Math.Max(d, 0.0)

      'get our transformation to the world plane
      Dim xform As New RMA.OpenNURBS.OnXform()
      ' xform and its inverse move geometry between world coordinates and the box's plane. The box
      ' and the section plane both get xform so they stay aligned, and the finished surface gets
      ' the inverse.
      xform.ChangeBasis(RMA.OpenNURBS.OnPlane.World_xy, bGoo.Plane)
      ' The inverse is built from a copy, so inverting it leaves xform unchanged.
      Dim xformInverse As New RMA.OpenNURBS.OnXform(xform)

      xformInverse.Invert()

      'perform the transformation on a duplicate of our box
      Dim box As GH_Box = bGoo.DuplicateBoxGeometry()
      ' The duplicate is what gets transformed, so the input box goo is left as it was.
      box.Transform(xform)

      'transform our plane to world coordinates
      Dim plane As RMA.OpenNURBS.OnPlane = New RMA.OpenNURBS.OnPlane(pGoo)
      plane.Transform(xform)

      'adjust our box to the inflation amount and intersect it with the plane
      Dim bb As RMA.OpenNURBS.OnBoundingBox = box.Boundingbox
      ' Inflation is added on both sides of each axis: with d = 1, an axis running from 0 to 10
      ' becomes -1 to 11.
      bb.m_min.x -= d
      bb.m_min.y -= d
      bb.m_min.z -= d
      bb.m_max.x += d
      bb.m_max.y += d
      bb.m_max.z += d

      'this technically reboxes the bounding box, but this should be fine
      Dim planeSrf As RMA.OpenNURBS.OnPlaneSurface = Param_Plane.PlaneThroughBox(plane, bb)

      ' If PlaneThroughBox gives Nothing, a 2×2 square from -1 to 1 on both axes, centred on the
      ' plane origin, is used instead.
      If planeSrf Is Nothing Then
        planeSrf = New RMA.OpenNURBS.OnPlaneSurface(plane)
        planeSrf.SetExtents(0, New RMA.OpenNURBS.OnInterval(-1.0, 1.0))
        planeSrf.SetExtents(1, New RMA.OpenNURBS.OnInterval(-1.0, 1.0))
      End If

      ' This comes after the fallback so that both the fitted surface and the fallback square are
      ' mapped back to the box's original placement.
      planeSrf.Transform(xformInverse)
      iData.SetData(0, New GH_Surface(planeSrf))

    End Sub

#End Region

#Region "Component Settings"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{F565FD67-5A98-4b48-9EA9-2E184A9EF0E6}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_PlaneThroughBox
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Makes a plane surface whose X and Y extents are taken straight from two intervals on the base
  ''' plane.
  ''' </summary>
  Public Class Component_PlaneSurface
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("Plane Srf", "Plane", "Create a plane surface", "Surface", "Primitive")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "Surface base plane", False)
      pManager.Register_IntervalParam("X Size", "X", "Dimensions in X direction", False)
      pManager.Register_IntervalParam("Y Size", "Y", "Dimensions in Y direction", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Plane", "P", "Resulting plane surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim pnGoo As GH_Plane = Nothing
      Dim ixGoo As GH_Interval = Nothing
      Dim iyGoo As GH_Interval = Nothing

      If Not iData.GetData(0, pnGoo) Then Return
      If Not iData.GetData(1, ixGoo) Then Return
      If Not iData.GetData(2, iyGoo) Then Return

      If Not pnGoo.IsValid Then Return
      If Not ixGoo.IsValid Then Return
      If Not iyGoo.IsValid Then Return

      ' The absolute length is tested, so a reversed interval such as (5,2) with length -3 passes,
      ' while a length under 1e-12 is rejected with a warning.
      If Math.Abs(ixGoo.Length()) < 0.000000000001 OrElse Math.Abs(iyGoo.Length()) < 0.000000000001 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane surface cannot be constructed with zero dimensions")
        Return
      End If

      Dim surface As New RMA.OpenNURBS.OnPlaneSurface(pnGoo)
      ' The interval values become the extents in plane coordinates, so an X interval of (-2,3)
      ' spans from -2 to 3 along the plane's x axis rather than being centred.
      surface.SetExtents(0, ixGoo)
      surface.SetExtents(1, iyGoo)

      iData.SetData(0, surface)
    End Sub

#End Region

#Region "Component Settings"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{439A55A5-2F9E-4f66-9DE2-32F24FEC2EF5}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_PlaneSurface
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Reads a flat point list as a grid that is U Count points wide, then either interpolates it or
  ''' uses it as control points.
  ''' </summary>
  Public Class Component_PointGridSurface
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("Surface From Points", "SrfGrid", "Create a nurbs surface from a grid of points.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_PointParam("Points", "P", "Grid of points", True)
      pManager.Register_IntegerParam("U Count", "U", "Number of points in {u} direction", False)
      pManager.Register_BooleanParam("Interpolate", "I", "Interpolate samples", False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim pointGoos As New List(Of GH_Point)()

      Dim bInterpolate As GH_Boolean = Nothing

      'Access our data values as input parameters
      Dim iUCount As Integer, iVCount As Integer
      ' U Count and Interpolate are read and checked before the point list.
      If Not iData.GetData(1, iUCount) Then Return
      If Not iData.GetData(2, bInterpolate) Then Return

      If iUCount < 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid UCount value. Count must be larger than 1.")
        Return
      End If

      If Not iData.GetDataList(0, pointGoos) Then Return

      ' V is the rounded quotient, and the product check rejects any remainder: 12 points with U=4
      ' give V=3 and pass, while 13 points with U=4 round to V=3, and 12≠13 raises the error.
      iVCount = Convert.ToInt32(CDbl(pointGoos.Count) / CDbl(iUCount))
      If iVCount * iUCount <> pointGoos.Count Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The UCount value is not valid for this amount of points.")
        Return
      End If

      'work out how to deal with closed counts
      Dim pointCount() As Integer = {iUCount, iVCount}
      ' Degree is 3 but never more than count minus one: U=2 gives degree 1, U=3 gives 2, and U=10
      ' gives 3.
      Dim iDegree() As Integer = {Math.Min(3, iUCount - 1), Math.Min(3, iVCount - 1)}
      ' The surface is never closed in either direction.
      Dim bClosed() As Boolean = {False, False}

      'Now check the data is valid - I am sure there is a more efficient way to do this
      Dim ptArray As New RMA.OpenNURBS.On3dPointArray(pointGoos.Count)
      For i As Integer = 0 To pointGoos.Count - 1
        ' A single invalid point stops the whole fit with a warning.
        If Not pointGoos(i).IsValid Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "A point in the grid failed to load. Fitting operation aborted")
          Return
        Else
          ptArray.Append(pointGoos(i).Point)
        End If
      Next

      'call the fitting function
      Dim nurbs As RMA.OpenNURBS.OnNurbsSurface
      ' True calls RhinoSrfPtGrid with the closed flags, while False calls RhinoSrfControlPtGrid,
      ' which takes no closed flags.
      If (bInterpolate.Value) Then
        nurbs = RMA.Rhino.RhUtil.RhinoSrfPtGrid(pointCount, iDegree, bClosed, ptArray)
      Else
        nurbs = RMA.Rhino.RhUtil.RhinoSrfControlPtGrid(pointCount, iDegree, ptArray)
      End If

      If nurbs Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface could not be fitted")
        Return
      End If

      iData.SetData(0, New GH_Surface(nurbs))
    End Sub

#End Region

#Region "Component Settings"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{4B04A1E1-CDDF-405d-A7DB-335AAA940541}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SrfPtGrid
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Splits a BRep into faces, edges and vertices on three outputs, each listed in the same order
  ''' as the BRep's own arrays.
  ''' </summary>
  Public Class Component_BRepExplode
    Inherits GH_Component

#Region "Component Code"

    Public Sub New()
      MyBase.New("BRep Components", "Explode", "Decompose a BRep into its component parts.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.Register_SurfaceParam("Faces", "F", "Faces of BRep")
      pManager.Register_CurveParam("Edges", "E", "Edges of BRep")
      pManager.Register_PointParam("Vertices", "V", "Vertices of BRep")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim brep As GH_Brep = Nothing
      If Not iData.GetData(0, brep) Then Return

      If Not brep.IsValid Then Return

      Dim b As RMA.OpenNURBS.OnBrep = brep.BRep
      Dim surfaces As New List(Of GH_Brep)()
      For i As Integer = 0 To b.m_F.Count() - 1
        ' Each face i is duplicated as a separate BRep, so the Faces output holds one single-face
        ' BRep per face.
        surfaces.Add(New GH_Brep(b.DuplicateFace(i, False)))
      Next
      iData.SetDataList(0, surfaces)

      Dim curves As New List(Of GH_Curve)()
      For i As Integer = 0 To b.m_E.Count() - 1
        ' Each edge is wrapped directly in a GH_Curve.
        curves.Add(New GH_Curve(b.m_E(i)))
      Next
      iData.SetDataList(1, curves)

      Dim points As New List(Of GH_Point)()
      For i As Integer = 0 To b.m_V.Count() - 1
        ' Only each vertex's point position is output.
        points.Add(New GH_Point(b.m_V(i).Point()))
      Next
      iData.SetDataList(2, points)
    End Sub

#End Region

#Region "Component Settings"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{8D372BDC-9800-45e9-8A26-6E33C5253E21}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_BRepExplode
      End Get
    End Property

#End Region

  End Class

End Namespace
