' Stand-in for the node editor's SDK (Grasshopper.GUI and GH_IO.Serialization): window helpers, the
' hosted-control menu item, and the writer and reader that settings are saved through.

Namespace Grasshopper.GUI

  ''' <summary>The custom menu item that hosts a control.</summary>
  Public Class GH_MenuCustomControlCollection
    Public Control As Control
  End Class

  Public Class GH_WindowsFormUtil
    ''' <summary>Places the form's centre at the cursor, kept inside the screen's working area when asked.</summary>
    Public Shared Sub CenterFormOnCursor(ByVal form As Form, ByVal limitToScreen As Boolean)
      Dim at As Point = Cursor.Position
      Dim bounds As New Rectangle(at.X - form.Width \ 2, at.Y - form.Height \ 2, form.Width, form.Height)
      If limitToScreen Then
        Dim area As Rectangle = Screen.FromPoint(at).WorkingArea
        bounds.X = Math.Max(area.Left, Math.Min(bounds.X, area.Right - bounds.Width))
        bounds.Y = Math.Max(area.Top, Math.Min(bounds.Y, area.Bottom - bounds.Height))
      End If
      form.StartPosition = FormStartPosition.Manual
      form.Location = bounds.Location
    End Sub
  End Class

  Public Class GH_WindowsControlUtil
    ''' <summary>Sets labels and buttons, at any depth, to the default (not the compatible) text rendering.</summary>
    Public Shared Sub FixTextRenderingDefault(ByVal controls As Control.ControlCollection)
      For Each c As Control In controls
        If TypeOf c Is ButtonBase Then CType(c, ButtonBase).UseCompatibleTextRendering = False
        If TypeOf c Is Label Then CType(c, Label).UseCompatibleTextRendering = False
        FixTextRenderingDefault(c.Controls)
      Next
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
    Function ItemExists(ByVal name As String) As Boolean
  End Interface

  ''' <summary>
  ''' A named chunk of typed values by key, with child chunks, written to and read from a text file:
  ''' one line "chunk NAME" opens a chunk, "end" closes it, and "TYPE KEY = VALUE" holds a value.
  ''' </summary>
  Public Class GH_TextChunk
    Implements GH_IWriter, GH_IReader

    Public ReadOnly Name As String
    Public ReadOnly Chunks As New List(Of GH_TextChunk)
    Private ReadOnly m_items As New List(Of KeyValuePair(Of String, Object))

    Public Sub New(ByVal name As String)
      Me.Name = name
    End Sub

    ''' <summary>Adds an empty child chunk and returns it.</summary>
    Public Function CreateChunk(ByVal name As String) As GH_TextChunk
      Dim c As New GH_TextChunk(name)
      Chunks.Add(c)
      Return c
    End Function

    Public Function ItemExists(ByVal key As String) As Boolean Implements GH_IReader.ItemExists
      Return m_items.Exists(Function(kv) kv.Key = key)
    End Function

    Private Sub SetItem(ByVal key As String, ByVal value As Object)
      m_items.RemoveAll(Function(kv) kv.Key = key)
      m_items.Add(New KeyValuePair(Of String, Object)(key, value))
    End Sub

    Private Function GetItem(Of T)(ByVal key As String) As T
      For Each kv As KeyValuePair(Of String, Object) In m_items
        If kv.Key = key AndAlso TypeOf kv.Value Is T Then Return CType(kv.Value, T)
      Next
      Throw New KeyNotFoundException(String.Format("Chunk {0} holds no {1} named {2}", Name, GetType(T).Name, key))
    End Function

    Public Sub SetBoolean(ByVal key As String, ByVal value As Boolean) Implements GH_IWriter.SetBoolean
      SetItem(key, value)
    End Sub
    Public Sub SetInt32(ByVal key As String, ByVal value As Integer) Implements GH_IWriter.SetInt32
      SetItem(key, value)
    End Sub
    Public Sub SetDouble(ByVal key As String, ByVal value As Double) Implements GH_IWriter.SetDouble
      SetItem(key, value)
    End Sub
    Public Function GetBoolean(ByVal key As String) As Boolean Implements GH_IReader.GetBoolean
      Return GetItem(Of Boolean)(key)
    End Function
    Public Function GetInt32(ByVal key As String) As Integer Implements GH_IReader.GetInt32
      Return GetItem(Of Integer)(key)
    End Function
    Public Function GetDouble(ByVal key As String) As Double Implements GH_IReader.GetDouble
      Return GetItem(Of Double)(key)
    End Function

    ''' <summary>Writes the chunk and its children to a text file.</summary>
    Public Sub Save(ByVal path As String)
      Dim lines As New List(Of String)
      AppendLines(lines, "")
      IO.File.WriteAllLines(path, lines.ToArray())
    End Sub

    Private Sub AppendLines(ByVal lines As List(Of String), ByVal indent As String)
      Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
      lines.Add(indent & "chunk " & Name)
      For Each kv As KeyValuePair(Of String, Object) In m_items
        Dim text As String
        If TypeOf kv.Value Is Double Then
          text = CDbl(kv.Value).ToString("R", inv)
        Else
          text = Convert.ToString(kv.Value, inv)
        End If
        lines.Add(String.Format("{0}  {1} {2} = {3}", indent, kv.Value.GetType().Name, kv.Key, text))
      Next
      For Each c As GH_TextChunk In Chunks
        c.AppendLines(lines, indent & "  ")
      Next
      lines.Add(indent & "end")
    End Sub

    ''' <summary>Reads a chunk written by Save.</summary>
    Public Shared Function Load(ByVal path As String) As GH_TextChunk
      Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
      Dim stack As New Stack(Of GH_TextChunk)
      Dim root As GH_TextChunk = Nothing
      For Each raw As String In IO.File.ReadAllLines(path)
        Dim line As String = raw.Trim()
        If line.Length = 0 Then Continue For
        If line.StartsWith("chunk ") Then
          Dim c As New GH_TextChunk(line.Substring(6))
          If stack.Count = 0 Then root = c Else stack.Peek().Chunks.Add(c)
          stack.Push(c)
        ElseIf line = "end" Then
          stack.Pop()
        Else
          Dim eq As Integer = line.IndexOf(" = ")
          Dim head As String() = line.Substring(0, eq).Split(" "c)
          Dim text As String = line.Substring(eq + 3)
          Dim value As Object
          Select Case head(0)
            Case "Boolean" : value = Boolean.Parse(text)
            Case "Int32" : value = Integer.Parse(text, inv)
            Case "Double" : value = Double.Parse(text, inv)
            Case Else : value = text
          End Select
          stack.Peek().SetItem(head(1), value)
        End If
      Next
      Return root
    End Function
  End Class

End Namespace
