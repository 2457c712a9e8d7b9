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

    Public Overridable Function EmitProxy() As IGH_GooProxy Implements IGH_Goo.EmitProxy
      Return Nothing
    End Function
    Public Overridable Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      Return False
    End Function
    Public Overridable Function CastTo(Of T)(ByRef target As T) As Boolean Implements IGH_Goo.CastTo
      Return False
    End Function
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
        Return BRep.BoundingBox()
      End Get
    End Property

    Public Shared Widening Operator CType(ByVal goo As GH_Brep) As OnBrep
      Return goo.BRep
    End Operator
  End Class

  ''' <summary>A box: a plane and an interval along each of its axes.</summary>
  Public Class GH_Box
    Inherits GH_GeometricGoo
    Public Plane As OnPlane = New OnPlane()
    Public X As OnInterval = New OnInterval(0, 1)
    Public Y As OnInterval = New OnInterval(0, 1)
    Public Z As OnInterval = New OnInterval(0, 1)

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
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      Return False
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
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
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
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IGH_Goo.CastFrom
      Return False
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

End Namespace
