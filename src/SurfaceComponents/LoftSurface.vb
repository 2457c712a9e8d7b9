' Builds lofted surfaces from section curves through four Grasshopper components: three loft
' solvers and one that packs atomic inputs into a loft-options value. Each solver copies the
' usable input curves into loft-curve records and needs at least two of them. It can realign the
' seams of closed sections one after another, then calls the Rhino loft. The first solver takes
' closed and adjust flags directly and outputs surfaces. The other two take a loft-options value,
' such as the one the options component produces, and turn the loft surfaces into Breps, merging
' them when more than one comes back.
Imports System
Imports System.Drawing
Imports System.Collections.Generic

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.Rhino.RhUtil

Namespace SurfaceComponents

  ''' <summary>
  ''' Loft solver driven by two boolean inputs instead of an options value; it is hidden from the
  ''' toolbar.
  ''' </summary>
  Public Class Component_LoftSurface_OBSOLETE : Inherits GH_Component
    Public Sub New()
      MyBase.New("Loft [OBSOLETE]", "Loft", "Create a lofted surface through a set of section curves.", "Surface", "Freeform")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.Register_CurveParam("Section", "S", "Section curves", True)
      pManager.Register_BooleanParam("Closed", "C", "Closed loft", False, False)
      pManager.Register_BooleanParam("Adjust", "A", "Adjust sections to simplify output", False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Resulting loft")
    End Sub

    ''' <summary>
    ''' Both flags are read before the curves; a missing flag ends the solve with no output.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim bAdjustSeams As Boolean = False
      Dim bClosed As Boolean = False

      If Not iData.GetData(1, bClosed) Then Exit Sub
      If Not iData.GetData(2, bAdjustSeams) Then Exit Sub

      Dim loft_args As MArgsRhinoLoft
      Dim loft_srfs() As OnNurbsSurface
      Dim loft_crvs As List(Of MRhinoLoftCurve)

      Dim l_crvs As New List(Of GH_Curve)
      ' An empty section input ends the solve before the list is read, with no message.
      If (Params.Input(0).VolatileDataCount = 0) Then Exit Sub
      If Not iData.GetDataList(0, l_crvs) Then Exit Sub

      loft_crvs = New List(Of MRhinoLoftCurve)
      ' Each section is duplicated into a loft-curve record with its planar and closed flags; a
      ' curve that fails to convert is skipped with a warning, so with three inputs and one
      ' failure the other two are lofted.
      For Each lc As GH_Curve In l_crvs
        Dim lcrv As OnCurve = lc.Curve
        If lcrv Is Nothing Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "One of the profile curves failed to reconstruct")
          Continue For
        End If
        Dim loft_crv As New MRhinoLoftCurve
        loft_crv.m_curve = lcrv.DuplicateCurve
        loft_crv.m_bPlanar = lcrv.IsPlanar
        loft_crv.m_bClosed = lcrv.IsClosed
        loft_crvs.Add(loft_crv)
      Next

      ' Lofting needs at least two sections; fewer ends quietly with no output.
      If loft_crvs.Count < 2 Then Exit Sub

      ' Seam adjustment walks the sections in order and aligns each closed section to the start
      ' point and start tangent of the one before it, so neighbouring sections start at matching
      ' places. The first section is never changed and supplies the first reference.
      If bAdjustSeams Then
        Dim pt0 As On3dPoint = loft_crvs.Item(0).m_curve.PointAtStart
        Dim tan0 As On3dVector = loft_crvs.Item(0).m_curve.TangentAt(loft_crvs.Item(0).m_curve.Domain.Min)
        Dim i As Integer
        For i = 1 To loft_crvs.Count - 1
          Dim lcrv As OnCurve = loft_crvs.Item(i).m_curve
          If lcrv.IsClosed Then
            Dim t0 As Double
            Call lcrv.GetClosestPoint(pt0, t0)
            Dim v0, v1 As On3dPoint
            v0 = tan0
            v1 = lcrv.TangentAt(t0)
            ' The tangents are unit length, so their distance exceeds sqrt 2 (about 1.414) just
            ' when they differ by more than 90 degrees. Opposite tangents are 2 apart, so that
            ' section is reversed and its closest parameter is found again on the reversed curve.
            If v0.DistanceTo(v1) > Math.Sqrt(2.0#) Then
              lcrv.Reverse()
              Call lcrv.GetClosestPoint(pt0, t0)
            End If
            Dim d1, d2 As Double
            ' The seam moves to the closest point only if that point lies farther than 1% of the
            ' curve's length from the current start: for a section 200 long, a closest point 1.5
            ' away keeps the seam, while one 3 away moves it.
            d1 = lcrv.PointAtStart.DistanceTo(lcrv.PointAt(t0))
            Call lcrv.GetLength(d2)
            If d1 > 0.01 * d2 Then
              Call lcrv.ChangeClosedCurveSeam(t0)
            End If
            ' The adjusted section becomes the reference for the next one, so the alignment
            ' carries down the whole chain.
            pt0 = lcrv.PointAtStart
            tan0 = lcrv.TangentAt(lcrv.Domain.Min)
          Else
            ' Open sections are left as they are but still pass their start point and tangent on
            ' as the next reference.
            pt0 = lcrv.PointAtStart
            tan0 = lcrv.TangentAt(lcrv.Domain.Min)
          End If
        Next
      End If

      loft_args = New MArgsRhinoLoft
      loft_args.m_bClosed = bClosed
      ' Loft type 0 is used; the closed flag is the only other setting this solver passes to the
      ' loft.
      loft_args.m_loft_type = 0
      loft_args.m_loftcurves = loft_crvs.ToArray

      ' A one-element array goes to the loft call, which supplies the resulting surfaces through
      ' it.
      loft_srfs = New OnNurbsSurface(0) {}
      If RhinoSdkLoftSurface(loft_args, loft_srfs) = True Then
        If (Not (loft_srfs Is Nothing)) Then
          ' Null and invalid surfaces are skipped; a failed loft leaves the output empty.
          For Each loft_srf As OnNurbsSurface In loft_srfs
            If (Not (loft_srf Is Nothing)) Then
              If (loft_srf.IsValid) Then
                iData.SetData(0, loft_srf)
              End If
            End If
          Next
        End If
      End If

      ' Once lofting is finished, each record drops its reference to the duplicated section curve.
      For Each loft_crv As MRhinoLoftCurve In loft_crvs
        loft_crv.m_curve = Nothing
      Next
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{4DB5BC7F-BF75-41ed-98B7-F96A47EDE9AB}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Loft
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Hidden loft solver that takes a loft-options value and returns each face of the merged result
  ''' as its own Brep.
  ''' </summary>
  Public Class Component_LoftSurface_OBSOLETE_ASWELL : Inherits GH_Component
    Public Sub New()
      MyBase.New("Loft", "Loft", "Create a lofted surface through a set of section curves.", "Surface", "Freeform")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      Dim p As New Param_LoftOptions()
      p.AddPersistentData(New GH_LoftOptions)

      pManager.Register_CurveParam("Section", "S", "Section curves", True)
      pManager.RegisterParam(p, "Options", "O", "Loft options", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.Register_SurfaceParam("Loft", "L", "Resulting Loft surfaces")
    End Sub

    ''' <summary>
    ''' The options value must be present and valid; registration gives that input a default options
    ''' value, so it holds data even when nothing is connected.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim gh_arg As GH_LoftOptions = Nothing
      If (Not iData.GetData(1, gh_arg)) Then Exit Sub
      If (Not gh_arg.IsValid) Then Exit Sub

      Dim loft_args As MArgsRhinoLoft
      Dim loft_srfs() As OnNurbsSurface

      Dim l_crvs = New List(Of GH_Curve)

      If (Params.Input(0).VolatileDataCount = 0) Then Exit Sub
      If Not iData.GetDataList(0, l_crvs) Then Exit Sub

      Dim loft_crvs = New List(Of MRhinoLoftCurve)
      For Each lc As GH_Curve In l_crvs
        ' Null entries are skipped silently, while sections that fail to convert are skipped with
        ' a warning.
        If (lc Is Nothing) Then Continue For
        Dim lcrv As OnCurve = lc.Curve
        If lcrv Is Nothing Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "One of the profile curves failed to reconstruct")
          Continue For
        End If
        Dim loft_crv As New MRhinoLoftCurve
        loft_crv.m_curve = lcrv.DuplicateCurve
        loft_crv.m_bPlanar = lcrv.IsPlanar
        loft_crv.m_bClosed = lcrv.IsClosed
        loft_crvs.Add(loft_crv)
      Next

      If loft_crvs.Count < 2 Then Exit Sub

      If gh_arg.AdjustSeams Then
        Dim pt0 As On3dPoint = loft_crvs.Item(0).m_curve.PointAtStart
        Dim tan0 As On3dVector = loft_crvs.Item(0).m_curve.TangentAt(loft_crvs.Item(0).m_curve.Domain.Min)
        Dim i As Integer
        For i = 1 To loft_crvs.Count - 1
          Dim lcrv As OnCurve = loft_crvs.Item(i).m_curve
          If lcrv.IsClosed Then
            Dim t0 As Double
            Call lcrv.GetClosestPoint(pt0, t0)
            Dim v0, v1 As On3dPoint
            v0 = tan0
            v1 = lcrv.TangentAt(t0)
            If v0.DistanceTo(v1) > Math.Sqrt(2.0#) Then
              lcrv.Reverse()
              Call lcrv.GetClosestPoint(pt0, t0)
            End If
            Dim d1, d2 As Double
            d1 = lcrv.PointAtStart.DistanceTo(lcrv.PointAt(t0))
            lcrv.GetLength(d2)
            If d1 > 0.01 * d2 Then
              Call lcrv.ChangeClosedCurveSeam(t0)
            End If
            pt0 = lcrv.PointAtStart
            tan0 = lcrv.TangentAt(lcrv.Domain.Min)
          Else
            pt0 = lcrv.PointAtStart
            tan0 = lcrv.TangentAt(lcrv.Domain.Min)
          End If
        Next
      End If

      loft_args = New MArgsRhinoLoft
      ' The options value writes its own settings into the loft arguments, and the section curves
      ' are attached after that.
      gh_arg.ApplyArguments(loft_args)
      loft_args.m_loftcurves = loft_crvs.ToArray

      loft_srfs = New OnNurbsSurface(0) {}
      If (RhinoSdkLoftSurface(loft_args, loft_srfs) = True) Then
        If (Not (loft_srfs Is Nothing)) Then
          Dim brep_list As New List(Of RMA.OpenNURBS.OnBrep)
          For Each loft_srf As OnNurbsSurface In loft_srfs
            ' Each returned surface becomes a Brep so that several loft spans can be merged into
            ' one.
            brep_list.Add(loft_srf.BrepForm)
          Next

          Dim brp As OnBrep = Nothing
          If (brep_list.Count > 1) Then
            ' With more than one span the Breps are merged at a tolerance of 0.00001; a single
            ' span is used as it is.
            Call RhinoMergeBreps(brep_list.ToArray, 0.00001, brp)
          Else
            brp = brep_list(0)
          End If

          If (Not (brp Is Nothing)) Then
            ' Faces with internal kinks are split, then each face is output as a separate Brep, so
            ' a loft with a sharp crease gives several output items.
            Call brp.SplitKinkyFaces

            Dim gh_brp_lst As New List(Of GH_Brep)
            For idx As Integer = 0 To brp.m_F.Count - 1 Step 1
              gh_brp_lst.Add(New Grasshopper.Kernel.Types.GH_Brep(brp.m_F.At(idx).BrepForm))
            Next
            iData.SetDataList(0, gh_brp_lst)
          Else
            ' With no merged Brep, the raw loft surfaces are output instead.
            iData.SetDataList(0, loft_srfs)
          End If
        End If
      End If

      For Each loft_crv As MRhinoLoftCurve In loft_crvs
        loft_crv.m_curve = Nothing
      Next
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{69EDE63C-4CA0-40c6-A684-E2E4FF8946C5}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Loft
      End Get
    End Property
  End Class


  ''' <summary>
  ''' Visible loft solver: its options and seam handling match the hidden variant above, but it
  ''' outputs one merged Brep and falls back when merging does not give one.
  ''' </summary>
  Public Class Component_LoftSurface : Inherits GH_Component
    Public Sub New()
      MyBase.New("Loft", "Loft", "Create a lofted surface through a set of section curves.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      Dim p As New Param_LoftOptions()
      p.AddPersistentData(New GH_LoftOptions)

      pManager.Register_CurveParam("Section", "S", "Section curves", True)
      pManager.RegisterParam(p, "Options", "O", "Loft options", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.Register_BRepParam("Loft", "L", "Resulting Loft surfaces")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim gh_arg As GH_LoftOptions = Nothing
      If Not iData.GetData(1, gh_arg) Then Exit Sub
      If Not gh_arg.IsValid Then Exit Sub

      Dim loft_args As MArgsRhinoLoft
      Dim loft_srfs() As OnNurbsSurface
      Dim loft_crvs As List(Of MRhinoLoftCurve)

      Dim l_crvs As New List(Of GH_Curve)
      If (Params.Input(0).VolatileDataCount = 0) Then Exit Sub
      If Not iData.GetDataList(0, l_crvs) Then Exit Sub

      loft_crvs = New List(Of MRhinoLoftCurve)
      For Each lc As GH_Curve In l_crvs
        If lc Is Nothing Then Continue For

        Dim lcrv As OnCurve = lc.Curve
        If lcrv Is Nothing Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "One of the profile curves failed to reconstruct")
          Continue For
        End If
        Dim loft_crv As New MRhinoLoftCurve
        loft_crv.m_curve = lcrv.DuplicateCurve
        loft_crv.m_bPlanar = lcrv.IsPlanar
        loft_crv.m_bClosed = lcrv.IsClosed
        loft_crvs.Add(loft_crv)
      Next

      If loft_crvs.Count < 2 Then Exit Sub

      If gh_arg.AdjustSeams Then
        Dim pt0 As On3dPoint = loft_crvs.Item(0).m_curve.PointAtStart
        Dim tan0 As On3dVector = loft_crvs.Item(0).m_curve.TangentAt(loft_crvs.Item(0).m_curve.Domain.Min)
        Dim i As Integer
        For i = 1 To loft_crvs.Count - 1
          Dim lcrv As OnCurve = loft_crvs.Item(i).m_curve
          If lcrv.IsClosed Then
            Dim t0 As Double
            Call lcrv.GetClosestPoint(pt0, t0)
            Dim v0, v1 As On3dPoint
            v0 = tan0
            v1 = lcrv.TangentAt(t0)
            If v0.DistanceTo(v1) > Math.Sqrt(2.0#) Then
              lcrv.Reverse()
              Call lcrv.GetClosestPoint(pt0, t0)
            End If
            Dim d1, d2 As Double
            d1 = lcrv.PointAtStart.DistanceTo(lcrv.PointAt(t0))
            Call lcrv.GetLength(d2)
            If d1 > 0.01 * d2 Then
              Call lcrv.ChangeClosedCurveSeam(t0)
            End If
            pt0 = lcrv.PointAtStart
            tan0 = lcrv.TangentAt(lcrv.Domain.Min)
          Else
            pt0 = lcrv.PointAtStart
            tan0 = lcrv.TangentAt(lcrv.Domain.Min)
          End If
        Next
      End If

      loft_args = New MArgsRhinoLoft
      gh_arg.ApplyArguments(loft_args)
      loft_args.m_loftcurves = loft_crvs.ToArray

      loft_srfs = New OnNurbsSurface(0) {}
      If RhinoSdkLoftSurface(loft_args, loft_srfs) = True Then
        If (Not (loft_srfs Is Nothing)) Then
          Dim brep_list As New List(Of RMA.OpenNURBS.OnBrep)
          For Each loft_srf As OnNurbsSurface In loft_srfs
            brep_list.Add(loft_srf.BrepForm)
          Next

          Dim brp As OnBrep = Nothing
          ' The merge target is created before merging; with a single span, that span's Brep is
          ' used directly.
          If (brep_list.Count > 1) Then
            brp = New OnBrep
            Call RhinoMergeBreps(brep_list.ToArray, 0.00001, brp)
          Else
            brp = brep_list(0)
          End If

          If (Not (brp Is Nothing)) Then
            ' A merged Brep with no faces means merging produced nothing usable, so the unmerged
            ' span Breps are output; otherwise kinky faces are split and the one Brep is output.
            If (brp.m_F.Count = 0) Then
              iData.SetDataList(0, brep_list)
            Else
              Call brp.SplitKinkyFaces
              iData.SetData(0, brp)
            End If
          Else
            ' A null Brep gives a warning and falls back to the raw loft surfaces.
            Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Loft segments failed to join")

            iData.SetDataList(0, loft_srfs)
          End If
        End If
      End If

      For Each loft_crv As MRhinoLoftCurve In loft_crvs
        loft_crv.m_curve = Nothing
      Next
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Primary exposure puts this solver on the toolbar, unlike the two hidden solvers.
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{A7A41D0A-2188-4f7a-82CC-1A2C4E4EC850}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_Loft
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Packs five atomic inputs into a loft-options value that the options input of the loft solvers
  ''' accepts.
  ''' </summary>
  Public Class Component_LoftOptions : Inherits GH_Component
    Public Sub New()
      MyBase.New("Loft Options", "Loft Opt", "Create loft options from atomic inputs", "Surface", "Freeform")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.Register_BooleanParam("Closed", "Cls", "Closed loft", False, False)
      pManager.Register_BooleanParam("Adjust", "Adj", "Adjust seams", False, False)
      pManager.Register_IntegerParam("Rebuild", "Rbd", "Rebuild count (zero = no rebuild)", 0, False)
      pManager.Register_DoubleParam("Refit", "Rft", "Refit tolerance (zero = no refit)", 0, False)
      pManager.Register_IntegerParam("Type", "T", "Loft type (0=Normal, 1=Loose, 2=Tight, 3=Straight, 4=Developable, 5=Uniform)", 0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      Dim loft_args As New Param_LoftOptions()
      pManager.RegisterParam(loft_args, "Options", "O", "Loft options")

    End Sub

    ''' <summary>
    ''' Every input has a default, which together give an open loft of type 0 without seam
    ''' adjustment, rebuild or refit; a missing value ends the solve with no output.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim b_closed As Boolean = False
      Dim b_adjust As Boolean = False
      Dim loft_args As GH_LoftOptions
      Dim loft_rebuild As Integer = 0
      Dim loft_refit As Double = 0
      Dim loft_type As Integer = 0

      If (Not DA.GetData(0, b_closed)) Then Exit Sub
      If (Not DA.GetData(1, b_adjust)) Then Exit Sub
      If (Not DA.GetData(2, loft_rebuild)) Then Exit Sub
      If (Not DA.GetData(3, loft_refit)) Then Exit Sub
      If (Not DA.GetData(4, loft_type)) Then Exit Sub

      loft_args = New GH_LoftOptions
      loft_args.AdjustSeams = b_adjust
      loft_args.ClosedLoft = b_closed
      ' Rebuild wins over refit: a rebuild count of 10 with refit 0.1 gives a rebuild with count
      ' 10, and refit applies only when the count is zero or less.
      If (loft_rebuild > 0) Then
        loft_args.LoftFit = IArgsRhinoLoft.eLoftSimplify.rebuild
        loft_args.RebuildCount = loft_rebuild
      ElseIf (loft_refit > 0) Then
        loft_args.LoftFit = IArgsRhinoLoft.eLoftSimplify.refit
        loft_args.RefitTolerance = loft_refit
      Else
        ' With both rebuild and refit at zero or below, no simplification is asked for.
        loft_args.LoftFit = IArgsRhinoLoft.eLoftSimplify.none
      End If
      Select Case loft_type
        Case 0 : loft_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.Normal
        Case 1 : loft_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.Loose
        Case 2 : loft_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.Tight
        Case 3 : loft_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.Straight
        Case 4 : loft_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.Developable
        Case 5 : loft_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.Uniform
        ' An out-of-range type such as 6 raises an error, but the options are still output with
        ' the type left at the value's own default.
        Case Else : Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Unknown Loft type provided")
      End Select
      DA.SetData(0, loft_args)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_LoftSettings
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{45F19D16-1C9F-4b0f-A9A6-45A77F3D206C}")
      End Get
    End Property

  End Class

End Namespace
