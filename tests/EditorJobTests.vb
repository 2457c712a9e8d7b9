Imports SurfaceComponents.SurfaceComponents

''' <summary>The jobs of the editor stand-in's issue, run through the solve call as the editor runs them.</summary>
Public Class EditorJobTests

  ''' <summary>
  ''' Reads one item of an output's volatile data by position and casts it with CType, so an item of
  ''' another goo type throws rather than giving Nothing.
  ''' </summary>
  Private Shared Function Item(Of T)(ByVal c As GH_Component, ByVal output As Integer, Optional ByVal index As Integer = 0) As T
    Return CType(c.Params.Output(output).VolatileData(index), T)
  End Function

  <Fact>
  Public Sub Component_PlaneSurface()
    Dim c As GH_Component = Solver.Run(New Component_PlaneSurface(), New OnPlane(), New OnInterval(0, 10), New OnInterval(0, 5))
    ' Extents 0..10 by 0..5 give 10 x 5 = 50.
    Assert.Equal(50.0, Item(Of GH_Surface)(c, 0).BRep.Area(), 6)

    ' The same component runs again, so the empty output also shows that the first run's surface
    ' does not carry over into a run that fails.
    Solver.Run(c, New OnPlane(), New OnInterval(5, 5), New OnInterval(0, 5))
    Assert.Empty(c.Params.Output(0).VolatileData)
    Assert.Contains("Plane surface cannot be constructed with zero dimensions", c.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

  <Fact>
  Public Sub Component_BoxEvaluate()
    Dim box As New GH_Box(New On3dPoint(0, 0, 0), New On3dPoint(10, 20, 30))
    Dim c As GH_Component = Solver.Run(New Component_BoxEvaluate(), box, 0.5, 0.5, 0.5)
    ' Each parameter is a fraction of its side: 0.5 of 10, 20 and 30 gives {5, 10, 15}, and output
    ' 2 is True here but False below, where the point leaves the box.
    Assert.Equal("{5, 10, 15}", Item(Of GH_Point)(c, 1).ToString())
    Assert.True(Item(Of GH_Boolean)(c, 2).Value)

    ' Parameters are not clamped: 2 x 10 puts x at 20, outside the box.
    Solver.Run(c, box, 2.0, 0.5, 0.5)
    Assert.Equal("{20, 10, 15}", Item(Of GH_Point)(c, 1).ToString())
    Assert.False(Item(Of GH_Boolean)(c, 2).Value)
  End Sub

  <Fact>
  Public Sub Component_Sphere()
    Dim c As GH_Component = Solver.Run(New Component_Sphere(), New OnPlane(), 5.0)
    ' The exact sphere area, 4 x pi x 25, is about 314.16; the range allows for the surface being
    ' an approximation.
    Assert.InRange(Item(Of GH_Surface)(c, 0).BRep.Area(), 305.0, 315.0)
  End Sub

  <Fact>
  Public Sub Component_LoftOptions()
    Dim c As GH_Component = Solver.Run(New Component_LoftOptions(), True, False, 10, 0.0, 2)
    ' The last input, 2, is eLoftType.Tight, and the 10 shows as the rebuild count; the 9 below
    ' lies outside the enum's values 0 to 5.
    Assert.Equal(" Tight Closed Loft {Rebuild: 10}", Item(Of GH_LoftOptions)(c, 0).ToString())

    Solver.Run(c, True, False, 10, 0.0, 9)
    Assert.Contains("Unknown Loft type provided", c.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub Component_PlaneThroughBox()
    Dim box As New GH_Box(New On3dPoint(0, 0, 0), New On3dPoint(10, 10, 10))
    Dim plane As New OnPlane(New On3dPoint(0, 0, 5), New On3dVector(0, 0, 1))
    Dim c As GH_Component = Solver.Run(New Component_PlaneThroughBox(), plane, box, 1.0)
    ' Inflating the 10 x 10 section by 1 on every side gives 12 x 12 = 144; with -3 the test
    ' expects 100, the uninflated section, not (10 - 6) squared = 16.
    Assert.Equal(144.0, Item(Of GH_Surface)(c, 0).BRep.Area(), 6)

    Solver.Run(c, plane, box, -3.0)
    Assert.Equal(100.0, Item(Of GH_Surface)(c, 0).BRep.Area(), 6)
  End Sub

  ''' <summary>The iteration count is the longest item input's; a shorter input repeats its last item.</summary>
  <Fact>
  Public Sub Solve_MatchesItemInputsLongestList()
    Dim box As New GH_Box(New On3dPoint(0, 0, 0), New On3dPoint(10, 20, 30))
    ' There are three rounds: x takes 0, 0.5 and 1, while z takes 0 and then repeats 1, giving {0,
    ' 10, 0}, {5, 10, 30} and {10, 10, 30}.
    Dim c As GH_Component = Solver.Run(New Component_BoxEvaluate(), box, New Double() {0, 0.5, 1}, 0.5, New Double() {0, 1})
    Dim points As New List(Of String)
    For Each p As IGH_Goo In c.Params.Output(1).VolatileData
      points.Add(p.ToString())
    Next
    Assert.Equal(New String() {"{0, 10, 0}", "{5, 10, 30}", "{10, 10, 30}"}, points.ToArray())
  End Sub

  ''' <summary>An empty required input still reaches SolveInstance, where the component reports it.</summary>
  <Fact>
  Public Sub Solve_EmptyRequiredInput_ReachesTheComponent()
    Dim rail1 As New OnLineCurve(New On3dPoint(0, 0, 0), New On3dPoint(10, 0, 0))
    Dim rail2 As New OnLineCurve(New On3dPoint(0, 5, 0), New On3dPoint(10, 5, 0))
    Dim c As GH_Component = Solver.Run(New Component_Sweep2Surface(), rail1, rail2, New OnCurve() {}, False)
    Assert.Empty(c.Params.Output(0).VolatileData)
    Assert.Contains("Insufficient sweep sections defined", c.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>A wired input takes its source's output data, cast through its own goo type.</summary>
  <Fact>
  Public Sub Solve_WiredInputTakesSourceData()
    Dim evaluate As GH_Component = Solver.Run(New Component_BoxEvaluate(), New GH_Box(New On3dPoint(0, 0, 0), New On3dPoint(10, 20, 30)), 0.5, 0.5, 0.5)
    Dim sphere As New Component_Sphere()
    sphere.Params.Input(0).Sources.Add(evaluate.Params.Output(0))
    ' Passing Nothing for the wired input leaves its value to the source; the centre landing on
    ' the evaluated point {5, 10, 15} shows that the source's data was used.
    Solver.Run(sphere, Nothing, 2.0)
    Dim bb As OnBoundingBox = Item(Of GH_Surface)(sphere, 0).BRep.BoundingBox()
    Assert.Equal("{5, 10, 15}", bb.Center().ToString())
  End Sub

End Class
