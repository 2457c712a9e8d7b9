' Wraps the settings for a Rhino surface loft as a Grasshopper data value and exposes them in
' three ways: typed properties that clamp input, a property-grid proxy that edits the owning
' instance's fields directly, and ApplyArguments, which copies them into an MArgsRhinoLoft before
' a loft is run. Write and Read store all seven fields under fixed keys. Param_LoftOptions holds
' these values as persistent data. Its context menu shows a LoftOptionsUI editor and snapshots the
' current data first. Enter commits the editor's options, Escape restores the snapshot, and the
' snapshot is cleared when the drop-down closes.
Imports System.ComponentModel

Imports Grasshopper
Imports Grasshopper.GUI
Imports Grasshopper.Kernel.Types

Imports RMA
Imports RMA.Rhino

Imports GH_IO.Serialization

Namespace SurfaceComponents
  ''' <summary>
  ''' Fields are Protected so the nested proxy can read and write them through its owner reference
  ''' without going through the clamping properties.
  ''' </summary>
  Public Class GH_LoftOptions : Inherits Kernel.Types.GH_Goo
    Protected m_closed As Boolean
    Protected m_adjust As Boolean
    Protected m_rebuild As Integer
    Protected m_refit As Double
    Protected m_type As IArgsRhinoLoft.eLoftType
    Protected m_ends As IArgsRhinoLoft.eLoftEnds
    Protected m_simp As IArgsRhinoLoft.eLoftSimplify

    ''' <summary>
    ''' Defaults are an open loft, no seam adjustment, a normal loft type, no simplification, 10
    ''' rebuild points and a refit tolerance of 0.01.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me.m_closed = False
      Me.m_adjust = False
      Me.m_rebuild = 10
      Me.m_refit = 0.01
      Me.m_type = IArgsRhinoLoft.eLoftType.Normal
      Me.m_ends = CType(3, IArgsRhinoLoft.eLoftEnds)
      Me.m_simp = IArgsRhinoLoft.eLoftSimplify.None
    End Sub
    ''' <summary>
    ''' Delegates to Set. A Nothing argument leaves every field at its type's zero value rather than
    ''' the defaults of the parameterless constructor.
    ''' </summary>
    Public Sub New(iargs As GH_LoftOptions)
      Me.Set(iargs)
    End Sub
    ''' <summary>
    ''' Copies field by field. All fields are value types, so the two instances stay independent
    ''' afterwards. A Nothing source is ignored.
    ''' </summary>
    Public Sub [Set](in_ As GH_LoftOptions)
      If (in_ Is Nothing) Then Return
      Me.m_closed = in_.m_closed
      Me.m_adjust = in_.m_adjust
      Me.m_rebuild = in_.m_rebuild
      Me.m_refit = in_.m_refit
      Me.m_type = in_.m_type
      Me.m_ends = in_.m_ends
      Me.m_simp = in_.m_simp
    End Sub

    Public Overrides Function Duplicate() As IGH_Goo
      Return DuplicateLoftOptions()
    End Function
    Public Function DuplicateLoftOptions() As GH_LoftOptions
      Return New GH_LoftOptions(Me)
    End Function

    ''' <summary>
    ''' Builds text such as " Tight Closed Loft {Rebuild: 10}". A Normal loft type adds no word, so
    ''' the defaults give " Loft" with a leading space. The doubled braces in the format strings
    ''' produce literal braces.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim fitting As String = String.Empty
      Select Case Me.m_simp
        ' Refit shows the tolerance followed by the current Rhino unit symbol. Rebuild shows only
        ' the point count.
        Case IArgsRhinoLoft.eLoftSimplify.Refit : fitting = String.Format(" {{Refit: {0}{1}}}", Me.m_refit, Kernel.GH_Format.RhinoUnitSymbol())
        Case IArgsRhinoLoft.eLoftSimplify.Rebuild : fitting = String.Format(" {{Rebuild: {0}}}", Me.m_rebuild)
      End Select
      Dim loft_type As String = String.Empty
      Select Case Me.m_type
        Case IArgsRhinoLoft.eLoftType.Loose : loft_type = " Loose"
        Case IArgsRhinoLoft.eLoftType.Tight : loft_type = " Tight"
        Case IArgsRhinoLoft.eLoftType.Uniform : loft_type = " Uniform"
        Case IArgsRhinoLoft.eLoftType.Developable : loft_type = " Developable"
        Case IArgsRhinoLoft.eLoftType.Straight : loft_type = " Straight"
      End Select
      Dim closed As String = String.Empty
      If (Me.m_closed = True) Then closed = " Closed"
      Return String.Format("{0}{1} Loft{2}", loft_type, closed, fitting)
    End Function

    ''' <summary>
    ''' Only the setting of the active fitting method is checked, so a bad rebuild count is ignored
    ''' while refitting and the reverse. Read assigns fields without clamping, so loaded values can
    ''' fail here even though the setters cannot produce them.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        If (Me.m_simp = IArgsRhinoLoft.eLoftSimplify.Rebuild) Then
          If (Me.m_rebuild <= 1) Then Return False
        End If
        If (Me.m_simp = IArgsRhinoLoft.eLoftSimplify.Refit) Then
          If (Me.m_refit < 0.0) Then Return False
        End If
        Return True
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "Rhino Surface Loft Options"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Loft Options"
      End Get
    End Property

    ''' <summary>
    ''' Passes the closed flag, both fitting values and the enums as integers. The seam-adjust flag
    ''' is not applied here.
    ''' </summary>
    Public Sub ApplyArguments(args As MArgsRhinoLoft)
      args.SetClosed(Me.m_closed)
      args.SetRefitTolerance(Me.m_refit)
      args.SetRebuildPointCount(Me.m_rebuild)
      args.SetSimplifyMethod(CInt(Me.m_simp))
      args.SetLoftType(CInt(Me.m_type))
      ' This overrides the simplify method set two lines earlier, so it must stay after that call.
      ' A Refit with a tolerance of 0 or less, as when read from a file, is sent as method 0
      ' instead.
      If (Me.m_simp = IArgsRhinoLoft.eLoftSimplify.Refit And Me.m_refit <= 0.0) Then
        args.SetSimplifyMethod(0)
      End If
    End Sub

    Public Property AdjustSeams() As Boolean
      Get
        Return Me.m_adjust
      End Get
      Set(value As Boolean)
        Me.m_adjust = value
      End Set
    End Property
    Public Property ClosedLoft() As Boolean
      Get
        Return Me.m_closed
      End Get
      Set(value As Boolean)
        Me.m_closed = value
      End Set
    End Property
    Public Property RebuildCount() As Integer
      Get
        Return Me.m_rebuild
      End Get
      Set(value As Integer)
        ' Clamps to 2..1000, so 1 becomes 2 and 5000 becomes 1000. This matches IsValid, which
        ' rejects counts of 1 or less.
        value = Math.Max(value, 2)
        value = Math.Min(value, 1000)
        Me.m_rebuild = value
      End Set
    End Property
    Public Property RefitTolerance() As Double
      Get
        Return Me.m_refit
      End Get
      Set(value As Double)
        ' Floors the tolerance at 1e-8, so the setter never stores zero or a negative value. There
        ' is no upper bound.
        value = Math.Max(value, 0.00000001)
        Me.m_refit = value
      End Set
    End Property
    Public Property LoftType() As IArgsRhinoLoft.eLoftType
      Get
        Return Me.m_type
      End Get
      Set(value As IArgsRhinoLoft.eLoftType)
        Me.m_type = value
      End Set
    End Property
    Public Property LoftFit() As IArgsRhinoLoft.eLoftSimplify
      Get
        Return Me.m_simp
      End Get
      Set(value As IArgsRhinoLoft.eLoftSimplify)
        Me.m_simp = value
      End Set
    End Property

    ''' <summary>
    ''' The proxy wraps this instance itself, so edits made in a property grid change this object in
    ''' place.
    ''' </summary>
    Public Overrides Function EmitProxy() As Kernel.Types.IGH_GooProxy
      Return New GH_LoftOptionsProxy(Me)
    End Function

    ''' <summary>
    ''' The keys here must match those used in Read. Enums are stored as their integer values.
    ''' </summary>
    Public Overrides Function Write(writer As GH_IWriter) As Boolean
      Call writer.SetBoolean("Adjust", Me.m_adjust)
      Call writer.SetBoolean("Closed", Me.m_closed)
      Call writer.SetInt32("Rebuild", Me.m_rebuild)
      Call writer.SetDouble("Refit", Me.m_refit)
      Call writer.SetInt32("LoftType", CType(Me.m_type, Integer))
      Call writer.SetInt32("LoftEnds", CType(Me.m_ends, Integer))
      Call writer.SetInt32("LoftSimp", CType(Me.m_simp, Integer))
      Return True
    End Function
    ''' <summary>
    ''' Enum integers are cast without a range check, and the rebuild and refit values bypass the
    ''' property clamps.
    ''' </summary>
    Public Overrides Function Read(reader As GH_IReader) As Boolean
      Me.m_adjust = reader.GetBoolean("Adjust")
      Me.m_closed = reader.GetBoolean("Closed")
      Me.m_rebuild = reader.GetInt32("Rebuild")
      Me.m_refit = reader.GetDouble("Refit")
      Me.m_type = CType(reader.GetInt32("LoftType"), IArgsRhinoLoft.eLoftType)
      Me.m_ends = CType(reader.GetInt32("LoftEnds"), IArgsRhinoLoft.eLoftEnds)
      Me.m_simp = CType(reader.GetInt32("LoftSimp"), IArgsRhinoLoft.eLoftSimplify)
      Return True
    End Function

    Public Class GH_LoftOptionsProxy : Inherits GH_GooProxy(Of GH_LoftOptions)
      ''' <summary>
      ''' The names mirror the loft-type members. Conversion below is done case by case, not by
      ''' integer value, so the order of this enum does not need to match.
      ''' </summary>
      Public Enum ProxyType
        Normal
        Loose
        Tight
        Uniform
        Straight
        Developable
      End Enum
      Public Enum ProxyFitting
        None
        Rebuild
        Refit
      End Enum

      Public Sub New(nOwner As GH_LoftOptions)
        MyBase.New(nOwner)
      End Sub

      <Category("Properties"), Description("If True, the loft will be closed")> _
      Public Property Closed() As Boolean
        Get
          Return Me.m_owner.m_closed
        End Get
        Set(value As Boolean)
          Me.m_owner.m_closed = value
        End Set
      End Property
      <Category("Properties"), Description("If True, closed input curves will be adjusted so their seams match up")> _
      Public Property Adjust() As Boolean
        Get
          Return Me.m_owner.m_adjust
        End Get
        Set(value As Boolean)
          Me.m_owner.m_adjust = value
        End Set
      End Property

      <Category("Properties"), Description("Specifies the type of loft")> _
        Public Property Type() As ProxyType
        Get
          ' Any loft type not listed falls through to return the enum's zero member, Normal.
          Select Case Me.m_owner.m_type
            Case IArgsRhinoLoft.eLoftType.Normal : Return ProxyType.Normal
            Case IArgsRhinoLoft.eLoftType.Loose : Return ProxyType.Loose
            Case IArgsRhinoLoft.eLoftType.Tight : Return ProxyType.Tight
            Case IArgsRhinoLoft.eLoftType.Uniform : Return ProxyType.Uniform
            Case IArgsRhinoLoft.eLoftType.Straight : Return ProxyType.Straight
            Case IArgsRhinoLoft.eLoftType.Developable : Return ProxyType.Developable
          End Select
          Return CType(Nothing, ProxyType)
        End Get
        Set(value As ProxyType)
          Select Case value
            Case ProxyType.Developable : Me.m_owner.m_type = IArgsRhinoLoft.eLoftType.Developable
            Case ProxyType.Loose : Me.m_owner.m_type = IArgsRhinoLoft.eLoftType.Loose
            Case ProxyType.Normal : Me.m_owner.m_type = IArgsRhinoLoft.eLoftType.Normal
            Case ProxyType.Straight : Me.m_owner.m_type = IArgsRhinoLoft.eLoftType.Straight
            Case ProxyType.Tight : Me.m_owner.m_type = IArgsRhinoLoft.eLoftType.Tight
            Case ProxyType.Uniform : Me.m_owner.m_type = IArgsRhinoLoft.eLoftType.Uniform
          End Select
        End Set
      End Property
      <Category("Fitting"), Description("Specifies the fitting algorithm to use on the lofted surfaces")> _
        Public Property Method() As ProxyFitting
        Get
          ' An unlisted simplify value falls through and is reported as None, the zero member.
          Select Case Me.m_owner.m_simp
            Case IArgsRhinoLoft.eLoftSimplify.None : Return ProxyFitting.None
            Case IArgsRhinoLoft.eLoftSimplify.Rebuild : Return ProxyFitting.Rebuild
            Case IArgsRhinoLoft.eLoftSimplify.Refit : Return ProxyFitting.Refit
          End Select
          Return CType(Nothing, ProxyFitting)
        End Get
        Set(value As ProxyFitting)
          Select Case value
            Case ProxyFitting.None : Me.m_owner.m_simp = IArgsRhinoLoft.eLoftSimplify.None
            Case ProxyFitting.Rebuild : Me.m_owner.m_simp = IArgsRhinoLoft.eLoftSimplify.Rebuild
            Case ProxyFitting.Refit : Me.m_owner.m_simp = IArgsRhinoLoft.eLoftSimplify.Refit
          End Select
        End Set
      End Property

      <Category("Fitting"), Description("The number of control points used for rebuilding")> _
      Public Property Rebuild() As Integer
        Get
          Return Me.m_owner.m_rebuild
        End Get
        Set(value As Integer)
          ' Uses the same 2..1000 clamp as RebuildCount, so grid edits and code edits agree.
          value = Math.Max(value, 2)
          value = Math.Min(value, 1000)
          Me.m_owner.m_rebuild = value
        End Set
      End Property
      <Category("Fitting"), Description("Tolerance used during refitting")> _
      Public Property Refit() As Double
        Get
          Return Me.m_owner.m_refit
        End Get
        Set(value As Double)
          ' Uses the same 1e-8 floor as RefitTolerance.
          value = Math.Max(value, 0.00000001)
          Me.m_owner.m_refit = value
        End Set
      End Property
    End Class
  End Class

  Public Class Param_LoftOptions : Inherits Kernel.GH_PersistentParam(Of GH_LoftOptions)
    ''' <summary>
    ''' Holds a snapshot of the persistent data taken when the menu is built, so Escape can restore
    ''' it.
    ''' </summary>
    Protected m_old_options As List(Of GH_LoftOptions)

    Public Sub New()
      MyBase.New(New Kernel.GH_InstanceDescription("Loft Options", "Loft", "Represents a list of Loft options", "Surface", "Util"), False)
    End Sub

    Public Overrides ReadOnly Property Exposure() As Kernel.GH_Exposure
      Get
        Return Kernel.GH_Exposure.hidden
      End Get
    End Property
    ''' <summary>
    ''' Supplies default options without asking the user.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As GH_LoftOptions) As IRhinoCommand.result
      value = New GH_LoftOptions()
      Return IRhinoCommand.result.success
    End Function
    Protected Overrides Function Prompt_Plural(values As List(Of GH_LoftOptions)) As IRhinoCommand.result
      Return Me.Prompt_ManageCollection(values)
    End Function

    ''' <summary>
    ''' The editor is seeded from the stored value only when exactly one exists. Otherwise it starts
    ''' from the defaults.
    ''' </summary>
    Protected Overrides Function Menu_CustomSingleValueItem() As Windows.Forms.ToolStripMenuItem
      Dim menu_item As New Windows.Forms.ToolStripMenuItem("Loft options")
      Dim mc As New LoftOptionsUI
      If (m_PersistentData.Count = 1) Then
        mc.SetArgs(m_PersistentData(0))
      Else
        mc.SetArgs(New GH_LoftOptions)
      End If

      ' Duplicates are stored so that later changes to the persistent instances do not alter the
      ' snapshot.
      m_old_options = New List(Of GH_LoftOptions)
      For Each opts As GH_LoftOptions In m_PersistentData
        m_old_options.Add(opts.DuplicateLoftOptions)
      Next

      Call Kernel.GH_DocumentObject.Menu_AppendGenericCustomItem(menu_item.DropDown, mc, AddressOf Menu_LoftOptionsKeyDown, True, 150, True)
      ' The handler is attached to the new menu item that each call creates.
      AddHandler menu_item.DropDownClosed, AddressOf Menu_LoftOptionsClosed

      Return menu_item
    End Function
    ''' <summary>
    ''' Overridden empty so that no further prompt entries are appended to the menu.
    ''' </summary>
    Protected Overrides Sub Menu_AppendPromptMore(iMenu As Windows.Forms.ToolStripDropDown)
    End Sub
    ''' <summary>
    ''' Enter replaces all persistent data with the editor's single value, so several stored options
    ''' collapse into one. Escape puts back the snapshot taken when the menu opened. Both cases
    ''' expire the solution so downstream components recompute.
    ''' </summary>
    Protected Sub Menu_LoftOptionsKeyDown(sender As GH_MenuCustomControlCollection, e As Windows.Forms.KeyEventArgs)
      Select Case e.KeyCode
        Case Windows.Forms.Keys.Enter, Windows.Forms.Keys.Return
          m_PersistentData.Clear()
          m_PersistentData.Add(CType(sender.Control, LoftOptionsUI).GetArgs())
          Me.ExpireSolution(True)
        Case Windows.Forms.Keys.Escape, Windows.Forms.Keys.Cancel
          m_PersistentData.Clear()
          If (m_old_options IsNot Nothing) Then m_PersistentData.AddRange(m_old_options)
          Me.ExpireSolution(True)
      End Select
      Return
    End Sub
    ''' <summary>
    ''' The snapshot is always created before this handler is attached, so it is not Nothing here.
    ''' </summary>
    Protected Sub Menu_LoftOptionsClosed(sender As Object, e As EventArgs)
      m_old_options.Clear()
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' The fixed GUID identifies this parameter type in saved documents, so changing it stops
        ' existing files from loading it.
        Return New Guid("{A8DA9901-F5FB-49ec-9CD1-DFA7B788263E}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Parameter_LoftOptions
      End Get
    End Property
  End Class
End Namespace
