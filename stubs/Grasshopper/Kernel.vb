' Stand-in for the node editor's SDK (Grasshopper.Kernel): document objects, components, persistent
' parameters and the data access a component solves through.

Imports RMA.Rhino
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI

Namespace Grasshopper.Kernel

  Public Enum GH_RuntimeMessageLevel
    Remark
    Warning
    [Error]
  End Enum

  Public Enum GH_Exposure
    primary
    secondary
    tertiary
    hidden
  End Enum

  Public Enum GH_ParamAccess
    item
    list
  End Enum

  Public Class GH_InstanceDescription
    Public Name As String
    Public NickName As String
    Public Description As String
    Public Category As String
    Public SubCategory As String

    Public Sub New(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal category As String, ByVal subcategory As String)
      Me.Name = name : Me.NickName = nickname : Me.Description = description
      Me.Category = category : Me.SubCategory = subcategory
    End Sub
  End Class

  Public Delegate Sub GH_MenuCustomControlKeyDown(ByVal sender As GH_MenuCustomControlCollection, ByVal e As KeyEventArgs)

  Public MustInherit Class GH_DocumentObject
    Public Description As GH_InstanceDescription

    Public Overridable ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overridable ReadOnly Property ComponentGuid() As Guid
      Get
        Return Guid.Empty
      End Get
    End Property

    Protected Overridable ReadOnly Property Internal_Icon_24x24() As Bitmap
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' The body is empty in this stub, so nothing is expired or solved again. In the editor,
    ''' expiring with recompute True also schedules a new solution.
    ''' </summary>
    Public Overridable Sub ExpireSolution(ByVal recompute As Boolean)
    End Sub

    ''' <summary>Adds a plain menu item that raises click when chosen.</summary>
    Public Shared Function Menu_AppendGenericMenuItem(ByVal menu As ToolStripDropDown, ByVal text As String, ByVal click As EventHandler, ByVal icon As Image, ByVal tag As Object, ByVal enabled As Boolean, ByVal checked As Boolean) As ToolStripMenuItem
      Dim item As New ToolStripMenuItem(text, icon, click)
      item.Tag = tag
      item.Enabled = enabled
      item.Checked = checked
      menu.Items.Add(item)
      Return item
    End Function

    ''' <summary>
    ''' Adds an item that hosts the control. A key pressed in the control raises keydown with a
    ''' collection whose Control is the hosted control. While the menu is open, Enter and Escape
    ''' pressed in any control inside it are first given to that control (so that an edit in progress
    ''' is committed or cancelled), then raise keydown, instead of working the menu.
    ''' </summary>
    Public Shared Function Menu_AppendGenericCustomItem(ByVal menu As ToolStripDropDown, ByVal control As Control, ByVal keydown As GH_MenuCustomControlKeyDown, ByVal enabled As Boolean, ByVal width As Integer, ByVal lockFocus As Boolean) As ToolStripItem
      If width > 0 Then control.Width = width
      control.MinimumSize = control.Size
      Dim host As New ToolStripControlHost(control)
      host.AutoSize = False
      host.Size = control.Size
      host.Enabled = enabled
      Dim sender As New GH_MenuCustomControlCollection()
      sender.Control = control
      AddHandler control.KeyDown, Sub(s As Object, e As KeyEventArgs) keydown(sender, e)
      Dim filter As New HostedKeyFilter(sender, keydown)
      AddHandler menu.Opened, Sub(s As Object, e As EventArgs) Application.AddMessageFilter(filter)
      AddHandler menu.Closed, Sub(s As Object, e As ToolStripDropDownClosedEventArgs) Application.RemoveMessageFilter(filter)
      menu.Items.Add(host)
      Return host
    End Function

    ''' <summary>Gives Enter and Escape pressed inside a hosted control to the focused control, then to the handler.</summary>
    Private Class HostedKeyFilter
      Implements IMessageFilter

      Private ReadOnly m_sender As GH_MenuCustomControlCollection
      Private ReadOnly m_keydown As GH_MenuCustomControlKeyDown

      Public Sub New(ByVal sender As GH_MenuCustomControlCollection, ByVal keydown As GH_MenuCustomControlKeyDown)
        m_sender = sender : m_keydown = keydown
      End Sub

      Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Const WM_KEYDOWN As Integer = &H100
        If m.Msg <> WM_KEYDOWN OrElse Not m_sender.Control.ContainsFocus Then Return False
        Dim key As Keys = CType(CInt(m.WParam.ToInt64() And Keys.KeyCode), Keys)
        If key <> Keys.Enter AndAlso key <> Keys.Escape Then Return False
        ' Enter is first given to the focused control as a dialog key (which commits an edit in
        ' progress), then raises the handler; Escape raises the handler first (before the menu can
        ' close), then reaches the focused control. The handler is raised through the hosted
        ' control's own KeyDown.
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim onKeyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", flags)
        Dim processDialogKey As Reflection.MethodInfo = GetType(Control).GetMethod("ProcessDialogKey", flags)
        Dim target As Control = Control.FromHandle(m.HWnd)
        If key = Keys.Enter AndAlso target IsNot Nothing Then processDialogKey.Invoke(target, New Object() {key})
        onKeyDown.Invoke(m_sender.Control, New Object() {New KeyEventArgs(key)})
        If key = Keys.Escape AndAlso target IsNot Nothing Then processDialogKey.Invoke(target, New Object() {key})
        Return True
      End Function
    End Class

  End Class

  ''' <summary>
  ''' A parameter: the data it holds during a solve (from its sources, else its persistent data),
  ''' its access, and how raw values become its goo.
  ''' </summary>
  Public Interface IGH_Param
    ReadOnly Property Name() As String
    ReadOnly Property NickName() As String
    Property [Optional]() As Boolean
    Property Hidden() As Boolean
    Property Access() As GH_ParamAccess
    ''' <summary>Outputs wired into this parameter; when there are any, their data replaces the persistent data.</summary>
    ReadOnly Property Sources() As List(Of IGH_Param)
    ReadOnly Property VolatileData() As List(Of IGH_Goo)
    ReadOnly Property VolatileDataCount() As Integer
    ''' <summary>The goo type this parameter holds.</summary>
    ReadOnly Property GooType() As Type
    ''' <summary>A copy of the list of persistent values.</summary>
    ReadOnly Property PersistentData() As List(Of IGH_Goo)
    ''' <summary>Casts a raw value or goo through the parameter's goo type and adds it to the persistent data.</summary>
    Function AddPersistentValue(ByVal value As Object) As Boolean
    Sub ClearPersistentData()
    ''' <summary>The value as this parameter's goo, or Nothing when it does not convert.</summary>
    Function CastToGoo(ByVal value As Object) As IGH_Goo
    ''' <summary>Fills the volatile data from the sources, else from the persistent data; returns the number of items that did not convert.</summary>
    Function CollectData() As Integer
    ''' <summary>Fills the menu as the editor builds the parameter's context menu.</summary>
    Sub AppendMenuItems(ByVal menu As ToolStripDropDown)
  End Interface

  Public Class GH_PersistentParam(Of T As IGH_Goo)
    Inherits GH_DocumentObject
    Implements IGH_Param

    Protected m_PersistentData As New List(Of T)
    Private m_optional As Boolean
    Private m_hidden As Boolean
    Private m_access As GH_ParamAccess = GH_ParamAccess.item
    Private ReadOnly m_sources As New List(Of IGH_Param)
    Private ReadOnly m_volatile As New List(Of IGH_Goo)

    Public Sub New(ByVal description As GH_InstanceDescription, ByVal hidden As Boolean)
      Me.Description = description
      m_hidden = hidden
    End Sub

    Public ReadOnly Property Name() As String Implements IGH_Param.Name
      Get
        Return Description.Name
      End Get
    End Property

    Public ReadOnly Property NickName() As String Implements IGH_Param.NickName
      Get
        Return Description.NickName
      End Get
    End Property

    Public Property [Optional]() As Boolean Implements IGH_Param.Optional
      Get
        Return m_optional
      End Get
      Set(ByVal value As Boolean)
        m_optional = value
      End Set
    End Property

    Public Property Hidden() As Boolean Implements IGH_Param.Hidden
      Get
        Return m_hidden
      End Get
      Set(ByVal value As Boolean)
        m_hidden = value
      End Set
    End Property

    Public Property Access() As GH_ParamAccess Implements IGH_Param.Access
      Get
        Return m_access
      End Get
      Set(ByVal value As GH_ParamAccess)
        m_access = value
      End Set
    End Property

    Public ReadOnly Property Sources() As List(Of IGH_Param) Implements IGH_Param.Sources
      Get
        Return m_sources
      End Get
    End Property

    Public ReadOnly Property VolatileData() As List(Of IGH_Goo) Implements IGH_Param.VolatileData
      Get
        Return m_volatile
      End Get
    End Property

    Public ReadOnly Property VolatileDataCount() As Integer Implements IGH_Param.VolatileDataCount
      Get
        Return m_volatile.Count
      End Get
    End Property

    Public ReadOnly Property GooType() As Type Implements IGH_Param.GooType
      Get
        Return GetType(T)
      End Get
    End Property

    Public ReadOnly Property PersistentData() As List(Of IGH_Goo) Implements IGH_Param.PersistentData
      Get
        Dim r As New List(Of IGH_Goo)
        For Each v As T In m_PersistentData
          r.Add(v)
        Next
        Return r
      End Get
    End Property

    Public Sub AddPersistentData(ByVal value As T)
      m_PersistentData.Add(value)
    End Sub

    Public Function AddPersistentValue(ByVal value As Object) As Boolean Implements IGH_Param.AddPersistentValue
      Dim goo As IGH_Goo = CastToGoo(value)
      If goo Is Nothing Then Return False
      m_PersistentData.Add(CType(goo, T))
      Return True
    End Function

    Public Sub ClearPersistentData() Implements IGH_Param.ClearPersistentData
      m_PersistentData.Clear()
    End Sub

    Public Function CastToGoo(ByVal value As Object) As IGH_Goo Implements IGH_Param.CastToGoo
      If value Is Nothing Then Return Nothing
      Dim gt As Type = GetType(T)
      If gt.IsInstanceOfType(value) Then Return CType(value, IGH_Goo)
      If gt.IsInterface OrElse gt.IsAbstract Then
        Dim g As IGH_Goo = GH_GooConvert.GeometryGoo(value)
        If g IsNot Nothing AndAlso gt.IsInstanceOfType(g) Then Return g
        Return Nothing
      End If
      If gt.GetConstructor(Type.EmptyTypes) Is Nothing Then Return Nothing
      Dim goo As IGH_Goo = CType(Activator.CreateInstance(gt), IGH_Goo)
      If goo.CastFrom(value) Then Return goo
      Return Nothing
    End Function

    Public Function CollectData() As Integer Implements IGH_Param.CollectData
      Dim failed As Integer = 0
      m_volatile.Clear()
      If m_sources.Count > 0 Then
        For Each source As IGH_Param In m_sources
          For Each item As IGH_Goo In source.VolatileData
            Dim goo As IGH_Goo = CastToGoo(item)
            If goo Is Nothing Then failed += 1 Else m_volatile.Add(goo)
          Next
        Next
      Else
        For Each v As T In m_PersistentData
          m_volatile.Add(v)
        Next
      End If
      Return failed
    End Function

    ''' <summary>
    ''' In this stub the prompt returns cancel without asking anything, so "Set one" leaves the data
    ''' unchanged unless a parameter overrides it. In the editor, the prompt asks the user for a
    ''' value.
    ''' </summary>
    Protected Overridable Function Prompt_Singular(ByRef value As T) As IRhinoCommand.result
      Return IRhinoCommand.result.cancel
    End Function

    ''' <summary>
    ''' Like Prompt_Singular, this returns cancel without prompting, so "Set multiple" changes
    ''' nothing unless a parameter overrides it.
    ''' </summary>
    Protected Overridable Function Prompt_Plural(ByVal values As List(Of T)) As IRhinoCommand.result
      Return IRhinoCommand.result.cancel
    End Function

    Protected Function Prompt_ManageCollection(ByVal values As List(Of T)) As IRhinoCommand.result
      Return IRhinoCommand.result.cancel
    End Function

    Protected Overridable Function Menu_CustomSingleValueItem() As ToolStripMenuItem
      Return Nothing
    End Function

    ''' <summary>
    ''' Fills the menu as the editor builds the parameter's context menu: the item that sets one
    ''' value, the item that sets several, and the parameter's own single-value item, if any.
    ''' </summary>
    Public Sub AppendMenuItems(ByVal menu As ToolStripDropDown) Implements IGH_Param.AppendMenuItems
      Menu_AppendPromptOne(menu)
      Menu_AppendPromptMore(menu)
      Dim custom As ToolStripMenuItem = Menu_CustomSingleValueItem()
      If custom IsNot Nothing Then menu.Items.Add(custom)
    End Sub

    ''' <summary>An item that prompts for one value (starting from the single stored one) and stores it on success.</summary>
    Protected Overridable Sub Menu_AppendPromptOne(ByVal menu As ToolStripDropDown)
      Menu_AppendGenericMenuItem(menu, "Set one " & Name, AddressOf Menu_PromptOneClicked, Nothing, Nothing, True, False)
    End Sub

    ''' <summary>An item that prompts for several values and stores them on success.</summary>
    Protected Overridable Sub Menu_AppendPromptMore(ByVal menu As ToolStripDropDown)
      Menu_AppendGenericMenuItem(menu, "Set multiple " & Name, AddressOf Menu_PromptMoreClicked, Nothing, Nothing, True, False)
    End Sub

    Private Sub Menu_PromptOneClicked(ByVal sender As Object, ByVal e As EventArgs)
      Dim value As T = Nothing
      If m_PersistentData.Count = 1 Then value = m_PersistentData(0)
      If Prompt_Singular(value) = IRhinoCommand.result.success Then
        m_PersistentData.Clear()
        If value IsNot Nothing Then m_PersistentData.Add(value)
        ExpireSolution(True)
      End If
    End Sub

    Private Sub Menu_PromptMoreClicked(ByVal sender As Object, ByVal e As EventArgs)
      Dim values As New List(Of T)(m_PersistentData)
      If Prompt_Plural(values) = IRhinoCommand.result.success Then
        m_PersistentData.Clear()
        m_PersistentData.AddRange(values)
        ExpireSolution(True)
      End If
    End Sub
  End Class

  Public Interface IGH_DataAccess
    Function GetData(Of T)(ByVal index As Integer, ByRef destination As T) As Boolean
    Function GetDataList(Of T)(ByVal index As Integer, ByVal list As List(Of T)) As Boolean
    Function SetData(ByVal index As Integer, ByVal data As Object) As Boolean
    Function SetDataList(ByVal index As Integer, ByVal data As System.Collections.IEnumerable) As Boolean
  End Interface

  Public Class GH_ComponentParamServer
    Public ReadOnly Input As New List(Of IGH_Param)
    Public ReadOnly Output As New List(Of IGH_Param)
  End Class

  Public MustInherit Class GH_Component
    Inherits GH_DocumentObject

    Private m_params As GH_ComponentParamServer
    Private ReadOnly m_messages As New List(Of KeyValuePair(Of GH_RuntimeMessageLevel, String))

    Public Sub New(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal category As String, ByVal subcategory As String)
      Me.Description = New GH_InstanceDescription(name, nickname, description, category, subcategory)
    End Sub

    ''' <summary>The inputs and outputs, registered on first use.</summary>
    Public ReadOnly Property Params() As GH_ComponentParamServer
      Get
        If m_params Is Nothing Then
          m_params = New GH_ComponentParamServer()
          RegisterInputParams(New GH_InputParamManager(Me))
          RegisterOutputParams(New GH_OutputParamManager(Me))
        End If
        Return m_params
      End Get
    End Property

    Protected MustOverride Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    Protected MustOverride Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    Protected MustOverride Sub SolveInstance(ByVal DA As IGH_DataAccess)

    ''' <summary>Keeps the message with its level; the same message at the same level is kept once.</summary>
    Public Sub AddRuntimeMessage(ByVal level As GH_RuntimeMessageLevel, ByVal text As String)
      Dim m As New KeyValuePair(Of GH_RuntimeMessageLevel, String)(level, text)
      If Not m_messages.Contains(m) Then m_messages.Add(m)
    End Sub

    ''' <summary>The messages added at the level during the last solve.</summary>
    Public Function RuntimeMessages(ByVal level As GH_RuntimeMessageLevel) As List(Of String)
      Dim r As New List(Of String)
      For Each m As KeyValuePair(Of GH_RuntimeMessageLevel, String) In m_messages
        If m.Key = level Then r.Add(m.Value)
      Next
      Return r
    End Function

    ''' <summary>
    ''' Solves as the editor does: each input collects its data; SolveInstance runs once per
    ''' iteration (the longest item-access input; shorter ones repeat their last item, and empty ones
    ''' give nothing; list-access inputs whole); what SetData and SetDataList wrote becomes the
    ''' outputs' volatile data. An exception becomes an error message.
    ''' </summary>
    Public Sub Solve()
      m_messages.Clear()
      For Each p As IGH_Param In Params.Output
        p.VolatileData.Clear()
      Next
      For Each p As IGH_Param In Params.Input
        Dim failed As Integer = p.CollectData()
        If failed > 0 Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("{0} item(s) of input {1} could not be converted to {2}", failed, p.Name, p.GooType.Name))
      Next
      Dim count As Integer = 1
      For Each p As IGH_Param In Params.Input
        If p.Access = GH_ParamAccess.item Then count = Math.Max(count, p.VolatileDataCount)
      Next
      For i As Integer = 0 To count - 1
        Try
          SolveInstance(New GH_DataAccess(Me, i))
        Catch ex As Exception
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("Solution exception: {0}: {1}", ex.GetType().Name, ex.Message))
        End Try
      Next
    End Sub

    Public Shared Function DocumentTolerance() As Double
      Return RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance()
    End Function

    ''' <summary>One iteration's access to the inputs and outputs.</summary>
    Private Class GH_DataAccess
      Implements IGH_DataAccess

      Private ReadOnly m_owner As GH_Component
      Private ReadOnly m_iteration As Integer
      Private ReadOnly m_items As New Dictionary(Of Integer, Integer)

      Public Sub New(ByVal owner As GH_Component, ByVal iteration As Integer)
        m_owner = owner : m_iteration = iteration
      End Sub

      Public Function GetData(Of T)(ByVal index As Integer, ByRef destination As T) As Boolean Implements IGH_DataAccess.GetData
        If index < 0 OrElse index >= m_owner.Params.Input.Count Then Return False
        Dim p As IGH_Param = m_owner.Params.Input(index)
        If p.VolatileDataCount = 0 Then Return False
        Dim result As Object = Nothing
        If Not GH_GooConvert.TryConvert(p.VolatileData(Math.Min(m_iteration, p.VolatileDataCount - 1)), GetType(T), result) Then Return False
        destination = CType(result, T)
        Return True
      End Function

      Public Function GetDataList(Of T)(ByVal index As Integer, ByVal list As List(Of T)) As Boolean Implements IGH_DataAccess.GetDataList
        If index < 0 OrElse index >= m_owner.Params.Input.Count Then Return False
        Dim p As IGH_Param = m_owner.Params.Input(index)
        If p.VolatileDataCount = 0 Then Return False
        For Each goo As IGH_Goo In p.VolatileData
          Dim result As Object = Nothing
          If GH_GooConvert.TryConvert(goo, GetType(T), result) Then list.Add(CType(result, T))
        Next
        Return True
      End Function

      Public Function SetData(ByVal index As Integer, ByVal data As Object) As Boolean Implements IGH_DataAccess.SetData
        Dim goo As IGH_Goo = ToGoo(index, data)
        If goo Is Nothing Then Return False
        Dim items As List(Of IGH_Goo) = m_owner.Params.Output(index).VolatileData
        ' One item an output an iteration: a second call in the same iteration replaces the first.
        If m_items.ContainsKey(index) Then
          items(m_items(index)) = goo
        Else
          m_items(index) = items.Count
          items.Add(goo)
        End If
        Return True
      End Function

      Public Function SetDataList(ByVal index As Integer, ByVal data As System.Collections.IEnumerable) As Boolean Implements IGH_DataAccess.SetDataList
        If data Is Nothing Then Return False
        For Each item As Object In data
          Dim goo As IGH_Goo = ToGoo(index, item)
          If goo IsNot Nothing Then m_owner.Params.Output(index).VolatileData.Add(goo)
        Next
        Return True
      End Function

      ''' <summary>The value as the output's goo, or Nothing (with a warning where its type doesn't fit).</summary>
      Private Function ToGoo(ByVal index As Integer, ByVal data As Object) As IGH_Goo
        If index < 0 OrElse index >= m_owner.Params.Output.Count OrElse data Is Nothing Then Return Nothing
        Dim p As IGH_Param = m_owner.Params.Output(index)
        Dim goo As IGH_Goo = p.CastToGoo(data)
        If goo Is Nothing Then m_owner.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, String.Format("Output {0} could not take a value of type {1}", p.Name, data.GetType().Name))
        Return goo
      End Function
    End Class

    ''' <summary>Registers the parameters of one side of a component.</summary>
    Public MustInherit Class GH_ParamManager
      Protected ReadOnly m_owner As GH_Component
      Protected ReadOnly m_params As List(Of IGH_Param)

      Protected Sub New(ByVal owner As GH_Component, ByVal params As List(Of IGH_Param))
        m_owner = owner : m_params = params
      End Sub

      Default Public ReadOnly Property Item(ByVal index As Integer) As IGH_Param
        Get
          Return m_params(index)
        End Get
      End Property
      Public Function Param(ByVal index As Integer) As IGH_Param
        Return m_params(index)
      End Function

      ''' <summary>Names the parameter, sets its access, stores the default as persistent data and adds it.</summary>
      Private Sub Add(ByVal p As IGH_Param, ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal list As Boolean, Optional ByVal [default] As Object = Nothing)
        Dim obj As GH_DocumentObject = CType(p, GH_DocumentObject)
        Dim old As GH_InstanceDescription = obj.Description
        obj.Description = New GH_InstanceDescription(name, nickname, description, old.Category, old.SubCategory)
        p.Access = If(list, GH_ParamAccess.list, GH_ParamAccess.item)
        If [default] IsNot Nothing Then p.AddPersistentValue([default])
        m_params.Add(p)
      End Sub

      Public Sub RegisterParam(ByVal p As IGH_Param, ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(p, name, nickname, description, list)
      End Sub

      Public Sub Register_CurveParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Curve(), name, nickname, description, list)
      End Sub
      Public Sub Register_SurfaceParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Surface(), name, nickname, description, list)
      End Sub
      Public Sub Register_BRepParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Brep(), name, nickname, description, list)
      End Sub
      Public Sub Register_PointParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Point(), name, nickname, description, list)
      End Sub
      Public Sub Register_VectorParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Vector(), name, nickname, description, list)
      End Sub
      Public Sub Register_LineParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Line(), name, nickname, description, list)
      End Sub
      Public Sub Register_BoxParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Box(), name, nickname, description, list)
      End Sub
      Public Sub Register_GeometryParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Geometry(), name, nickname, description, list)
      End Sub
      Public Sub Register_2DIntervalParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Interval2D(), name, nickname, description, list)
      End Sub
      Public Sub Register_PlaneParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Plane(), name, nickname, description, list)
      End Sub
      Public Sub Register_PlaneParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As OnPlane, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Plane(), name, nickname, description, list, [default])
      End Sub
      Public Sub Register_IntervalParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Interval(), name, nickname, description, list)
      End Sub
      Public Sub Register_IntervalParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As OnInterval, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Interval(), name, nickname, description, list, [default])
      End Sub
      Public Sub Register_DoubleParam(ByVal name As String, ByVal nickname As String, ByVal description As String)
        Add(New Parameters.Param_Number(), name, nickname, description, False)
      End Sub
      Public Sub Register_DoubleParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As Double, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Number(), name, nickname, description, list, [default])
      End Sub
      Public Sub Register_IntegerParam(ByVal name As String, ByVal nickname As String, ByVal description As String)
        Add(New Parameters.Param_Integer(), name, nickname, description, False)
      End Sub
      Public Sub Register_IntegerParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As Integer, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Integer(), name, nickname, description, list, [default])
      End Sub
      Public Sub Register_BooleanParam(ByVal name As String, ByVal nickname As String, ByVal description As String)
        Add(New Parameters.Param_Boolean(), name, nickname, description, False)
      End Sub
      Public Sub Register_BooleanParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As Boolean, Optional ByVal list As Boolean = False)
        Add(New Parameters.Param_Boolean(), name, nickname, description, list, [default])
      End Sub
    End Class

    Public Class GH_InputParamManager
      Inherits GH_ParamManager
      Public Sub New(ByVal owner As GH_Component)
        MyBase.New(owner, owner.Params.Input)
      End Sub
    End Class

    Public Class GH_OutputParamManager
      Inherits GH_ParamManager
      Public Sub New(ByVal owner As GH_Component)
        MyBase.New(owner, owner.Params.Output)
      End Sub
    End Class
  End Class

  Public Class GH_Format
    Public Shared Function RhinoUnitSymbol() As String
      Return RhUtil.RhinoApp().ActiveDoc().UnitSymbol()
    End Function
  End Class

End Namespace
