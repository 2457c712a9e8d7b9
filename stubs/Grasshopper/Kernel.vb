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

    Public ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return Internal_Icon_24x24
      End Get
    End Property

    Public Overridable Sub ExpireSolution(ByVal recompute As Boolean)
    End Sub

    Public Shared Function Menu_AppendGenericMenuItem(ByVal menu As ToolStripDropDown, ByVal text As String, ByVal click As EventHandler, ByVal icon As Image, ByVal tag As Object, ByVal enabled As Boolean, ByVal checked As Boolean) As ToolStripMenuItem
      Throw New NotImplementedException()
    End Function

    Public Shared Function Menu_AppendGenericCustomItem(ByVal menu As ToolStripDropDown, ByVal control As Control, ByVal keydown As GH_MenuCustomControlKeyDown, ByVal enabled As Boolean, ByVal width As Integer, ByVal lockFocus As Boolean) As ToolStripItem
      Throw New NotImplementedException()
    End Function
  End Class

  Public Interface IGH_Param
    Property [Optional]() As Boolean
    Property Hidden() As Boolean
    ReadOnly Property VolatileDataCount() As Integer
  End Interface

  Public Class GH_PersistentParam(Of T As IGH_Goo)
    Inherits GH_DocumentObject
    Implements IGH_Param

    Protected m_PersistentData As New List(Of T)
    Private m_optional As Boolean
    Private m_hidden As Boolean

    Public Sub New(ByVal description As GH_InstanceDescription, ByVal hidden As Boolean)
      Me.Description = description
      m_hidden = hidden
    End Sub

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

    Public ReadOnly Property VolatileDataCount() As Integer Implements IGH_Param.VolatileDataCount
      Get
        Throw New NotImplementedException()
      End Get
    End Property

    Public Sub AddPersistentData(ByVal value As T)
      m_PersistentData.Add(value)
    End Sub

    Protected Overridable Function Prompt_Singular(ByRef value As T) As IRhinoCommand.result
      Return IRhinoCommand.result.cancel
    End Function

    Protected Overridable Function Prompt_Plural(ByVal values As List(Of T)) As IRhinoCommand.result
      Return IRhinoCommand.result.cancel
    End Function

    Protected Function Prompt_ManageCollection(ByVal values As List(Of T)) As IRhinoCommand.result
      Return IRhinoCommand.result.cancel
    End Function

    Protected Overridable Function Menu_CustomSingleValueItem() As ToolStripMenuItem
      Return Nothing
    End Function

    Protected Overridable Sub Menu_AppendPromptOne(ByVal menu As ToolStripDropDown)
      Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Menu_AppendPromptMore(ByVal menu As ToolStripDropDown)
      Throw New NotImplementedException()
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

    Public ReadOnly Params As New GH_ComponentParamServer()

    Public Sub New(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal category As String, ByVal subcategory As String)
      Me.Description = New GH_InstanceDescription(name, nickname, description, category, subcategory)
    End Sub

    Protected MustOverride Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    Protected MustOverride Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    Protected MustOverride Sub SolveInstance(ByVal DA As IGH_DataAccess)

    Public Sub AddRuntimeMessage(ByVal level As GH_RuntimeMessageLevel, ByVal text As String)
      Throw New NotImplementedException()
    End Sub

    Public Shared Function DocumentTolerance() As Double
      Return RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance()
    End Function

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

      Public Sub RegisterParam(ByVal p As IGH_Param, ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub

      Public Sub Register_CurveParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_SurfaceParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_BRepParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_PointParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_VectorParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_LineParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_BoxParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_GeometryParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_2DIntervalParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_PlaneParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_PlaneParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As OnPlane, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_IntervalParam(ByVal name As String, ByVal nickname As String, ByVal description As String, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_IntervalParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As OnInterval, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_DoubleParam(ByVal name As String, ByVal nickname As String, ByVal description As String)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_DoubleParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As Double, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_IntegerParam(ByVal name As String, ByVal nickname As String, ByVal description As String)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_IntegerParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As Integer, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_BooleanParam(ByVal name As String, ByVal nickname As String, ByVal description As String)
        Throw New NotImplementedException()
      End Sub
      Public Sub Register_BooleanParam(ByVal name As String, ByVal nickname As String, ByVal description As String, ByVal [default] As Boolean, Optional ByVal list As Boolean = False)
        Throw New NotImplementedException()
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
