' Stand-in for the node editor's SDK (Grasshopper.GUI and GH_IO.Serialization): window helpers, the
' hosted-control menu item, and the writer and reader that settings are saved through.

Namespace Grasshopper.GUI

  ''' <summary>The custom menu item that hosts a control.</summary>
  Public Class GH_MenuCustomControlCollection
    Public Control As Control
  End Class

  Public Class GH_WindowsFormUtil
    Public Shared Sub CenterFormOnCursor(ByVal form As Form, ByVal limitToScreen As Boolean)
      Throw New NotImplementedException()
    End Sub
  End Class

  Public Class GH_WindowsControlUtil
    Public Shared Sub FixTextRenderingDefault(ByVal controls As Control.ControlCollection)
      Throw New NotImplementedException()
    End Sub
  End Class

End Namespace

Namespace GH_IO.Serialization

  Public Interface GH_IWriter
    Sub SetBoolean(ByVal name As String, ByVal value As Boolean)
    Sub SetInt32(ByVal name As String, ByVal value As Integer)
    Sub SetDouble(ByVal name As String, ByVal value As Double)
  End Interface

  Public Interface GH_IReader
    Function GetBoolean(ByVal name As String) As Boolean
    Function GetInt32(ByVal name As String) As Integer
    Function GetDouble(ByVal name As String) As Double
  End Interface

End Namespace
