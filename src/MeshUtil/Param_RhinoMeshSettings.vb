' Provides a Grasshopper parameter that stores meshing settings and lets the user edit them in a
' property-grid dialog. RhMesherSettings holds the raw values. It copies itself, converts itself
' to OnMeshParameters for the mesher, and reads and writes itself under GH_IO keys. Its nested
' proxy exposes the same fields to the property grid, with clamping and a degree/radian
' conversion, and its setters write straight into the owning settings object. Editing works on a
' duplicate: the parameter gives the dialog a proxy over a copy, replaces its stored value only
' when the dialog returns OK, and then expires the solution.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Grasshopper.GUI
Imports GH_IO.Serialization
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.GUI.Gradients
Imports Grasshopper.Kernel.Expressions
Imports System.ComponentModel

Namespace MeshUtil

  ''' <summary>
  ''' Persistent parameter for RhMesherSettings whose values are edited one at a time, because
  ''' Prompt_Plural offers no list editing.
  ''' </summary>
  Public Class Param_RhinoMeshSettings
    Inherits GH_PersistentParam(Of RhMesherSettings)

    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Mesher Settings", "Mesh", "Represents a list of Meshing settings.", "Params", "Geometry"), False)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden, so the parameter does not appear on the component toolbar.
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{C3407FDA-B505-4686-9165-38FE7A9274CF}")
      End Get
    End Property

    ''' <summary>
    ''' A Nothing input starts from fresh defaults, and the dialog always works on a duplicate, so a
    ''' cancelled edit leaves the caller's object untouched.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As RhMesherSettings) As IRhinoCommand.result

      Dim iCurrent As RhMesherSettings = value
      If iCurrent Is Nothing Then
        iCurrent = RhMesherSettings.Default
      End If
      iCurrent = iCurrent.DuplicateMesherSettings

      Dim dlg As New RhMesherSettingsDialog()
      ' The property grid edits the copy through its proxy, whose setters write into the owner's
      ' fields, so nothing has to be copied back after OK.
      dlg.propSettings.SelectedObject = iCurrent.EmitProxy()
      GH_WindowsFormUtil.CenterFormOnCursor(dlg, True)

      ' The result is captured before Dispose, so the form is released whatever the outcome.
      Dim rc As System.Windows.Forms.DialogResult = dlg.ShowDialog()
      dlg.Dispose()
      If rc = System.Windows.Forms.DialogResult.OK Then
        ' The edited copy is handed back through the ByRef argument only on OK.
        value = iCurrent
        Return IRhinoCommand.result.success
      End If

      Return IRhinoCommand.result.cancel

    End Function

    Protected Overrides Function Prompt_Plural(ByVal values As System.Collections.Generic.List(Of RhMesherSettings)) As IRhinoCommand.result
      ' Returning nothing means no list-editing prompt is offered.
      Return IRhinoCommand.result.nothing
    End Function

    Protected Overrides Sub Menu_AppendPromptOne(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      GH_DocumentObject.Menu_AppendGenericMenuItem(iMenu, "Set Mesh Options", New EventHandler(AddressOf Menu_SetSingleClicked), Nothing, Nothing, True, False)
    End Sub

    Protected Overrides Sub Menu_AppendPromptMore(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      ' no more setup here...
    End Sub

    Private Sub Menu_SetSingleClicked(ByVal sender As Object, ByVal e As EventArgs)

      Dim iMesh As RhMesherSettings
      ' Exactly one stored value is edited from its current state. With zero or several stored
      ' values the edit starts from defaults, and on success the new value replaces them all.
      If (m_PersistentData.Count = 1) Then
        iMesh = m_PersistentData.Item(0)
      Else
        iMesh = RhMesherSettings.Default
      End If

      If Prompt_Singular(iMesh) = IRhinoCommand.result.success Then
        m_PersistentData.Clear()
        m_PersistentData.Add(iMesh)
        ' Expiring the solution makes downstream objects recompute with the new settings.
        ExpireSolution(True)
      End If

    End Sub

  End Class

  ''' <summary>
  ''' Mutable holder for mesher options whose public fields are written directly by the proxy, Read
  ''' and the copy constructor. Any new field has to be added to the copy constructor,
  ''' ToOnMeshParameters, Write, Read and, if it should be editable, the proxy.
  ''' </summary>
  Public Class RhMesherSettings
    Implements Types.IGH_Goo

#Region "members"

    Public m_bRefine As Boolean = False
    Public m_bJaggedSeams As Boolean = True
    Public m_bSimplePlanes As Boolean = True
    ''' <summary>
    ''' Grid counts are quads per face; the proxy keeps the minimum at 1 or more and the maximum at
    ''' 16 or more.
    ''' </summary>
    Public m_iGridMinCount As Integer = 16
    Public m_iGridMaxCount As Integer = 400
    ''' <summary>
    ''' Zero is the default for the tolerances and edge lengths; the proxy only stops negative
    ''' values.
    ''' </summary>
    Public m_fTolerance As Double = 0
    Public m_fAspectRatio As Double = 20
    ''' <summary>
    ''' Stored in radians; the proxy shows and accepts degrees.
    ''' </summary>
    Public m_fRefineAngle As Double = 0
    Public m_fMinTolerance As Double = 0
    Public m_fRelativeTolerance As Double = 0
    Public m_fMinEdgeLength As Double = 0
    Public m_fMaxEdgeLength As Double = 0

#End Region

#Region "constructor"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Field-by-field copy of all twelve settings; every duplicate this class makes goes through
    ''' here.
    ''' </summary>
    Public Sub New(ByVal other As RhMesherSettings)
      Me.m_iGridMaxCount = other.m_iGridMaxCount
      Me.m_iGridMinCount = other.m_iGridMinCount
      Me.m_bJaggedSeams = other.m_bJaggedSeams
      Me.m_fMaxEdgeLength = other.m_fMaxEdgeLength
      Me.m_fMinEdgeLength = other.m_fMinEdgeLength
      Me.m_fMinTolerance = other.m_fMinTolerance
      Me.m_bRefine = other.m_bRefine
      Me.m_fRefineAngle = other.m_fRefineAngle
      Me.m_fRelativeTolerance = other.m_fRelativeTolerance
      Me.m_bSimplePlanes = other.m_bSimplePlanes
      Me.m_fTolerance = other.m_fTolerance
      Me.m_fAspectRatio = other.m_fAspectRatio
    End Sub

#End Region

#Region "functions"


#Region "overloads"

    Public Function Duplicate() As Types.IGH_Goo Implements Types.IGH_Goo.Duplicate
      Return DuplicateMesherSettings()
    End Function

    ''' <summary>
    ''' Duplicates this instance.
    ''' </summary>
    Public Function DuplicateMesherSettings() As RhMesherSettings
      Return New RhMesherSettings(Me)
    End Function

    ''' <summary>
    ''' The default mesh settings.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As RhMesherSettings
      Get
        ' Returns a new instance on each call, so a caller may change the result without affecting
        ' anyone else's defaults.
        Return New RhMesherSettings()
      End Get
    End Property

    ''' <summary>
    ''' Creates an OnMeshParameters alias of this struct.
    ''' </summary>
    Public Function ToOnMeshParameters() As OnMeshParameters

      Dim mp As New OnMeshParameters
      ' Custom settings are switched on and curvature off whatever this object holds. Every other
      ' field is copied one to one, including the refine angle in radians.
      mp.m_bCustomSettings = True
      mp.m_bComputeCurvature = False
      mp.m_bJaggedSeams = Me.m_bJaggedSeams
      mp.m_bRefine = Me.m_bRefine
      mp.m_bSimplePlanes = Me.m_bSimplePlanes
      mp.m_grid_min_count = Me.m_iGridMinCount
      mp.m_grid_max_count = Me.m_iGridMaxCount
      mp.m_tolerance = Me.m_fTolerance
      mp.m_min_tolerance = Me.m_fMinTolerance
      mp.m_relative_tolerance = Me.m_fRelativeTolerance
      mp.m_refine_angle = Me.m_fRefineAngle
      mp.m_grid_aspect_ratio = Me.m_fAspectRatio
      mp.m_min_edge_length = Me.m_fMinEdgeLength
      mp.m_max_edge_length = Me.m_fMaxEdgeLength
      Return mp

    End Function

#End Region

#Region "IO"

    Public Function EmitProxy() As Types.IGH_GooProxy Implements Types.IGH_Goo.EmitProxy
      ' The proxy is built around this instance, and its setters write into the owner's fields.
      Return New RhMesherSettings_Proxy(Me)
    End Function

    Public ReadOnly Property IsValid() As Boolean Implements Types.IGH_Goo.IsValid
      Get
        ' Every combination of values is reported as valid.
        Return True
      End Get
    End Property

    Public ReadOnly Property TypeDescription() As String Implements Types.IGH_Goo.TypeDescription
      Get
        Return "Meshing algorithm settings"
      End Get
    End Property

    Public ReadOnly Property TypeName() As String Implements Types.IGH_Goo.TypeName
      Get
        Return "Mesh Settings"
      End Get
    End Property

    ''' <summary>
    ''' Cast a RhMeshSettings from an external object
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements Types.IGH_Goo.CastFrom
      Return False
    End Function

    ''' <summary>
    ''' Cast a MeshSettings into another applicable type
    ''' </summary>
    ''' <param name="target"></param>
    ''' <returns></returns>
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements Types.IGH_Goo.CastTo
      Return False
    End Function


    Public Overrides Function ToString() As String

      Dim descriptors As New List(Of String)
      If m_bSimplePlanes Then
        descriptors.Add("Simple")
      End If

      If m_bJaggedSeams Then
        descriptors.Add("Jagged")
      End If

      If m_bRefine Then
        descriptors.Add("Refine")
      End If

      ' With the defaults this gives "Meshing Simple+Jagged, (16~400)"; with all three flags off
      ' the list part is empty, giving "Meshing , (16~400)".
      Return String.Format("Meshing {0}, ({1}~{2})", String.Join("+", descriptors.ToArray()), m_iGridMinCount, m_iGridMaxCount)
    End Function

#End Region


#End Region

#Region "Read/Write"

    ''' <summary>
    ''' Each field is stored under its own key, and Read must use the same keys and types.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetBoolean("Refine", Me.m_bRefine)
      writer.SetBoolean("JaggedSeams", Me.m_bJaggedSeams)
      writer.SetBoolean("SimplePlanes", Me.m_bSimplePlanes)
      writer.SetInt32("GridMinCount", Me.m_iGridMinCount)
      writer.SetInt32("GridMaxCount", Me.m_iGridMaxCount)
      writer.SetDouble("Tolerance", Me.m_fTolerance)
      writer.SetDouble("RefineAngle", Me.m_fRefineAngle)
      writer.SetDouble("MinTolerance", Me.m_fMinTolerance)
      writer.SetDouble("RelativeTolerance", Me.m_fRelativeTolerance)
      writer.SetDouble("MinEdgeLength", Me.m_fMinEdgeLength)
      writer.SetDouble("MaxEdgeLength", Me.m_fMaxEdgeLength)
      writer.SetDouble("AspectRatio", Me.m_fAspectRatio)
      Return True
    End Function

    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Me.m_bRefine = reader.GetBoolean("Refine")
      Me.m_bJaggedSeams = reader.GetBoolean("JaggedSeams")
      Me.m_bSimplePlanes = reader.GetBoolean("SimplePlanes")
      Me.m_iGridMinCount = reader.GetInt32("GridMinCount")
      Me.m_iGridMaxCount = reader.GetInt32("GridMaxCount")
      Me.m_fTolerance = reader.GetDouble("Tolerance")
      Me.m_fRefineAngle = reader.GetDouble("RefineAngle")
      Me.m_fMinTolerance = reader.GetDouble("MinTolerance")
      Me.m_fRelativeTolerance = reader.GetDouble("RelativeTolerance")
      Me.m_fMinEdgeLength = reader.GetDouble("MinEdgeLength")
      Me.m_fMaxEdgeLength = reader.GetDouble("MaxEdgeLength")
      ' Documents saved before the aspect ratio was stored keep the default.
      If reader.ItemExists("AspectRatio") Then Me.m_fAspectRatio = reader.GetDouble("AspectRatio")
      Return True
    End Function

#End Region

#Region "nested class: RhMeshSettings_Proxy"

    ''' <summary>
    ''' Property-grid view of RhMesherSettings. The attributes supply labels, categories, help text
    ''' and the default values the grid compares against, and each setter clamps its value before
    ''' writing to the owner.
    ''' </summary>
    Public Class RhMesherSettings_Proxy
      Inherits Types.GH_GooProxy(Of RhMesherSettings)


      Public Sub New(ByVal owner As RhMesherSettings)
        MyBase.New(owner)
      End Sub

      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          ' Reports that the settings cannot be parsed from text.
          Return False
        End Get
      End Property


      <Description("Mesh planar BRep faces with a minimum amount of mesh triangles."), _
      DefaultValue(True), _
      Category("Initial Grid"), _
      DisplayName("Simple Planes")> _
      Public Property SimplePlanes() As Boolean
        Get
          Return m_owner.m_bSimplePlanes
        End Get
        Set(ByVal value As Boolean)
          m_owner.m_bSimplePlanes = value
        End Set
      End Property

      <DisplayName("Aspect Ratio"), Category("Initial Grid"), Description("Specifies maximum acceptable aspect ratio of quads in the initial grid."), DefaultValue(20.0R)> _
      Public Property AspectRatio() As Double
        Get
          Return m_owner.m_fAspectRatio
        End Get
        Set(ByVal value As Double)
          ' Values below 1.5 are raised to 1.5, so entering 1 stores 1.5.
          value = Math.Max(value, 1.5)
          m_owner.m_fAspectRatio = value
        End Set
      End Property

      <DisplayName("Minimum Grid size"), Category("Initial Grid"), DefaultValue(16), _
      Description("Defines minimum initial grid size (number of quads) per BRep face.")> _
      Public Property GridMinCount() As Integer
        Get
          Return m_owner.m_iGridMinCount
        End Get
        Set(ByVal value As Integer)
          ' A grid has at least one quad per face.
          value = Math.Max(value, 1)
          m_owner.m_iGridMinCount = value
        End Set
      End Property

      <Description("Defines maximum initial grid size (number of quads) per BRep face."), _
      DefaultValue(400), _
      Category("Initial Grid"), _
      DisplayName("Maximum Grid size")> _
      Public Property GridMaxCount() As Integer
        Get
          Return m_owner.m_iGridMaxCount
        End Get
        Set(ByVal value As Integer)
          ' Lower entries are raised to 16, so entering 4 stores 16; this limit does not depend on
          ' the minimum count.
          value = Math.Max(value, 16)
          m_owner.m_iGridMaxCount = value
        End Set
      End Property

      <Description("Refine mesh faces when they exceed tolerance accuracy."), _
     DefaultValue(False), _
     Category("Refinement")> _
      Public Property Refine() As Boolean
        Get
          Return m_owner.m_bRefine
        End Get
        Set(ByVal value As Boolean)
          m_owner.m_bRefine = value
        End Set
      End Property

      <DisplayName("Deviation Tolerance"), Description("Specifies maximum distance from center of edge to underlying BRep face."), Category("Refinement"), DefaultValue(0.0R)> _
      Public Property Tolerance() As Double
        Get
          Return m_owner.m_fTolerance
        End Get
        Set(ByVal value As Double)
          ' Negative entries become 0, which is also the default.
          value = Math.Max(value, 0)
          m_owner.m_fTolerance = value
        End Set
      End Property

      <DisplayName("Angle Tolerance"), DefaultValue(0.0R), Description("Specifies maximum angle (in degrees) between surface normals evaluated at adjacent vertices."), Category("Refinement")> _
      Public Property AngleTolerance() As Double
        Get
          ' Converts the stored radians to degrees for display, rounded to two decimals, so π/4
          ' shows as 45.
          Dim rc As Double = 180 * m_owner.m_fRefineAngle / Math.PI
          Return Math.Round(rc, 2)
        End Get
        Set(ByVal value As Double)
          ' Clamped to 0..180 degrees and then converted, so 200 stores π and 90 stores π/2.
          value = Math.Max(value, 0.0R)
          value = Math.Min(value, 180.0R)
          value = value / 180.0R * Math.PI
          m_owner.m_fRefineAngle = value
        End Set
      End Property

      <DisplayName("Minimum Edge Length"), Category("Refinement"), Description("Specifies minimum length of edges that qualify for refinement."), DefaultValue(0.0R)> _
      Public Property MinEdgeLength() As Double
        Get
          Return m_owner.m_fMinEdgeLength
        End Get
        Set(ByVal value As Double)
          value = Math.Max(value, 0)
          m_owner.m_fMinEdgeLength = value
        End Set
      End Property

      <DisplayName("Maximum Edge Length"), Category("Refinement"), Description("Specifies maximum length of edges that is allowed without refinement."), DefaultValue(0.0R)> _
      Public Property MaxEdgeLength() As Double
        Get
          Return m_owner.m_fMaxEdgeLength
        End Get
        Set(ByVal value As Double)
          value = Math.Max(value, 0)
          m_owner.m_fMaxEdgeLength = value
        End Set
      End Property

      <DisplayName("Stitch Edges"), DefaultValue(False), Description("Make sure edges of adjacent BRep faces match without gaps or T-joints."), Category("Post-process")> _
      Public Property StitchEdges() As Boolean
        Get
          ' Inverse view of m_bJaggedSeams, so the grid's default of False matches the field's
          ' default of True.
          Return Not m_owner.m_bJaggedSeams
        End Get
        Set(ByVal value As Boolean)
          m_owner.m_bJaggedSeams = Not value
        End Set
      End Property

    End Class

#End Region

  End Class


End Namespace
