' Stand-in for the node editor's SDK (Grasshopper.Kernel.Types): the data ("goo") that flows between
' parameters, wrapping the CAD stand-in's geometry.

Imports RMA.Rhino
Imports GH_IO.Serialization

Namespace Grasshopper.Kernel.Types

  Public Interface IGH_GooProxy
  End Interface

  Public Interface IGH_Goo
    Function Duplicate() As IGH_Goo
    Function EmitProxy() As IGH_GooProxy
    ReadOnly Property IsValid() As Boolean
    ReadOnly Property TypeDescription() As String
    ReadOnly Property TypeName() As String
    Function CastFrom(ByVal source As Object) As Boolean
    Function CastTo(Of T)(ByRef target As T) As Boolean
  End Interface

  Public Interface IGH_GeometricGoo
    Inherits IGH_Goo
    ReadOnly Property Boundingbox() As OnBoundingBox
  End Interface

  Public MustInherit Class GH_Goo
    Implements IGH_Goo

    Public MustOverride Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
    Public MustOverride ReadOnly Property IsValid() As Boolean Implements IGH_Goo.IsValid
    Public MustOverride ReadOnly Property TypeDescription() As String Implements IGH_Goo.TypeDescription
    Public MustOverride ReadOnly Property TypeName() As String Implements IGH_Goo.TypeName

    ''' <summary>
    ''' Neither this base nor any goo type in this stub returns a proxy, so a property grid shown
    ''' over one of these goo types gets nothing to display. In the SDK, the basic goo types such as
    ''' numbers, integers, booleans and points return an editable proxy.
    ''' </summary>
    Public Overridable Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return Nothing
    End Function
    Public Overridable Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      Return False
    End Function
    ''' <summary>
    ''' No goo type in this stub overrides CastTo or implements it as anything but False, so a value
    ''' leaves a goo only through the other side's CastFrom or through GH_GooConvert. In the SDK,
    ''' goo types such as numbers cast themselves to related targets like integers or plain doubles.
    ''' </summary>
    Public Overridable Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
      Return False
    End Function
    ''' <summary>
    ''' No goo type in this stub overrides Write or Read, so a number, point or curve writes nothing
    ''' and reads back unchanged. In the SDK, each of these goo types stores its value through the
    ''' writer and restores it through the reader.
    ''' </summary>
    Public Overridable Function Write(ByVal writer As GH_IWriter) As Boolean
      Return True
    End Function
    Public Overridable Function Read(ByVal reader As GH_IReader) As Boolean
      Return True
    End Function
  End Class

  ''' <summary>Property-grid face of a goo: its setters write into the owner.</summary>
  Public Class GH_GooProxy(Of T)
    Implements IGH_GooProxy

    Protected m_owner As T

    Public Sub New(ByVal owner As T)
      m_owner = owner
    End Sub

    Public Overridable ReadOnly Property IsParsable() As Boolean
      Get
        Return True
      End Get
    End Property
  End Class

  Public MustInherit Class GH_GeometricGoo
    Inherits GH_Goo
    Implements IGH_GeometricGoo

    Public MustOverride ReadOnly Property Boundingbox() As OnBoundingBox Implements IGH_GeometricGoo.Boundingbox
  End Class

  Public Class GH_Number
    Inherits GH_Goo
    Public Value As Double

    Public Sub New()
    End Sub
    Public Sub New(ByVal v As Double)
      Value = v
    End Sub
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Number(Value)
    End Function
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Return GH_GooConvert.ToDouble(source, Value)
    End Function
    Public Overrides Function ToString() As String
      Return GH_GooConvert.Fmt(Value)
    End Function
    ''' <summary>
    ''' In this stub only NaN is rejected, so infinities count as valid numbers. The SDK's number
    ''' goo also treats non-finite values as invalid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return Not Double.IsNaN(Value)
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A number"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Number"
      End Get
    End Property
  End Class

  Public Class GH_Integer
    Inherits GH_Goo
    Public Value As Integer

    Public Sub New()
    End Sub
    Public Sub New(ByVal v As Integer)
      Value = v
    End Sub
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Integer(Value)
    End Function
    ''' <summary>From integers, booleans and numbers (rounded).</summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Dim d As Double
      If Not GH_GooConvert.ToDouble(source, d) Then Return False
      Value = CInt(Math.Round(d))
      Return True
    End Function
    Public Overrides Function ToString() As String
      Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return True
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "An integer"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Integer"
      End Get
    End Property
  End Class

  Public Class GH_Boolean
    Inherits GH_Goo
    Public Value As Boolean

    Public Sub New()
    End Sub
    Public Sub New(ByVal v As Boolean)
      Value = v
    End Sub
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Boolean(Value)
    End Function
    ''' <summary>From booleans, and from numbers (non-zero is True).</summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is String Then Return Boolean.TryParse(CStr(source), Value)
      Dim d As Double
      If Not GH_GooConvert.ToDouble(source, d) Then Return False
      Value = (d <> 0)
      Return True
    End Function
    Public Overrides Function ToString() As String
      Return If(Value, "True", "False")
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return True
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A boolean"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Boolean"
      End Get
    End Property
  End Class

  Public Class GH_Point
    Inherits GH_GeometricGoo
    Public Point As On3dPoint

    Public Sub New()
    End Sub
    Public Sub New(ByVal p As IOn3dPoint)
      Point = New On3dPoint(p)
    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
      Point = New On3dPoint(x, y, z)
    End Sub
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Point(Point)
    End Function
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is GH_Point Then source = CType(source, GH_Point).Point
      If TypeOf source Is GH_Vector Then source = CType(source, GH_Vector).Value
      If TypeOf source Is IOn3dPoint Then
        Point = New On3dPoint(CType(source, IOn3dPoint))
        Return True
      End If
      If TypeOf source Is On3dVector Then
        Dim v As On3dVector = CType(source, On3dVector)
        Point = New On3dPoint(v.x, v.y, v.z)
        Return True
      End If
      Return False
    End Function
    Public Overrides Function ToString() As String
      Return If(Point Is Nothing, "Null point", Point.ToString())
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return Point IsNot Nothing
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A 3D point"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Point"
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox() As OnBoundingBox
      Get
        Return New OnBoundingBox(Point, Point)
      End Get
    End Property
  End Class

  Public Class GH_Vector
    Inherits GH_Goo
    Public Value As On3dVector

    Public Sub New()
    End Sub
    Public Sub New(ByVal v As On3dVector)
      Value = New On3dVector(v)
    End Sub
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Vector(Value)
    End Function
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is GH_Vector Then source = CType(source, GH_Vector).Value
      If TypeOf source Is GH_Point Then source = CType(source, GH_Point).Point
      If TypeOf source Is On3dVector Then
        Value = New On3dVector(CType(source, On3dVector))
        Return True
      End If
      If TypeOf source Is IOn3dPoint Then
        Dim p As IOn3dPoint = CType(source, IOn3dPoint)
        Value = New On3dVector(p.x, p.y, p.z)
        Return True
      End If
      Return False
    End Function
    Public Overrides Function ToString() As String
      Return If(Value Is Nothing, "Null vector", Value.ToString())
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return Value IsNot Nothing
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A 3D vector"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Vector"
      End Get
    End Property
  End Class

  Public Class GH_Curve
    Inherits GH_GeometricGoo
    Public Curve As OnCurve

    Public Sub New()
    End Sub
    Public Sub New(ByVal c As IOnCurve)
      If c IsNot Nothing Then Curve = c.DuplicateCurve()
    End Sub
    Public Function LoadGeometry() As Boolean
      Return Curve IsNot Nothing
    End Function
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Curve(Curve)
    End Function
    ''' <summary>From curves (copied) and lines (as two-point curves).</summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is GH_Curve Then source = CType(source, GH_Curve).Curve
      If TypeOf source Is IOnCurve Then
        Curve = CType(source, IOnCurve).DuplicateCurve()
        Return True
      End If
      If TypeOf source Is IOnLine Then
        Curve = New OnLineCurve(CType(source, IOnLine))
        Return True
      End If
      Return False
    End Function
    Public Overrides Function ToString() As String
      Return If(Curve Is Nothing, "Null curve", Curve.ToString())
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return Curve IsNot Nothing AndAlso Curve.IsValid()
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A curve"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Curve"
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox() As OnBoundingBox
      Get
        ' In this stub a goo with no curve throws here, where the SDK's curve goo returns an empty
        ' box instead.
        Return Curve.BoundingBox()
      End Get
    End Property
  End Class

  ''' <summary>A surface, held as a brep of one face.</summary>
  Public Class GH_Surface
    Inherits GH_GeometricGoo
    Public BRep As OnBrep

    Public Sub New()
    End Sub
    Public Sub New(ByVal s As IOnSurface)
      BRep = s.BrepForm()
    End Sub
    Public Sub New(ByVal b As IOnBrep)
      BRep = New OnBrep(b)
    End Sub
    Public ReadOnly Property Face() As OnBrepFace
      Get
        Return BRep.m_F(0)
      End Get
    End Property
    Public ReadOnly Property Surface() As OnSurface
      Get
        Return BRep.m_S(BRep.m_F(0).m_si)
      End Get
    End Property
    Public ReadOnly Property Trimmed() As Boolean
      Get
        Return BRep.m_F(0).m_loops.Count > 0
      End Get
    End Property
    Public Function LoadGeometry() As Boolean
      Return BRep IsNot Nothing
    End Function
    Public Function DuplicateSurfaceGeometry() As GH_Surface
      Return New GH_Surface(BRep)
    End Function
    Public Overrides Function Duplicate() As IGH_Goo
      Return DuplicateSurfaceGeometry()
    End Function
    ''' <summary>From surfaces, spheres, faces, and breps of one face (copied).</summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is GH_Surface Then source = CType(source, GH_Surface).BRep
      If TypeOf source Is GH_Brep Then source = CType(source, GH_Brep).BRep
      If TypeOf source Is OnSphere Then source = CType(source, OnSphere).SurfaceForm()
      If TypeOf source Is IOnBrepFace Then
        BRep = CType(source, IOnBrepFace).BrepForm()
        Return BRep IsNot Nothing
      End If
      If TypeOf source Is IOnSurface Then
        BRep = CType(source, IOnSurface).BrepForm()
        Return BRep IsNot Nothing
      End If
      If TypeOf source Is IOnBrep AndAlso CType(source, IOnBrep).m_F.Count = 1 Then
        BRep = New OnBrep(CType(source, IOnBrep))
        Return True
      End If
      Return False
    End Function
    Public Overrides Function ToString() As String
      Return GH_GooConvert.BrepText(If(BRep IsNot Nothing AndAlso BRep.m_F.Count > 0 AndAlso Trimmed, "Trimmed surface", "Surface"), BRep)
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return BRep IsNot Nothing AndAlso BRep.IsValid()
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A surface"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Surface"
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox() As OnBoundingBox
      Get
        ' As with the curve goo, a missing brep throws here in this stub, where the SDK returns an
        ' empty box.
        Return BRep.BoundingBox()
      End Get
    End Property
  End Class

  Public Class GH_Brep
    Inherits GH_GeometricGoo
    Public BRep As OnBrep

    Public Sub New()
    End Sub
    Public Sub New(ByVal b As IOnBrep)
      BRep = New OnBrep(b)
    End Sub
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Brep(BRep)
    End Function
    ''' <summary>From breps, surfaces, spheres and boxes (copied).</summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is GH_Brep Then source = CType(source, GH_Brep).BRep
      If TypeOf source Is GH_Surface Then source = CType(source, GH_Surface).BRep
      If TypeOf source Is OnSphere Then source = CType(source, OnSphere).SurfaceForm()
      If TypeOf source Is GH_Box Then
        BRep = CType(source, GH_Box).BrepForm()
        Return True
      End If
      If TypeOf source Is IOnBrep Then
        BRep = New OnBrep(CType(source, IOnBrep))
        Return True
      End If
      If TypeOf source Is IOnSurface Then
        BRep = CType(source, IOnSurface).BrepForm()
        Return BRep IsNot Nothing
      End If
      Return False
    End Function
    Public Overrides Function ToString() As String
      Return GH_GooConvert.BrepText("Brep", BRep)
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return BRep IsNot Nothing AndAlso BRep.IsValid()
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A boundary representation"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Brep"
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox() As OnBoundingBox
      Get
        ' A missing brep throws here in this stub, where the SDK's brep goo returns an empty box.
        Return BRep.BoundingBox()
      End Get
    End Property
  End Class

  ''' <summary>A box: a plane and an interval along each of its axes.</summary>
  Public Class GH_Box
    Inherits GH_GeometricGoo
    Public Plane As OnPlane = New OnPlane()
    Public X As OnInterval = New OnInterval(0, 1)
    Public Y As OnInterval = New OnInterval(0, 1)
    Public Z As OnInterval = New OnInterval(0, 1)

    Public Sub New()
    End Sub
    ''' <summary>The world-aligned box between two corners.</summary>
    Public Sub New(ByVal a As IOn3dPoint, ByVal b As IOn3dPoint)
      X = New OnInterval(Math.Min(a.x, b.x), Math.Max(a.x, b.x))
      Y = New OnInterval(Math.Min(a.y, b.y), Math.Max(a.y, b.y))
      Z = New OnInterval(Math.Min(a.z, b.z), Math.Max(a.z, b.z))
    End Sub

    ''' <summary>A brep of the six sides: one plane surface each, facing out, then the topology rebuilt.</summary>
    Public Function BrepForm() As OnBrep
      Dim ax As On3dVector = Plane.xaxis, ay As On3dVector = Plane.yaxis, az As On3dVector = Plane.zaxis
      Dim b As New OnBrep()
      ' Each side: its origin, two in-plane axes whose cross product points out, and their intervals.
      AddSide(b, Plane.PointAt(0, 0, Z.Min()), ay, ax, Y, X)
      AddSide(b, Plane.PointAt(0, 0, Z.Max()), ax, ay, X, Y)
      AddSide(b, Plane.PointAt(0, Y.Min(), 0), ax, az, X, Z)
      AddSide(b, Plane.PointAt(0, Y.Max(), 0), az, ax, Z, X)
      AddSide(b, Plane.PointAt(X.Min(), 0, 0), az, ay, Z, Y)
      AddSide(b, Plane.PointAt(X.Max(), 0, 0), ay, az, Y, Z)
      b.RebuildTopology()
      Return b
    End Function

    Private Shared Sub AddSide(ByVal b As OnBrep, ByVal origin As On3dPoint, ByVal s As On3dVector, ByVal t As On3dVector, ByVal si As OnInterval, ByVal ti As OnInterval)
      Dim srf As New OnPlaneSurface(New OnPlane(origin, s, t))
      srf.SetExtents(0, si)
      srf.SetExtents(1, ti)
      b.NewFace(b.AddSurface(srf))
    End Sub

    ''' <summary>From boxes, and from bounding boxes as world-aligned boxes.</summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If TypeOf source Is GH_Box Then
        Dim o As GH_Box = CType(source, GH_Box).DuplicateBoxGeometry()
        Plane = o.Plane : X = o.X : Y = o.Y : Z = o.Z
        Return True
      End If
      If TypeOf source Is IOnBoundingBox AndAlso CType(source, IOnBoundingBox).IsValid() Then
        Dim bb As IOnBoundingBox = CType(source, IOnBoundingBox)
        Dim o As New GH_Box(bb.m_min, bb.m_max)
        Plane = o.Plane : X = o.X : Y = o.Y : Z = o.Z
        Return True
      End If
      Return False
    End Function
    Public Overrides Function ToString() As String
      Dim text As String = String.Format("Box {0}", Boundingbox)
      If Plane.zaxis.z < 1 - 0.000000001 OrElse Plane.xaxis.x < 1 - 0.000000001 Then text &= " on plane " & Plane.ToString()
      Return text
    End Function

    Public Function DuplicateBoxGeometry() As GH_Box
      Dim b As New GH_Box()
      b.Plane = New OnPlane(Plane)
      b.X = New OnInterval(X) : b.Y = New OnInterval(Y) : b.Z = New OnInterval(Z)
      Return b
    End Function
    Public Function Transform(ByVal xform As OnXform) As Boolean
      Return Plane.Transform(xform)
    End Function
    Public Overrides Function Duplicate() As IGH_Goo
      Return DuplicateBoxGeometry()
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return X.Length() <> 0 AndAlso Y.Length() <> 0 AndAlso Z.Length() <> 0
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A box"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Box"
      End Get
    End Property
    Public Overrides ReadOnly Property Boundingbox() As OnBoundingBox
      Get
        Dim bb As New OnBoundingBox()
        For Each a As Double In X.m_t
          For Each b As Double In Y.m_t
            For Each c As Double In Z.m_t
              bb.Grow(Plane.PointAt(a, b, c))
            Next
          Next
        Next
        Return bb
      End Get
    End Property
  End Class

  Public Class GH_Plane
    Inherits OnPlane
    Implements IGH_GeometricGoo

    Public Sub New()
    End Sub
    Public Sub New(ByVal p As IOnPlane)
      MyBase.New(p)
    End Sub
    Public Function DuplicatePlaneGeometry() As GH_Plane
      Return New GH_Plane(Me)
    End Function
    Public Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
      Return DuplicatePlaneGeometry()
    End Function
    Public Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return Nothing
    End Function
    Public ReadOnly Property IsValid() As Boolean Implements IGH_Goo.IsValid
      Get
        Return zaxis.Length() > 0
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IGH_Goo.TypeDescription
      Get
        Return "A plane"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IGH_Goo.TypeName
      Get
        Return "Plane"
      End Get
    End Property
    ''' <summary>From planes (copied).</summary>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      If Not TypeOf source Is IOnPlane Then Return False
      Dim p As IOnPlane = CType(source, IOnPlane)
      origin = New On3dPoint(p.origin)
      xaxis = New On3dVector(p.xaxis) : yaxis = New On3dVector(p.yaxis) : zaxis = New On3dVector(p.zaxis)
      UpdateEquation()
      Return True
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
      Return False
    End Function
    Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IGH_GeometricGoo.Boundingbox
      Get
        Return New OnBoundingBox(origin, origin)
      End Get
    End Property
  End Class

  Public Class GH_Line
    Inherits OnLine
    Implements IGH_GeometricGoo

    Public Sub New()
    End Sub
    Public Sub New(ByVal l As IOnLine)
      MyBase.New(l)
    End Sub
    Public Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
      Return New GH_Line(Me)
    End Function
    Public Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return Nothing
    End Function
    Public ReadOnly Property IsValid() As Boolean Implements IGH_Goo.IsValid
      Get
        Return Length() > 0
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IGH_Goo.TypeDescription
      Get
        Return "A line"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IGH_Goo.TypeName
      Get
        Return "Line"
      End Get
    End Property
    ''' <summary>From lines, and from curves as the segment between their ends.</summary>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      If TypeOf source Is GH_Curve Then source = CType(source, GH_Curve).Curve
      If TypeOf source Is IOnLine Then
        from = New On3dPoint(CType(source, IOnLine).from) : [to] = New On3dPoint(CType(source, IOnLine).[to])
        Return True
      End If
      If TypeOf source Is IOnCurve Then
        from = CType(source, IOnCurve).PointAtStart() : [to] = CType(source, IOnCurve).PointAtEnd()
        Return True
      End If
      Return False
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
      Return False
    End Function
    Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IGH_GeometricGoo.Boundingbox
      Get
        Return New OnBoundingBox({from, [to]})
      End Get
    End Property
  End Class

  Public Class GH_Interval
    Inherits OnInterval
    Implements IGH_Goo

    Public Sub New()
    End Sub
    Public Sub New(ByVal i As OnInterval)
      MyBase.New(i)
    End Sub
    Public Function Duplicate() As IGH_Goo Implements IGH_Goo.Duplicate
      Return New GH_Interval(Me)
    End Function
    Public Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return Nothing
    End Function
    Public ReadOnly Property IsValid() As Boolean Implements IGH_Goo.IsValid
      Get
        Return Not (Double.IsNaN(m_t(0)) OrElse Double.IsNaN(m_t(1)))
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IGH_Goo.TypeDescription
      Get
        Return "A numeric interval"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IGH_Goo.TypeName
      Get
        Return "Interval"
      End Get
    End Property
    ''' <summary>From intervals (copied).</summary>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      If Not TypeOf source Is OnInterval Then Return False
      m_t(0) = CType(source, OnInterval).m_t(0) : m_t(1) = CType(source, OnInterval).m_t(1)
      Return True
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
      Return False
    End Function
  End Class

  Public Class GH_Interval2D
    Inherits GH_Goo
    Public U As OnInterval = New OnInterval(0, 1)
    Public V As OnInterval = New OnInterval(0, 1)

    Public Sub New()
    End Sub
    Public Sub New(ByVal u As OnInterval, ByVal v As OnInterval)
      Me.U = New OnInterval(u) : Me.V = New OnInterval(v)
    End Sub
    Public ReadOnly Property U0() As Double
      Get
        Return U.m_t(0)
      End Get
    End Property
    Public ReadOnly Property U1() As Double
      Get
        Return U.m_t(1)
      End Get
    End Property
    Public ReadOnly Property V0() As Double
      Get
        Return V.m_t(0)
      End Get
    End Property
    Public ReadOnly Property V1() As Double
      Get
        Return V.m_t(1)
      End Get
    End Property
    Public Sub MakeIncreasing(ByVal dir As Integer)
      If dir = 0 Then U.MakeIncreasing() Else V.MakeIncreasing()
    End Sub
    Public Function DuplicateInterval() As GH_Interval2D
      Return New GH_Interval2D(U, V)
    End Function
    Public Overrides Function Duplicate() As IGH_Goo
      Return DuplicateInterval()
    End Function
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      If Not TypeOf source Is GH_Interval2D Then Return False
      U = New OnInterval(CType(source, GH_Interval2D).U) : V = New OnInterval(CType(source, GH_Interval2D).V)
      Return True
    End Function
    Public Overrides Function ToString() As String
      Return String.Format("U: {0}, V: {1}", U, V)
    End Function
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return True
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A two-dimensional interval"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Domain²"
      End Get
    End Property
  End Class

  ''' <summary>The conversions the solve machinery makes between goo, numbers and raw geometry.</summary>
  Friend Class GH_GooConvert

    ''' <summary>A number rounded to four decimals, without trailing zeros.</summary>
    Public Shared Function Fmt(ByVal d As Double) As String
      Dim r As Double = Math.Round(d, 4)
      If r = 0 Then r = 0
      Return r.ToString("0.####", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A number from number, integer or boolean goo, or from a plain number, boolean or text.</summary>
    Public Shared Function ToDouble(ByVal source As Object, ByRef value As Double) As Boolean
      If TypeOf source Is GH_Number Then source = CType(source, GH_Number).Value
      If TypeOf source Is GH_Integer Then source = CType(source, GH_Integer).Value
      If TypeOf source Is GH_Boolean Then source = CType(source, GH_Boolean).Value
      If TypeOf source Is Boolean Then
        value = If(CBool(source), 1.0, 0.0)
        Return True
      End If
      If TypeOf source Is Double OrElse TypeOf source Is Single OrElse TypeOf source Is Integer OrElse TypeOf source Is Long OrElse TypeOf source Is Short OrElse TypeOf source Is Decimal Then
        value = CDbl(source)
        Return True
      End If
      If TypeOf source Is String Then Return Double.TryParse(CStr(source), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value)
      Return False
    End Function

    ''' <summary>Raw geometry as the goo that holds it; Nothing for anything else.</summary>
    Public Shared Function GeometryGoo(ByVal value As Object) As IGH_Goo
      If TypeOf value Is IGH_GeometricGoo Then Return CType(value, IGH_Goo)
      Dim goo As GH_Goo = Nothing
      If TypeOf value Is IOnBrep Then
        goo = New GH_Brep()
      ElseIf TypeOf value Is IOnSurface OrElse TypeOf value Is OnSphere OrElse TypeOf value Is IOnBrepFace Then
        goo = New GH_Surface()
      ElseIf TypeOf value Is IOnCurve Then
        goo = New GH_Curve()
      ElseIf TypeOf value Is IOn3dPoint Then
        goo = New GH_Point()
      ElseIf TypeOf value Is IOnPlane Then
        Dim pl As New GH_Plane()
        If pl.CastFrom(value) Then Return pl
      ElseIf TypeOf value Is IOnLine Then
        Dim ln As New GH_Line()
        If ln.CastFrom(value) Then Return ln
      End If
      If goo IsNot Nothing AndAlso goo.CastFrom(value) Then Return goo
      Return Nothing
    End Function

    ''' <summary>
    ''' The goo as the asked type: the goo itself (geometry copied), a number, integer or boolean from
    ''' number, integer or boolean goo, raw geometry (a copy) from its goo, or a new goo of the asked
    ''' type cast from it.
    ''' </summary>
    Public Shared Function TryConvert(ByVal goo As IGH_Goo, ByVal target As Type, ByRef result As Object) As Boolean
      If goo Is Nothing Then Return False
      If target.IsInstanceOfType(goo) Then
        result = If(TypeOf goo Is IGH_GeometricGoo, goo.Duplicate(), goo)
        Return True
      End If
      Dim d As Double
      If target Is GetType(Double) OrElse target Is GetType(Integer) OrElse target Is GetType(Boolean) Then
        If TypeOf goo Is GH_Number OrElse TypeOf goo Is GH_Integer OrElse TypeOf goo Is GH_Boolean Then
          ToDouble(goo, d)
          If target Is GetType(Double) Then result = d
          If target Is GetType(Integer) Then result = CInt(Math.Round(d))
          If target Is GetType(Boolean) Then result = (d <> 0)
          Return True
        End If
        Return False
      End If
      If target Is GetType(String) Then
        result = goo.ToString()
        Return True
      End If
      Dim raw As Object = RawGeometry(goo, target)
      If raw IsNot Nothing Then
        result = raw
        Return True
      End If
      If GetType(IGH_Goo).IsAssignableFrom(target) AndAlso Not target.IsAbstract AndAlso Not target.IsInterface AndAlso target.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
        Dim g As IGH_Goo = CType(Activator.CreateInstance(target), IGH_Goo)
        If g.CastFrom(goo) Then
          result = g
          Return True
        End If
      End If
      Return False
    End Function

    ''' <summary>A copy of the geometry the goo holds, when it is of the asked type.</summary>
    Private Shared Function RawGeometry(ByVal goo As IGH_Goo, ByVal target As Type) As Object
      If TypeOf goo Is GH_Curve AndAlso CType(goo, GH_Curve).Curve IsNot Nothing Then
        If target.IsInstanceOfType(CType(goo, GH_Curve).Curve) Then Return CType(goo, GH_Curve).Curve.DuplicateCurve()
      ElseIf TypeOf goo Is GH_Line Then
        If target.IsAssignableFrom(GetType(OnLineCurve)) Then Return New OnLineCurve(CType(goo, GH_Line))
      ElseIf TypeOf goo Is GH_Surface AndAlso CType(goo, GH_Surface).BRep IsNot Nothing Then
        Dim s As GH_Surface = CType(goo, GH_Surface)
        If target.IsAssignableFrom(GetType(OnBrep)) Then Return New OnBrep(s.BRep)
        If target.IsInstanceOfType(s.Surface) Then
          Dim copy As OnSurface = s.Surface.DuplicateSurface()
          If target.IsInstanceOfType(copy) Then Return copy
          Return s.Surface
        End If
      ElseIf TypeOf goo Is GH_Brep AndAlso CType(goo, GH_Brep).BRep IsNot Nothing Then
        If target.IsAssignableFrom(GetType(OnBrep)) Then Return New OnBrep(CType(goo, GH_Brep).BRep)
      ElseIf TypeOf goo Is GH_Point AndAlso CType(goo, GH_Point).Point IsNot Nothing Then
        If target.IsAssignableFrom(GetType(On3dPoint)) Then Return New On3dPoint(CType(goo, GH_Point).Point)
      ElseIf TypeOf goo Is GH_Vector AndAlso CType(goo, GH_Vector).Value IsNot Nothing Then
        If target.IsAssignableFrom(GetType(On3dVector)) Then Return New On3dVector(CType(goo, GH_Vector).Value)
      ElseIf TypeOf goo Is GH_Box Then
        If target.IsAssignableFrom(GetType(OnBrep)) Then Return CType(goo, GH_Box).BrepForm()
        If target.IsAssignableFrom(GetType(OnBoundingBox)) Then Return CType(goo, GH_Box).Boundingbox
      End If
      Return Nothing
    End Function

    ''' <summary>Faces, edges, open or closed, area, volume when closed, and bounding box.</summary>
    Public Shared Function BrepText(ByVal kind As String, ByVal b As OnBrep) As String
      If b Is Nothing Then Return "Null " & kind.ToLowerInvariant()
      Dim parts As New List(Of String)
      parts.Add(String.Format("{0} face{1}", b.m_F.Count, If(b.m_F.Count = 1, "", "s")))
      parts.Add(String.Format("{0} edge{1}", b.m_E.Count, If(b.m_E.Count = 1, "", "s")))
      Dim closed As Boolean = b.IsSolid()
      parts.Add(If(closed, "closed", "open"))
      parts.Add("area " & Fmt(b.Area()))
      If closed Then parts.Add("volume " & Fmt(b.Volume()))
      Dim bb As OnBoundingBox = b.BoundingBox()
      Return String.Format("{0} ({1}) box {2} - {3}", kind, String.Join(", ", parts.ToArray()), PointText(bb.m_min), PointText(bb.m_max))
    End Function

    Private Shared Function PointText(ByVal p As IOn3dPoint) As String
      Return String.Format("{{{0}, {1}, {2}}}", Fmt(p.x), Fmt(p.y), Fmt(p.z))
    End Function
  End Class

End Namespace
