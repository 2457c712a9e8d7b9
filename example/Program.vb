''' <summary>
''' The host's part, and no more: loads SurfaceComponents.dll from beside this program, finds its
''' components and parameters by reflection as the editor does, and runs a definition file line by
''' line, printing every output and every runtime message. See example/sample.def and the README.
''' </summary>
Module Program

  ''' <summary>Component and parameter classes by class name and by GUID.</summary>
  Private ReadOnly Kinds As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
  ''' <summary>What each line placed, by its id.</summary>
  Private ReadOnly Placed As New Dictionary(Of String, Object)
  ''' <summary>
  ''' Definition lines are parsed with the invariant culture, so "1.5" means one and a half on any
  ''' machine, and the comma stays free to separate coordinates and interval bounds.
  ''' </summary>
  Private ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

  ''' <summary>
  ''' Menu opens a Windows Forms window and context menu, and these need the main thread to be a
  ''' single-threaded apartment.
  ''' </summary>
  <STAThread>
  Function Main(ByVal args As String()) As Integer
    ' The exit code is 2 only for wrong usage. Problems on individual lines are printed as reports
    ' and the run still returns 0.
    If args.Length <> 1 Then
      Console.Error.WriteLine("usage: mono Example.exe DEFINITION")
      Return 2
    End If
    Dim plugin As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SurfaceComponents.dll"))
    ' The plug-in is searched before the SDK assembly, and FindKinds keeps the first class found
    ' under each name or GUID, so a plug-in class wins over an SDK class with the same name.
    FindKinds(plugin)
    FindKinds(GetType(GH_Component).Assembly)
    Dim n As Integer = 0
    ' n counts every line, including blank and "#" lines, so reported numbers match the line
    ' numbers in the definition file.
    For Each raw As String In File.ReadAllLines(args(0))
      n += 1
      Dim line As String = raw.Trim()
      If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
      Console.WriteLine("> " & line)
      ' An exception ends only the current line. Objects placed by earlier lines stay in Placed,
      ' and the loop goes on with the next line.
      Try
        RunLine(n, line)
      Catch ex As Exception
        Report(n, ex.GetType().Name & ": " & ex.Message)
      End Try
    Next
    Return 0
  End Function

  Private Sub FindKinds(ByVal asm As Assembly)
    For Each t As Type In asm.GetTypes()
      ' Each class kept here is later created through Activator.CreateInstance with no arguments,
      ' so classes without a parameterless constructor are left out.
      If t.IsAbstract OrElse t.IsGenericTypeDefinition OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
      If Not (GetType(GH_Component).IsAssignableFrom(t) OrElse GetType(IGH_Param).IsAssignableFrom(t)) Then Continue For
      If Not Kinds.ContainsKey(t.Name) Then Kinds(t.Name) = t
      ' An instance is created only to read its GUID. A class whose GUID is Guid.Empty can be
      ' named only by its class name.
      Dim id As Guid = CType(Activator.CreateInstance(t), GH_DocumentObject).ComponentGuid
      ' Names and GUID strings share one case-insensitive dictionary. RunLine converts a GUID
      ' typed in any form Guid.TryParse accepts into this same ToString form before the lookup.
      If id <> Guid.Empty AndAlso Not Kinds.ContainsKey(id.ToString()) Then Kinds(id.ToString()) = t
    Next
  End Sub

  Private Sub Report(ByVal n As Integer, ByVal text As String)
    Console.WriteLine("line {0}: {1}", n, text)
  End Sub

  Private Sub RunLine(ByVal n As Integer, ByVal line As String)
    ' Main skips empty lines after trimming, so words always has at least one entry here.
    Dim words As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
    Select Case words(0)
      Case "menu"
        ' The item text sits in double quotes, so it may contain spaces: menu n "Set one Number"
        ' gives id n and text Set one Number.
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(line, "^menu\s+(\S+)\s+""(.*)""$")
        If Not m.Success Then Report(n, "write: menu id ""Item text""") : Return
        Menu(n, m.Groups(1).Value, m.Groups(2).Value)
        Return
      Case "save", "load"
        If words.Length <> 3 Then Report(n, "write: " & words(0) & " id file") : Return
        Dim p As IGH_Param = PlacedParam(n, words(1))
        If p Is Nothing Then Return
        ' Both commands print the parameter afterwards, which re-collects its data so a load is
        ' visible at once.
        If words(0) = "save" Then Save(p, words(2)) Else Load(n, p, words(2))
        PrintParam(words(1), p)
        Return
    End Select

    ' eq < 1 rejects a line with no "=" (-1) and a line starting with "=" (0), which would give an
    ' empty id. For "c = Extrude @a | 0,0,5" the id is "c", the name "Extrude" and the inputs "@a
    ' | 0,0,5".
    Dim eq As Integer = line.IndexOf("="c)
    If eq < 1 Then Report(n, "write: id = Class input | input | ...") : Return
    Dim id As String = line.Substring(0, eq).Trim()
    Dim rest As String = line.Substring(eq + 1).Trim()
    Dim sp As Integer = rest.IndexOfAny(New Char() {" "c, ControlChars.Tab})
    Dim name As String = If(sp < 0, rest, rest.Substring(0, sp))
    Dim inputs As String = If(sp < 0, "", rest.Substring(sp + 1))
    Dim key As String = name
    Dim g As Guid
    If Guid.TryParse(name, g) Then key = g.ToString()
    If Not Kinds.ContainsKey(key) Then Report(n, "the plug-in holds no component or parameter " & name) : Return

    Dim obj As Object = Activator.CreateInstance(Kinds(key))
    If TypeOf obj Is GH_Component Then
      Dim comp As GH_Component = CType(obj, GH_Component)
      If inputs.Trim().Length > 0 Then
        Dim parts As String() = inputs.Split("|"c)
        ' Surplus inputs are only reported. The first Params.Input.Count parts are still set: with
        ' 3 parts and 2 inputs, the loop sets inputs 0 and 1.
        If parts.Length > comp.Params.Input.Count Then Report(n, String.Format("{0} inputs given, {1} has {2}", parts.Length, name, comp.Params.Input.Count))
        For i As Integer = 0 To Math.Min(parts.Length, comp.Params.Input.Count) - 1
          ' The input index becomes the label in reports. An input given as an empty part, as in
          ' "a | | c", loses its registered default, while inputs beyond the given parts keep
          ' theirs.
          SetItems(n, comp.Params.Input(i), i.ToString(), parts(i))
        Next
      End If
      ' Each component is solved once, when its line runs, so "@id.k" can only wire outputs placed
      ' on earlier lines. Wiring reads the volatile data the source has at that moment.
      comp.Solve()
      ' Reusing an id replaces the entry, but inputs already wired to the old object keep that
      ' object as their source.
      Placed(id) = comp
      PrintComponent(id, comp)
    Else
      Dim p As IGH_Param = CType(obj, IGH_Param)
      ' For a parameter, the whole text after the class name is its one list of items; "|" is not
      ' a separator here.
      If inputs.Trim().Length > 0 Then SetItems(n, p, id, inputs)
      Placed(id) = p
      PrintParam(id, p)
    End If
  End Sub

  ''' <summary>Sets an input's items: @id.k wires an earlier output, other text is parsed for the input's type.</summary>
  Private Sub SetItems(ByVal n As Integer, ByVal p As IGH_Param, ByVal label As String, ByVal text As String)
    ' Persistent data and sources are both cleared first, so the given text alone defines the
    ' input and replaces any registered default.
    p.ClearPersistentData()
    p.Sources.Clear()
    ' Items are separated by ";", so "1;2;3" gives three values. Wired sources and typed values
    ' can be mixed, but CollectData reads persistent data only when an input has no sources.
    For Each raw As String In text.Split(";"c)
      Dim item As String = raw.Trim()
      If item.Length = 0 Then Continue For
      If item.StartsWith("@") Then
        Dim source As IGH_Param = FindOutput(item.Substring(1))
        If source Is Nothing Then Report(n, String.Format("input {0} ({1}): nothing placed gives {2}", label, p.Name, item)) Else p.Sources.Add(source)
      Else
        Dim value As Object = Parse(item, p.GooType)
        ' Parse gives raw values such as a Double or an On3dPoint, and AddPersistentValue casts
        ' them to the parameter's goo. False from that cast is reported the same way as a parse
        ' failure.
        If value Is Nothing OrElse Not p.AddPersistentValue(value) Then
          Report(n, String.Format("input {0} ({1}): '{2}' does not parse as {3}", label, p.Name, item, p.GooType.Name))
        End If
      End If
    Next
  End Sub

  ''' <summary>Output k of a placed component ("id.k"), or a placed parameter ("id").</summary>
  Private Function FindOutput(ByVal ref As String) As IGH_Param
    Dim id As String = ref, k As Integer = 0
    Dim dot As Integer = ref.LastIndexOf("."c)
    ' "a.1" gives id "a" and output 1. "a" gives output 0. "my.box" keeps the whole text as the id
    ' because its suffix is not a number.
    If dot > 0 AndAlso Integer.TryParse(ref.Substring(dot + 1), k) Then id = ref.Substring(0, dot)
    If Not Placed.ContainsKey(id) Then Return Nothing
    Dim obj As Object = Placed(id)
    ' A placed parameter is returned whatever index was written, so "p.3" and "p" both give
    ' parameter p.
    If TypeOf obj Is IGH_Param Then Return CType(obj, IGH_Param)
    Dim comp As GH_Component = CType(obj, GH_Component)
    ' An index outside the outputs returns Nothing, which SetItems reports as "nothing placed
    ' gives".
    If k < 0 OrElse k >= comp.Params.Output.Count Then Return Nothing
    Return comp.Params.Output(k)
  End Function

  Private Function PlacedParam(ByVal n As Integer, ByVal id As String) As IGH_Param
    If Placed.ContainsKey(id) AndAlso TypeOf Placed(id) Is IGH_Param Then Return CType(Placed(id), IGH_Param)
    Report(n, "no parameter placed as " & id)
    Return Nothing
  End Function

  '--- Text to values -------------------------------------------------------------------------

  ''' <summary>The item's text as a value of the goo type, or Nothing when it does not parse.</summary>
  Private Function Parse(ByVal text As String, ByVal goo As Type) As Object
    ' Geometry is read from whitespace-separated words, but scalars and intervals use the whole
    ' text.
    Dim w As String() = text.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
    Dim d As Double
    If goo Is GetType(GH_Number) Then
      If Double.TryParse(text, Globalization.NumberStyles.Float, Inv, d) Then Return d
    ElseIf goo Is GetType(GH_Integer) Then
      Dim i As Integer
      If Integer.TryParse(text, Globalization.NumberStyles.Integer, Inv, i) Then Return i
    ElseIf goo Is GetType(GH_Boolean) Then
      Dim b As Boolean
      If Boolean.TryParse(text, b) Then Return b
    ElseIf goo Is GetType(GH_Point) Then
      ' A point is one word "x,y,z" with no spaces: "1, 2, 3" splits into three words and does not
      ' parse.
      If w.Length = 1 Then Return ParsePoint(w(0))
    ElseIf goo Is GetType(GH_Vector) Then
      ' A vector is written like a point, and its three coordinates become the vector's
      ' components.
      Dim p As On3dPoint = If(w.Length = 1, ParsePoint(w(0)), Nothing)
      If p IsNot Nothing Then Return New On3dVector(p.x, p.y, p.z)
    ElseIf goo Is GetType(GH_Interval) Then
      Dim t As Double() = ParseNumbers(text, 2)
      If t IsNot Nothing Then Return New OnInterval(t(0), t(1))
    ElseIf goo Is GetType(GH_Interval2D) Then
      ' A 2D interval is "u0,u1,v0,v1": "0,1,0,2" gives u from 0 to 1 and v from 0 to 2.
      Dim t As Double() = ParseNumbers(text, 4)
      If t IsNot Nothing Then Return New GH_Interval2D(New OnInterval(t(0), t(1)), New OnInterval(t(2), t(3)))
    ElseIf goo Is GetType(GH_Line) Then
      Dim pts As List(Of On3dPoint) = ParsePoints(w)
      If pts IsNot Nothing AndAlso pts.Count = 2 Then Return New OnLine(pts(0), pts(1))
    ElseIf goo Is GetType(GH_Plane) Then
      Dim pts As List(Of On3dPoint) = ParsePoints(w)
      ' One point gives a default plane with its origin moved there. Two points give the first as
      ' origin and the second read as the normal vector.
      If pts IsNot Nothing AndAlso pts.Count = 1 Then Return PlaneAt(pts(0))
      If pts IsNot Nothing AndAlso pts.Count = 2 Then Return New OnPlane(pts(0), New On3dVector(pts(1).x, pts(1).y, pts(1).z))
    ElseIf goo Is GetType(GH_Curve) Then
      Return ParseCurve(w)
    ElseIf goo Is GetType(GH_Box) OrElse goo Is GetType(GH_Brep) Then
      Return ParseBox(w)
    ElseIf goo Is GetType(IGH_GeometricGoo) Then
      Dim box As GH_Box = ParseBox(w)
      If box IsNot Nothing Then Return New GH_Brep(box.BrepForm())
      Dim pts As List(Of On3dPoint) = ParsePoints(w)
      If pts IsNot Nothing AndAlso pts.Count = 1 Then Return pts(0)
      Return ParseCurve(w)
    End If
    Return Nothing
  End Function

  Private Function ParseNumbers(ByVal text As String, ByVal count As Integer) As Double()
    Dim parts As String() = text.Split(","c)
    If parts.Length <> count Then Return Nothing
    Dim r(count - 1) As Double
    For i As Integer = 0 To count - 1
      If Not Double.TryParse(parts(i).Trim(), Globalization.NumberStyles.Float, Inv, r(i)) Then Return Nothing
    Next
    Return r
  End Function

  Private Function ParsePoint(ByVal text As String) As On3dPoint
    Dim t As Double() = ParseNumbers(text, 3)
    If t Is Nothing Then Return Nothing
    Return New On3dPoint(t(0), t(1), t(2))
  End Function

  Private Function ParsePoints(ByVal words As IEnumerable(Of String)) As List(Of On3dPoint)
    Dim pts As New List(Of On3dPoint)
    For Each word As String In words
      Dim p As On3dPoint = ParsePoint(word)
      If p Is Nothing Then Return Nothing
      pts.Add(p)
    Next
    Return pts
  End Function

  Private Function PlaneAt(ByVal origin As On3dPoint) As OnPlane
    Dim pl As New OnPlane()
    pl.origin = origin
    pl.UpdateEquation()
    Return pl
  End Function

  ''' <summary>"circle x,y,z r" (in a plane parallel to world XY), or a polyline through two or more points.</summary>
  Private Function ParseCurve(ByVal w As String()) As OnCurve
    Dim r As Double
    ' "circle 0,0,0 5" is a circle of radius 5 about the origin, in a plane parallel to world XY
    ' through the centre.
    If w.Length = 3 AndAlso w(0) = "circle" AndAlso Double.TryParse(w(2), Globalization.NumberStyles.Float, Inv, r) Then
      Dim c As On3dPoint = ParsePoint(w(1))
      If c IsNot Nothing Then Return New OnArcCurve(New OnCircle(PlaneAt(c), r))
      Return Nothing
    End If
    Dim pts As List(Of On3dPoint) = ParsePoints(w)
    If pts Is Nothing OrElse pts.Count < 2 Then Return Nothing
    ' Two points give a straight line curve; three or more go to the OnCurve point-list
    ' constructor.
    If pts.Count = 2 Then Return New OnLineCurve(pts(0), pts(1))
    Return New OnCurve(pts)
  End Function

  ''' <summary>"box x,y,z x,y,z": the world-aligned box between two corners.</summary>
  Private Function ParseBox(ByVal w As String()) As GH_Box
    If w.Length <> 3 OrElse w(0) <> "box" Then Return Nothing
    Dim pts As List(Of On3dPoint) = ParsePoints(New String() {w(1), w(2)})
    If pts Is Nothing Then Return Nothing
    Return New GH_Box(pts(0), pts(1))
  End Function

  '--- Printing ---------------------------------------------------------------------------------

  Private Function ItemText(ByVal goo As IGH_Goo) As String
    If goo Is Nothing Then Return "Null"
    Return goo.ToString()
  End Function

  Private Function Count(ByVal n As Integer) As String
    Return n.ToString() & If(n = 1, " item", " items")
  End Function

  Private Sub PrintComponent(ByVal id As String, ByVal comp As GH_Component)
    For k As Integer = 0 To comp.Params.Output.Count - 1
      Dim p As IGH_Param = comp.Params.Output(k)
      ' Each output prints as "id.k Name: count", for example "c.0 Brep: 1 item", followed by its
      ' items.
      Console.WriteLine("{0}.{1} {2}: {3}", id, k, p.Name, Count(p.VolatileDataCount))
      For Each goo As IGH_Goo In p.VolatileData
        Console.WriteLine("  " & ItemText(goo))
      Next
    Next
    ' Messages are printed grouped by level, remarks first and errors last, whatever order they
    ' were added in.
    For Each level As GH_RuntimeMessageLevel In New GH_RuntimeMessageLevel() {GH_RuntimeMessageLevel.Remark, GH_RuntimeMessageLevel.Warning, GH_RuntimeMessageLevel.Error}
      For Each message As String In comp.RuntimeMessages(level)
        Console.WriteLine("{0} {1}: {2}", id, level, message)
      Next
    Next
  End Sub

  Private Sub PrintParam(ByVal id As String, ByVal p As IGH_Param)
    ' A parameter is never solved, so its volatile data is filled here from its sources or, when
    ' it has none, from its persistent data.
    p.CollectData()
    Console.WriteLine("{0} {1}: {2}", id, p.Name, Count(p.VolatileDataCount))
    For Each goo As IGH_Goo In p.VolatileData
      Console.WriteLine("  " & ItemText(goo))
    Next
  End Sub

  '--- Menus, saving and loading ----------------------------------------------------------------

  ''' <summary>
  ''' Opens the parameter's context menu in a window and clicks the named item (an item with a
  ''' drop-down opens it). The window stays until it is closed, which closing the menu also does;
  ''' then the parameter's data is printed.
  ''' </summary>
  Private Sub Menu(ByVal n As Integer, ByVal id As String, ByVal itemText As String)
    Dim p As IGH_Param = PlacedParam(n, id)
    If p Is Nothing Then Return
    Dim strip As New ContextMenuStrip()
    ' The menu is filled exactly as for the editor's context menu, so the items found are the
    ' parameter's real ones.
    p.AppendMenuItems(strip)
    ' The search goes depth-first into drop-downs and returns the first item whose text matches
    ' exactly, including case.
    Dim item As ToolStripItem = FindItem(strip.Items, itemText)
    If item Is Nothing Then
      Dim names As New List(Of String)
      For Each i As ToolStripItem In strip.Items
        names.Add("""" & i.Text & """")
      Next
      Report(n, String.Format("the menu of {0} has no item ""{1}""; it has {2}", id, itemText, String.Join(", ", names.ToArray())))
      Return
    End If
    ' Application.Run below blocks until this form closes. The Shown handler opens the menu only
    ' after the window is on screen, because the menu is shown relative to the form.
    Dim form As New Form()
    form.Text = String.Format("{0} ({1}): close this window to go on", id, p.Name)
    form.Size = New Size(480, 360)
    ' The window closes with the menu: once a clicked item is done, or when a drop-down's menu closes.
    AddHandler form.Shown, Sub()
                             strip.Show(form, New Point(16, 16))
                             Dim mi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                             If mi IsNot Nothing AndAlso mi.HasDropDownItems Then
                               ' BeginInvoke defers the close until the DropDownClosed handler has
                               ' returned.
                               AddHandler mi.DropDownClosed, Sub() form.BeginInvoke(New MethodInvoker(AddressOf form.Close))
                               mi.ShowDropDown()
                             Else
                               ' PerformClick runs the item's handler synchronously, so the click
                               ' is done before the window closes.
                               item.PerformClick()
                               form.Close()
                             End If
                           End Sub
    Application.Run(form)
    ' Disposal waits until Run returns, after the window is closed.
    DisposeMenu(strip)
    form.Dispose()
    ' Windows' buffers are finalized now, while the display is still there.
    GC.Collect()
    GC.WaitForPendingFinalizers()
    PrintParam(id, p)
  End Sub

  Private Sub DisposeMenu(ByVal menu As ToolStrip)
    For Each i As ToolStripItem In menu.Items
      Dim mi As ToolStripMenuItem = TryCast(i, ToolStripMenuItem)
      If mi IsNot Nothing AndAlso mi.HasDropDownItems Then DisposeMenu(mi.DropDown)
      Dim host As ToolStripControlHost = TryCast(i, ToolStripControlHost)
      ' Controls hosted in menu items are disposed one by one, including those in nested
      ' drop-downs, before their menu is disposed.
      If host IsNot Nothing Then host.Control.Dispose()
    Next
    menu.Dispose()
  End Sub

  Private Function FindItem(ByVal items As ToolStripItemCollection, ByVal itemText As String) As ToolStripItem
    For Each i As ToolStripItem In items
      If i.Text = itemText Then Return i
      Dim mi As ToolStripMenuItem = TryCast(i, ToolStripMenuItem)
      If mi IsNot Nothing Then
        Dim found As ToolStripItem = FindItem(mi.DropDownItems, itemText)
        If found IsNot Nothing Then Return found
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>Writes each persistent value into a chunk of its own through its Write, called late-bound.</summary>
  Private Sub Save(ByVal p As IGH_Param, ByVal file As String)
    Dim chunk As New GH_TextChunk(p.Name)
    For Each value As Object In p.PersistentData
      ' value is typed Object, so Write is bound at run time to whatever goo type the parameter
      ' holds, and each value gets its own child chunk named "Item".
      value.Write(chunk.CreateChunk("Item"))
    Next
    chunk.Save(file)
    Console.WriteLine("saved {0} to {1}", Count(chunk.Chunks.Count), file)
  End Sub

  ''' <summary>Replaces the persistent data with new values, each filled through its Read, called late-bound.</summary>
  Private Sub Load(ByVal n As Integer, ByVal p As IGH_Param, ByVal file As String)
    ' Loading replaces only the persistent data. Wired sources stay, and when a parameter has any,
    ' they still decide what it collects.
    Dim chunk As GH_TextChunk = GH_TextChunk.Load(file)
    p.ClearPersistentData()
    For Each c As GH_TextChunk In chunk.Chunks
      ' Each item is a fresh goo of the parameter's own type, created through its parameterless
      ' constructor and then filled by a late-bound Read of its chunk.
      Dim value As Object = Activator.CreateInstance(p.GooType)
      value.Read(c)
      p.AddPersistentValue(value)
    Next
    Console.WriteLine("loaded {0} from {1}", Count(chunk.Chunks.Count), file)
  End Sub

End Module
