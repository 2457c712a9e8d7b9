' Dialog whose load handler applies Grasshopper's default text rendering to all of its controls.
Imports Grasshopper.GUI
Imports System

Namespace MeshUtil
Public Class RhMesherSettingsDialog

  Private Sub RhMesherSettingsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    GH_WindowsControlUtil.FixTextRenderingDefault(Controls)
  End Sub
End Class
End Namespace
