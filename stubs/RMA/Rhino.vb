' Stand-in for the CAD system's SDK (RMA.Rhino): the document's tolerances, the argument classes of
' the surface commands, and the utility calls the plug-in makes.

Imports RMA.OpenNURBS

Namespace RMA.Rhino

  Public Class IRhinoCommand
    Public Enum result
      success = 0
      cancel = 1
      [nothing] = 2
      failure = 3
    End Enum
  End Class

  ''' <summary>The document: absolute tolerance 0.01, angle tolerance 1 degree, unit symbol mm.</summary>
  Public Class MRhinoDoc
    ''' <summary>
    ''' AbsoluteTolerance, AngleToleranceRadians and UnitSymbol return fixed values in this stub,
    ''' unlike Rhino, where they come from the active document's unit and tolerance settings and
    ''' change with them.
    ''' </summary>
    Public Function AbsoluteTolerance() As Double
      Return 0.01
    End Function
    Public Function AngleToleranceRadians() As Double
      Return Math.PI / 180.0
    End Function
    Public Function UnitSymbol() As String
      Return "mm"
    End Function
  End Class

  Public Class MRhinoApp
    Private ReadOnly m_doc As New MRhinoDoc()

    Public Function ActiveDoc() As MRhinoDoc
      Return m_doc
    End Function
  End Class

  Public Class MRhinoLoftCurve
    Public m_curve As OnCurve
    Public m_bPlanar As Boolean
    Public m_bClosed As Boolean
  End Class

  Public Class IArgsRhinoLoft
    Public Enum eLoftType
      Normal = 0
      Loose = 1
      Tight = 2
      Straight = 3
      Developable = 4
      Uniform = 5
    End Enum
    Public Enum eLoftEnds
      Free = 0
      StartTangent = 1
      EndTangent = 2
      BothTangent = 3
    End Enum
    Public Enum eLoftSimplify
      None = 0
      Rebuild = 1
      Refit = 2
    End Enum

    Public m_bClosed As Boolean
    Public m_loft_type As Integer
    Public m_simplify_method As Integer
    Public m_rebuild_point_count As Integer = 10
    Public m_refit_tolerance As Double = 0.01
    Public m_loftcurves As MRhinoLoftCurve()
  End Class

  Public Class MArgsRhinoLoft
    Inherits IArgsRhinoLoft

    Public Sub SetClosed(ByVal b As Boolean)
      m_bClosed = b
    End Sub
    Public Sub SetLoftType(ByVal t As Integer)
      m_loft_type = t
    End Sub
    Public Sub SetSimplifyMethod(ByVal m As Integer)
      m_simplify_method = m
    End Sub
    Public Sub SetRebuildPointCount(ByVal n As Integer)
      m_rebuild_point_count = n
    End Sub
    Public Sub SetRefitTolerance(ByVal t As Double)
      m_refit_tolerance = t
    End Sub
  End Class

  Public Class MArgsRhinoSweep1
    Public m_rail_curve As MRhinoPolyEdge
    Public m_bClosed As Boolean
    Public m_rail_params As New Arraydouble()
    Public m_shape_curves As OnCurve()
    Public m_pivot_point As On3dPoint
    Public m_angle_tolerance As Double
    Public m_miter_attempts As Integer
    Public m_miter_count As Integer
    Public m_bUsePivotPoint As Boolean
    Public m_bUsePoints As Integer() = {0, 0}
    Public m_miter_type As Integer
    Public m_simplify As Integer
    Public m_style As Integer

    Public Sub set_m_bUsePoints(ByVal index As Integer, ByVal value As Integer)
      m_bUsePoints(index) = value
    End Sub
  End Class

  Public Class MArgsRhinoSweep2
    Public m_rail_curves As MRhinoPolyEdge() = New MRhinoPolyEdge(1) {}
    Public m_bClosed As Boolean
    Public m_rail_params As Arraydouble() = {New Arraydouble(), New Arraydouble()}
    Public m_shape_curves As OnCurve()
    Public m_angle_tolerance As Double
    Public m_simplify As Integer
    Public m_bSimpleSweep As Boolean
    Public m_bSameHeight As Boolean
  End Class

  Public Class MRhinoObjectAttributes
    Public m_wire_density As Integer = 1

    Public Sub New()
    End Sub
    Public Sub New(ByVal other As MRhinoObjectAttributes)
      m_wire_density = other.m_wire_density
    End Sub
  End Class

  ''' <summary>A brep held as a document object, for its wireframe.</summary>
  Public Class MRhinoBrepObject
    Private m_brep As OnBrep
    Private m_attributes As New MRhinoObjectAttributes()

    Public Sub SetBrep(ByVal brep As OnBrep)
      m_brep = brep
    End Sub
    Public Function Attributes() As MRhinoObjectAttributes
      Return m_attributes
    End Function
    Public Function ModifyAttributes(ByVal attributes As MRhinoObjectAttributes) As Boolean
      m_attributes = New MRhinoObjectAttributes(attributes)
      Return True
    End Function

    ''' <summary>The edges, plus density isocurves per direction on each face when the density is above 0.</summary>
    Public Function GetWireframeCurves(ByRef curves As OnCurve()) As Integer
      curves = Nothing
      If m_brep Is Nothing Then Return 0
      Dim list As New List(Of OnCurve)
      For Each e As OnBrepEdge In m_brep.m_E
        list.Add(e.DuplicateCurve())
      Next
      Dim d As Integer = m_attributes.m_wire_density
      If d > 0 Then
        For Each f As OnBrepFace In m_brep.m_F
          For dir As Integer = 0 To 1
            For k As Integer = 1 To d
              list.AddRange(IsoCurves(f, dir, f.Domain(dir).ParameterAt(k / (d + 1))))
            Next
          Next
        Next
      End If
      If list.Count = 0 Then Return 0
      curves = list.ToArray()
      Return list.Count
    End Function

    ''' <summary>
    ''' The face's isocurve at a constant parameter in one direction (u when dir is 0), through the
    ''' surface's grid parameters in the other; on a trimmed face only the stretches inside its loops.
    ''' </summary>
    Private Shared Function IsoCurves(ByVal f As OnBrepFace, ByVal dir As Integer, ByVal c As Double) As List(Of OnCurve)
      Dim s As OnSurface = f.SurfaceOf()
      Dim grid As List(Of Double) = If(dir = 0, s.m_v, s.m_u)
      Dim lo As Double = grid(0), hi As Double = grid(grid.Count - 1)
      ' Where the line crosses the loops, in the running parameter.
      Dim cuts As New List(Of Double) From {lo, hi}
      For Each lp As List(Of On3dPoint) In f.m_loops
        For i As Integer = 0 To lp.Count - 2
          Dim a0 As Double = If(dir = 0, lp(i).x, lp(i).y), a1 As Double = If(dir = 0, lp(i + 1).x, lp(i + 1).y)
          Dim b0 As Double = If(dir = 0, lp(i).y, lp(i).x), b1 As Double = If(dir = 0, lp(i + 1).y, lp(i + 1).x)
          If (a0 - c) * (a1 - c) < 0 Then cuts.Add(b0 + (c - a0) / (a1 - a0) * (b1 - b0))
        Next
      Next
      cuts.Sort()
      Dim r As New List(Of OnCurve)
      For i As Integer = 0 To cuts.Count - 2
        Dim t0 As Double = Math.Max(lo, cuts(i)), t1 As Double = Math.Min(hi, cuts(i + 1))
        If t1 - t0 <= 1.0E-12 Then Continue For
        Dim m As Double = 0.5 * (t0 + t1)
        If f.m_loops.Count > 0 AndAlso Not If(dir = 0, f.ContainsUV(c, m), f.ContainsUV(m, c)) Then Continue For
        Dim ts As New List(Of Double) From {t0}
        For Each t As Double In grid
          If t > t0 AndAlso t < t1 Then ts.Add(t)
        Next
        ts.Add(t1)
        Dim pts As New List(Of On3dPoint)
        For Each t As Double In ts
          pts.Add(If(dir = 0, s.PointAt(c, t), s.PointAt(t, c)))
        Next
        r.Add(New OnCurve(pts))
      Next
      Return r
    End Function
  End Class

  Partial Public Class RhUtil
    Private Shared ReadOnly m_app As New MRhinoApp()

    Public Shared Function RhinoApp() As MRhinoApp
      Return m_app
    End Function
  End Class

End Namespace
