Imports System.Windows.Forms
Imports GH_IO.Serialization
Imports SurfaceComponents.SurfaceComponents
Imports SurfaceComponents.MeshUtil

''' <summary>
''' The parameters edited through windows (run under Xvfb), and saving and loading their settings.
''' </summary>
Public Class SettingsTests

  ''' <summary>
  ''' Builds a fresh ContextMenuStrip on each call, lets the parameter fill it, and returns the
  ''' first top-level item whose text matches exactly; if none matches, it throws rather than
  ''' returning Nothing.
  ''' </summary>
  Private Shared Function MenuItem(ByVal p As IGH_Param, ByVal text As String) As ToolStripMenuItem
    Dim menu As New ContextMenuStrip()
    p.AppendMenuItems(menu)
    For Each item As ToolStripItem In menu.Items
      If item.Text = text Then Return CType(item, ToolStripMenuItem)
    Next
    Throw New InvalidOperationException("no menu item " & text)
  End Function

  ''' <summary>A key press in the control, as the window would deliver it.</summary>
  Private Shared Sub PressKey(ByVal c As Control, ByVal key As Keys)
    ' OnKeyDown is protected on Control, so it is fetched by reflection as a non-public instance
    ' method; invoking it on c runs c's own override.
    Dim onKeyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
    onKeyDown.Invoke(c, New Object() {New KeyEventArgs(key)})
  End Sub

  <Fact>
  Public Sub LoftOptionsMenu_EnterStores_EscapeRestores()
    Dim p As New Param_LoftOptions()
    p.AddPersistentData(New GH_LoftOptions())
    ' The "Loft options" item's first drop-down entry is expected to host the LoftOptionsUI
    ' control that edits the parameter's value.
    Dim host As ToolStripControlHost = CType(MenuItem(p, "Loft options").DropDownItems(0), ToolStripControlHost)
    Dim ui As LoftOptionsUI = CType(host.Control, LoftOptionsUI)
    ' The property grid edits this proxy, not the stored value; nothing reaches p's persistent
    ' data until a key press commits it.
    Dim proxy As GH_LoftOptions.GH_LoftOptionsProxy = CType(ui.propOptions.SelectedObject, GH_LoftOptions.GH_LoftOptionsProxy)
    proxy.Closed = True
    proxy.Method = GH_LoftOptions.GH_LoftOptionsProxy.ProxyFitting.Rebuild
    proxy.Rebuild = 20

    ' Enter commits the proxy's edits, so the stored value's text picks up the closed flag and the
    ' rebuild count of 20.
    PressKey(ui, Keys.Enter)
    Assert.Equal(" Closed Loft {Rebuild: 20}", p.PersistentData(0).ToString())

    ' Escape puts back the value the editor started from, the default loft, even though Enter
    ' already stored the edited one.
    PressKey(ui, Keys.Escape)
    Assert.Equal(" Loft", p.PersistentData(0).ToString())
  End Sub

  ''' <summary>Clicks the item and, once the modal dialog shows, edits its settings and closes it with the result.</summary>
  Private Shared Sub EditInDialog(ByVal p As Param_RhinoMeshSettings, ByVal result As DialogResult, ByVal edit As Action(Of RhMesherSettings.RhMesherSettings_Proxy))
    ' PerformClick below blocks inside the modal dialog's loop, so the edits must come from a
    ' Forms timer, whose Tick runs on the UI thread while that loop pumps messages.
    Dim timer As New Timer()
    timer.Interval = 50
    AddHandler timer.Tick, Sub()
                             For Each f As Form In Application.OpenForms
                               Dim dlg As RhMesherSettingsDialog = TryCast(f, RhMesherSettingsDialog)
                               If dlg Is Nothing OrElse Not dlg.Visible Then Continue For
                               ' The timer stops before editing, so edit runs once even if another
                               ' tick arrives before the dialog closes.
                               timer.Stop()
                               edit(CType(dlg.propSettings.SelectedObject, RhMesherSettings.RhMesherSettings_Proxy))
                               ' Setting DialogResult on a modal form closes it, which ends
                               ' ShowDialog and lets PerformClick return.
                               dlg.DialogResult = result
                               Return
                             Next
                           End Sub
    timer.Start()
    MenuItem(p, "Set Mesh Options").PerformClick()
    ' Runs only after the dialog has closed, because PerformClick does not return while the dialog
    ' is still open.
    timer.Dispose()
  End Sub

  <Fact>
  Public Sub MeshSettingsDialog_OkStores_CancelLeaves()
    Dim p As New Param_RhinoMeshSettings()
    Dim start As New RhMesherSettings()
    start.m_fAspectRatio = 7
    p.AddPersistentData(start)

    ' Changes only the grid maximum; the unedited aspect ratio of 7 must survive, so the dialog
    ' has to start from the stored settings.
    EditInDialog(p, DialogResult.OK, Sub(proxy) proxy.GridMaxCount = 500)
    Dim stored As RhMesherSettings = CType(p.PersistentData(0), RhMesherSettings)
    Assert.Equal(500, stored.m_iGridMaxCount)
    Assert.Equal(7.0, stored.m_fAspectRatio)

    EditInDialog(p, DialogResult.Cancel, Sub(proxy) proxy.GridMaxCount = 900)
    ' After Cancel, the stored object must be the very same instance and still hold 500, not the
    ' 900 set inside the dialog.
    Assert.Same(stored, p.PersistentData(0))
    Assert.Equal(500, stored.m_iGridMaxCount)
  End Sub

  <Fact>
  Public Sub SaveThenLoad_GivesTheSameValuesBack()
    Dim loft As New GH_LoftOptions()
    loft.ClosedLoft = True : loft.AdjustSeams = True : loft.RebuildCount = 33
    loft.RefitTolerance = 0.25 : loft.LoftFit = IArgsRhinoLoft.eLoftSimplify.Refit
    loft.LoftType = IArgsRhinoLoft.eLoftType.Uniform
    Dim mesh As New RhMesherSettings()
    mesh.m_bRefine = True : mesh.m_bJaggedSeams = False : mesh.m_bSimplePlanes = False
    mesh.m_iGridMinCount = 3 : mesh.m_iGridMaxCount = 40 : mesh.m_fTolerance = 0.5
    mesh.m_fRefineAngle = 0.1 : mesh.m_fMinTolerance = 0.05 : mesh.m_fRelativeTolerance = 0.7
    mesh.m_fMinEdgeLength = 0.1 : mesh.m_fMaxEdgeLength = 9 : mesh.m_fAspectRatio = 6

    ' Writes both settings to a real temporary file, reads them back, and deletes the file before
    ' any assertion can fail.
    Dim file As String = IO.Path.GetTempFileName()
    Dim chunk As New GH_TextChunk("Settings")
    loft.Write(chunk.CreateChunk("Loft"))
    mesh.Write(chunk.CreateChunk("Mesh"))
    chunk.Save(file)
    Dim back As GH_TextChunk = GH_TextChunk.Load(file)
    IO.File.Delete(file)
    Dim loft2 As New GH_LoftOptions()
    ' Child chunks are read back by position, so this relies on Loft being written first and Mesh
    ' second.
    loft2.Read(back.Chunks(0))
    Dim mesh2 As New RhMesherSettings()
    mesh2.Read(back.Chunks(1))

    Assert.Equal(loft.ToString(), loft2.ToString())
    Assert.Equal(New Object() {True, True, 33, 0.25}, New Object() {loft2.ClosedLoft, loft2.AdjustSeams, loft2.RebuildCount, loft2.RefitTolerance})
    ' Compares every public field of the mesh settings by reflection, so a field that Write or
    ' Read skips fails the test.
    For Each f As Reflection.FieldInfo In GetType(RhMesherSettings).GetFields()
      Assert.Equal(f.GetValue(mesh), f.GetValue(mesh2))
    Next
  End Sub

  <Fact>
  Public Sub Proxies_ClampTheirValues()
    Dim loft As New GH_LoftOptions()
    Dim lp As GH_LoftOptions.GH_LoftOptionsProxy = CType(loft.EmitProxy(), GH_LoftOptions.GH_LoftOptionsProxy)
    ' The proxy clamps rather than rejects: a rebuild count of 1 is raised to 2, 5000 is cut to
    ' 1000, and a negative refit tolerance becomes 1e-8.
    lp.Rebuild = 1
    Assert.Equal(2, loft.RebuildCount)
    lp.Rebuild = 5000
    Assert.Equal(1000, loft.RebuildCount)
    lp.Refit = -3
    Assert.Equal(0.00000001, loft.RefitTolerance)

    Dim mesh As New RhMesherSettings()
    Dim mp As RhMesherSettings.RhMesherSettings_Proxy = CType(mesh.EmitProxy(), RhMesherSettings.RhMesherSettings_Proxy)
    ' Mesh proxy clamps: an aspect ratio of 1 becomes 1.5, a grid minimum of 0 becomes 1, and a
    ' grid maximum of 3 becomes 16.
    mp.AspectRatio = 1
    mp.GridMinCount = 0
    mp.GridMaxCount = 3
    Assert.Equal(New Object() {1.5, 1, 16}, New Object() {mesh.m_fAspectRatio, mesh.m_iGridMinCount, mesh.m_iGridMaxCount})
    ' AngleTolerance is set in degrees but stored in radians: 200 degrees is capped at 180, stored
    ' as π, and 45 is stored as π/4 and reads back as 45.
    mp.AngleTolerance = 200
    Assert.Equal(Math.PI, mesh.m_fRefineAngle)
    mp.AngleTolerance = 45
    Assert.Equal(Math.PI / 4, mesh.m_fRefineAngle, 12)
    Assert.Equal(45.0, mp.AngleTolerance)
  End Sub

End Class
