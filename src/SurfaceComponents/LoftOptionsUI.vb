Imports System.Windows.Forms

Namespace SurfaceComponents
  ''' <summary>
  ''' Editor for one set of loft options, hosted in the Loft Options parameter's menu. It edits a
  ''' copy through the options' property grid proxy, so the given options are never changed.
  ''' </summary>
  Public Class LoftOptionsUI
    Inherits UserControl

    Public WithEvents propOptions As PropertyGrid
    Private m_args As GH_LoftOptions

    Public Sub New()
      Me.propOptions = New PropertyGrid()
      Me.propOptions.Dock = DockStyle.Fill
      Me.propOptions.ToolbarVisible = False
      Me.propOptions.HelpVisible = False
      Me.Controls.Add(Me.propOptions)
      Me.Size = New Size(150, 180)
      Me.SetArgs(New GH_LoftOptions())
    End Sub

    Public Sub SetArgs(args As GH_LoftOptions)
      Me.m_args = args.DuplicateLoftOptions()
      Me.propOptions.SelectedObject = Me.m_args.EmitProxy()
    End Sub

    Public Function GetArgs() As GH_LoftOptions
      Return Me.m_args.DuplicateLoftOptions()
    End Function
  End Class
End Namespace
