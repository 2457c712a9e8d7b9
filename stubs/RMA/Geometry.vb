' Stand-in for the CAD system's SDK (RMA.OpenNURBS): plain points, vectors, intervals, planes,
' transforms, bounding boxes, lines, circles, arcs and spheres, computed exactly.

Namespace RMA.OpenNURBS

  ''' <summary>
  ''' Points and vectors combine through operators, with a point minus a point giving a vector and a
  ''' point plus a vector giving a point, and the other types are built from them. A plane holds an
  ''' origin, three axes and an equation that UpdateEquation rebuilds from the z axis and origin,
  ''' which the copying and axis-building constructors and Transform call after setting the axes.
  ''' OnXform makes 4 x 4 matrices from planes, translations and rotations and applies them to
  ''' points with a homogeneous divide. A bounding box starts with its minimum above its maximum, so
  ''' the first Grow sets both corners to that point and later points widen it.
  ''' </summary>
  Public Class IOn3dPoint
    Public x As Double
    Public y As Double
    Public z As Double

    Public Function DistanceTo(ByVal p As IOn3dPoint) As Double
      Return Math.Sqrt((p.x - x) * (p.x - x) + (p.y - y) * (p.y - y) + (p.z - z) * (p.z - z))
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("{{{0}, {1}, {2}}}", Fmt(x), Fmt(y), Fmt(z))
    End Function

    Friend Shared Function Fmt(ByVal d As Double) As String
      Dim r As Double = Math.Round(d, 6)
      If r = 0 Then r = 0
      Return r.ToString("0.######", Globalization.CultureInfo.InvariantCulture)
    End Function
  End Class

  Public Class On3dPoint
    Inherits IOn3dPoint

    Public Sub New()
    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
      Me.x = x : Me.y = y : Me.z = z
    End Sub
    Public Sub New(ByVal p As IOn3dPoint)
      Me.New(p.x, p.y, p.z)
    End Sub

    Public Shared Operator +(ByVal p As On3dPoint, ByVal v As On3dVector) As On3dPoint
      Return New On3dPoint(p.x + v.x, p.y + v.y, p.z + v.z)
    End Operator
    Public Shared Operator -(ByVal p As On3dPoint, ByVal v As On3dVector) As On3dPoint
      Return New On3dPoint(p.x - v.x, p.y - v.y, p.z - v.z)
    End Operator
    Public Shared Operator -(ByVal a As On3dPoint, ByVal b As On3dPoint) As On3dVector
      Return New On3dVector(a.x - b.x, a.y - b.y, a.z - b.z)
    End Operator
  End Class

  Public Class On3dVector
    Public x As Double
    Public y As Double
    Public z As Double

    Public Sub New()
    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
      Me.x = x : Me.y = y : Me.z = z
    End Sub
    Public Sub New(ByVal v As On3dVector)
      Me.New(v.x, v.y, v.z)
    End Sub

    Public Function Length() As Double
      Return Math.Sqrt(x * x + y * y + z * z)
    End Function

    Public Function Unitize() As Boolean
      Dim d As Double = Length()
      If d <= 1.0E-300 Then Return False
      x /= d : y /= d : z /= d
      Return True
    End Function

    Public Sub Reverse()
      x = -x : y = -y : z = -z
    End Sub

    ''' <summary>1 when parallel, -1 when anti-parallel, 0 otherwise, within the angle.</summary>
    Public Function IsParallelTo(ByVal v As On3dVector, ByVal angle_tolerance As Double) As Integer
      Dim la As Double = Length(), lb As Double = v.Length()
      If la <= 0 OrElse lb <= 0 Then Return 0
      Dim c As Double = (x * v.x + y * v.y + z * v.z) / (la * lb)
      Dim ct As Double = Math.Cos(angle_tolerance)
      If c >= ct Then Return 1
      If c <= -ct Then Return -1
      Return 0
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("{{{0}, {1}, {2}}}", IOn3dPoint.Fmt(x), IOn3dPoint.Fmt(y), IOn3dPoint.Fmt(z))
    End Function

    Public Shared Widening Operator CType(ByVal v As On3dVector) As On3dPoint
      Return New On3dPoint(v.x, v.y, v.z)
    End Operator
    Public Shared Operator +(ByVal a As On3dVector, ByVal b As On3dVector) As On3dVector
      Return New On3dVector(a.x + b.x, a.y + b.y, a.z + b.z)
    End Operator
    Public Shared Operator -(ByVal a As On3dVector, ByVal b As On3dVector) As On3dVector
      Return New On3dVector(a.x - b.x, a.y - b.y, a.z - b.z)
    End Operator
    Public Shared Operator -(ByVal a As On3dVector) As On3dVector
      Return New On3dVector(-a.x, -a.y, -a.z)
    End Operator
    Public Shared Operator *(ByVal a As On3dVector, ByVal d As Double) As On3dVector
      Return New On3dVector(a.x * d, a.y * d, a.z * d)
    End Operator
    Public Shared Operator *(ByVal d As Double, ByVal a As On3dVector) As On3dVector
      Return New On3dVector(a.x * d, a.y * d, a.z * d)
    End Operator
    ''' <summary>Dot product.</summary>
    Public Shared Operator *(ByVal a As On3dVector, ByVal b As On3dVector) As Double
      Return a.x * b.x + a.y * b.y + a.z * b.z
    End Operator
  End Class

  Public Class On3dPointArray
    Inherits List(Of On3dPoint)

    Public Sub New()
    End Sub
    Public Sub New(ByVal capacity As Integer)
      MyBase.New(Math.Max(capacity, 0))
    End Sub

    Public Sub Append(ByVal p As IOn3dPoint)
      Add(New On3dPoint(p))
    End Sub
  End Class

  Public Class ArrayOn3dPoint
    Inherits On3dPointArray

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub
  End Class

  Public Class Arrayint
    Inherits List(Of Integer)
  End Class

  Public Class OnUtil
    Public Shared Function ON_CrossProduct(ByVal a As On3dVector, ByVal b As On3dVector) As On3dVector
      Return New On3dVector(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x)
    End Function
  End Class

  Public Class OnInterval
    Public m_t As Double() = {0.0, 0.0}

    Public Sub New()
    End Sub
    Public Sub New(ByVal t0 As Double, ByVal t1 As Double)
      m_t(0) = t0 : m_t(1) = t1
    End Sub
    Public Sub New(ByVal other As OnInterval)
      Me.New(other.m_t(0), other.m_t(1))
    End Sub

    Public Function Min() As Double
      Return Math.Min(m_t(0), m_t(1))
    End Function
    Public Function Max() As Double
      Return Math.Max(m_t(0), m_t(1))
    End Function
    Public Function Mid() As Double
      Return 0.5 * (m_t(0) + m_t(1))
    End Function
    Public Function Length() As Double
      Return m_t(1) - m_t(0)
    End Function
    ''' <summary>The parameter at a normalised position: 0 gives m_t(0), 1 gives m_t(1).</summary>
    Public Function ParameterAt(ByVal normalized As Double) As Double
      Return (1.0 - normalized) * m_t(0) + normalized * m_t(1)
    End Function
    Public Function NormalizedParameterAt(ByVal t As Double) As Double
      If Length() = 0 Then Return 0
      Return (t - m_t(0)) / Length()
    End Function
    Public Function MakeIncreasing() As Boolean
      If m_t(0) > m_t(1) Then
        Dim t As Double = m_t(0) : m_t(0) = m_t(1) : m_t(1) = t
      End If
      Return m_t(0) < m_t(1)
    End Function

    Public Overrides Function ToString() As String
      Return IOn3dPoint.Fmt(m_t(0)) & " To " & IOn3dPoint.Fmt(m_t(1))
    End Function
  End Class

  Public Class IOnPlane
    Public origin As On3dPoint = New On3dPoint(0, 0, 0)
    Public xaxis As On3dVector = New On3dVector(1, 0, 0)
    Public yaxis As On3dVector = New On3dVector(0, 1, 0)
    Public zaxis As On3dVector = New On3dVector(0, 0, 1)
    ''' <summary>a, b, c, d of ax + by + cz + d = 0.</summary>
    Public plane_equation As Double() = {0.0, 0.0, 1.0, 0.0}

    Public Function PointAt(ByVal s As Double, ByVal t As Double) As On3dPoint
      Return origin + xaxis * s + yaxis * t
    End Function
    Public Function PointAt(ByVal s As Double, ByVal t As Double, ByVal c As Double) As On3dPoint
      Return origin + xaxis * s + yaxis * t + zaxis * c
    End Function

    Public Function ClosestPointTo(ByVal p As IOn3dPoint, ByRef s As Double, ByRef t As Double) As Boolean
      Dim v As On3dVector = New On3dPoint(p) - origin
      s = v * xaxis
      t = v * yaxis
      Return True
    End Function

    Public Function UpdateEquation() As Boolean
      plane_equation = {zaxis.x, zaxis.y, zaxis.z, -(zaxis.x * origin.x + zaxis.y * origin.y + zaxis.z * origin.z)}
      Return zaxis.Length() > 0
    End Function

    Public Function Transform(ByVal xform As OnXform) As Boolean
      Dim o As On3dPoint = xform.Apply(origin)
      Dim xa As On3dVector = xform.Apply(origin + xaxis) - o
      Dim ya As On3dVector = xform.Apply(origin + yaxis) - o
      Dim za As On3dVector = OnUtil.ON_CrossProduct(xa, ya)
      ya = OnUtil.ON_CrossProduct(za, xa)
      If Not (xa.Unitize() AndAlso ya.Unitize() AndAlso za.Unitize()) Then Return False
      origin = o : xaxis = xa : yaxis = ya : zaxis = za
      Return UpdateEquation()
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("O:{0} Z:{1}", origin, zaxis)
    End Function
  End Class

  Public Class OnPlane
    Inherits IOnPlane

    Public Sub New()
    End Sub
    Public Sub New(ByVal other As IOnPlane)
      origin = New On3dPoint(other.origin)
      xaxis = New On3dVector(other.xaxis)
      yaxis = New On3dVector(other.yaxis)
      zaxis = New On3dVector(other.zaxis)
      UpdateEquation()
    End Sub
    ''' <summary>Plane through a point with a normal; the x axis is any direction perpendicular to it.</summary>
    Public Sub New(ByVal o As IOn3dPoint, ByVal normal As On3dVector)
      Dim z As New On3dVector(normal)
      z.Unitize()
      Dim helper As On3dVector
      If Math.Abs(z.z) > 0.9 Then helper = New On3dVector(1, 0, 0) Else helper = New On3dVector(0, 0, 1)
      Dim x As On3dVector = OnUtil.ON_CrossProduct(helper, z)
      If Math.Abs(z.z) > 0.9 Then x = OnUtil.ON_CrossProduct(z, OnUtil.ON_CrossProduct(helper, z))
      x.Unitize()
      origin = New On3dPoint(o) : xaxis = x : zaxis = z
      yaxis = OnUtil.ON_CrossProduct(z, x)
      UpdateEquation()
    End Sub
    Public Sub New(ByVal o As IOn3dPoint, ByVal xdir As On3dVector, ByVal ydir As On3dVector)
      Dim x As New On3dVector(xdir)
      x.Unitize()
      Dim z As On3dVector = OnUtil.ON_CrossProduct(x, ydir)
      z.Unitize()
      origin = New On3dPoint(o) : xaxis = x : zaxis = z
      yaxis = OnUtil.ON_CrossProduct(z, x)
      UpdateEquation()
    End Sub

    Public Shared ReadOnly Property World_xy() As OnPlane
      Get
        Return New OnPlane()
      End Get
    End Property
  End Class

  ''' <summary>A 4 x 4 matrix acting on points as columns (x, y, z, 1).</summary>
  Public Class OnXform
    Public m_xform As Double(,) = New Double(3, 3) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}

    Public Sub New()
    End Sub
    Public Sub New(ByVal other As OnXform)
      m_xform = CType(other.m_xform.Clone(), Double(,))
    End Sub

    ''' <summary>Maps plane1 coordinates onto the same plane0 coordinates.</summary>
    Public Function ChangeBasis(ByVal plane0 As IOnPlane, ByVal plane1 As IOnPlane) As Boolean
      Dim inv As OnXform = FromPlane(plane1)
      If Not inv.Invert() Then Return False
      m_xform = Multiply(FromPlane(plane0), inv).m_xform
      Return True
    End Function

    ''' <summary>Projects along the plane's normal onto the plane.</summary>
    Public Sub PlanarProjection(ByVal plane As IOnPlane)
      Dim n As New On3dVector(plane.zaxis)
      n.Unitize()
      Dim nv As Double() = {n.x, n.y, n.z}
      Dim d As Double = n * (plane.origin - New On3dPoint(0, 0, 0))
      m_xform = New Double(3, 3) {}
      For i As Integer = 0 To 2
        For j As Integer = 0 To 2
          m_xform(i, j) = If(i = j, 1.0, 0.0) - nv(i) * nv(j)
        Next
        m_xform(i, 3) = d * nv(i)
      Next
      m_xform(3, 3) = 1
    End Sub

    Public Function Invert() As Boolean
      Dim a As Double(,) = CType(m_xform.Clone(), Double(,))
      Dim r As Double(,) = New Double(3, 3) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}
      For c As Integer = 0 To 3
        Dim p As Integer = c
        For i As Integer = c + 1 To 3
          If Math.Abs(a(i, c)) > Math.Abs(a(p, c)) Then p = i
        Next
        If Math.Abs(a(p, c)) < 1.0E-14 Then Return False
        For j As Integer = 0 To 3
          Dim t As Double = a(c, j) : a(c, j) = a(p, j) : a(p, j) = t
          t = r(c, j) : r(c, j) = r(p, j) : r(p, j) = t
        Next
        Dim f As Double = a(c, c)
        For j As Integer = 0 To 3
          a(c, j) /= f : r(c, j) /= f
        Next
        For i As Integer = 0 To 3
          If i <> c AndAlso a(i, c) <> 0 Then
            Dim g As Double = a(i, c)
            For j As Integer = 0 To 3
              a(i, j) -= g * a(c, j) : r(i, j) -= g * r(c, j)
            Next
          End If
        Next
      Next
      m_xform = r
      Return True
    End Function

    Public Function Apply(ByVal p As IOn3dPoint) As On3dPoint
      Dim m As Double(,) = m_xform
      Dim w As Double = m(3, 0) * p.x + m(3, 1) * p.y + m(3, 2) * p.z + m(3, 3)
      If w = 0 Then w = 1
      Return New On3dPoint((m(0, 0) * p.x + m(0, 1) * p.y + m(0, 2) * p.z + m(0, 3)) / w,
                           (m(1, 0) * p.x + m(1, 1) * p.y + m(1, 2) * p.z + m(1, 3)) / w,
                           (m(2, 0) * p.x + m(2, 1) * p.y + m(2, 2) * p.z + m(2, 3)) / w)
    End Function

    Public Shared Function Multiply(ByVal a As OnXform, ByVal b As OnXform) As OnXform
      Dim r As New OnXform()
      For i As Integer = 0 To 3
        For j As Integer = 0 To 3
          Dim s As Double = 0
          For k As Integer = 0 To 3
            s += a.m_xform(i, k) * b.m_xform(k, j)
          Next
          r.m_xform(i, j) = s
        Next
      Next
      Return r
    End Function

    ''' <summary>The matrix taking world coordinates (x, y, z) to plane.PointAt(x, y, z).</summary>
    Public Shared Function FromPlane(ByVal p As IOnPlane) As OnXform
      Dim r As New OnXform()
      r.m_xform = New Double(3, 3) {{p.xaxis.x, p.yaxis.x, p.zaxis.x, p.origin.x},
                                    {p.xaxis.y, p.yaxis.y, p.zaxis.y, p.origin.y},
                                    {p.xaxis.z, p.yaxis.z, p.zaxis.z, p.origin.z},
                                    {0, 0, 0, 1}}
      Return r
    End Function

    Public Sub Translation(ByVal v As On3dVector)
      m_xform = New Double(3, 3) {{1, 0, 0, v.x}, {0, 1, 0, v.y}, {0, 0, 1, v.z}, {0, 0, 0, 1}}
    End Sub

    ''' <summary>Rotation by an angle about an axis through a point, right-handed.</summary>
    Public Shared Function Rotation(ByVal angle As Double, ByVal axis As On3dVector, ByVal center As IOn3dPoint) As OnXform
      Dim a As New On3dVector(axis)
      a.Unitize()
      Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle), t As Double = 1 - c
      Dim r As New OnXform()
      r.m_xform = New Double(3, 3) {{t * a.x * a.x + c, t * a.x * a.y - s * a.z, t * a.x * a.z + s * a.y, 0},
                                    {t * a.x * a.y + s * a.z, t * a.y * a.y + c, t * a.y * a.z - s * a.x, 0},
                                    {t * a.x * a.z - s * a.y, t * a.y * a.z + s * a.x, t * a.z * a.z + c, 0},
                                    {0, 0, 0, 1}}
      Dim o As New On3dPoint(center)
      Dim moved As On3dPoint = r.Apply(o)
      r.m_xform(0, 3) = o.x - moved.x : r.m_xform(1, 3) = o.y - moved.y : r.m_xform(2, 3) = o.z - moved.z
      Return r
    End Function
  End Class

  Public Class IOnBoundingBox
    Public m_min As On3dPoint = New On3dPoint(1, 1, 1)
    Public m_max As On3dPoint = New On3dPoint(-1, -1, -1)

    Public Function IsValid() As Boolean
      Return m_min.x <= m_max.x AndAlso m_min.y <= m_max.y AndAlso m_min.z <= m_max.z
    End Function

    Public Function Center() As On3dPoint
      Return New On3dPoint(0.5 * (m_min.x + m_max.x), 0.5 * (m_min.y + m_max.y), 0.5 * (m_min.z + m_max.z))
    End Function

    Public Function Diagonal() As On3dVector
      Return m_max - m_min
    End Function

    Public Sub Union(ByVal other As IOnBoundingBox)
      If other Is Nothing OrElse Not other.IsValid() Then Return
      Grow(other.m_min)
      Grow(other.m_max)
    End Sub

    Public Sub Grow(ByVal p As IOn3dPoint)
      If Not IsValid() Then
        m_min = New On3dPoint(p) : m_max = New On3dPoint(p)
        Return
      End If
      m_min.x = Math.Min(m_min.x, p.x) : m_min.y = Math.Min(m_min.y, p.y) : m_min.z = Math.Min(m_min.z, p.z)
      m_max.x = Math.Max(m_max.x, p.x) : m_max.y = Math.Max(m_max.y, p.y) : m_max.z = Math.Max(m_max.z, p.z)
    End Sub

    Public Overrides Function ToString() As String
      Return String.Format("{0} - {1}", m_min, m_max)
    End Function
  End Class

  Public Class OnBoundingBox
    Inherits IOnBoundingBox

    Public Sub New()
    End Sub
    Public Sub New(ByVal min As IOn3dPoint, ByVal max As IOn3dPoint)
      m_min = New On3dPoint(min) : m_max = New On3dPoint(max)
    End Sub
    Public Sub New(ByVal other As IOnBoundingBox)
      Me.New(other.m_min, other.m_max)
    End Sub
    Public Sub New(ByVal points As IEnumerable(Of On3dPoint))
      For Each p As On3dPoint In points
        Grow(p)
      Next
    End Sub
  End Class

  Public Class IOnLine
    Public from As On3dPoint = New On3dPoint()
    Public [to] As On3dPoint = New On3dPoint()

    Public Function Direction() As On3dVector
      Return [to] - from
    End Function
    Public Function Tangent() As On3dVector
      Dim v As On3dVector = Direction()
      v.Unitize()
      Return v
    End Function
    Public Function Length() As Double
      Return from.DistanceTo([to])
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("{0} to {1}, length {2}", from, [to], IOn3dPoint.Fmt(Length()))
    End Function
  End Class

  Public Class OnLine
    Inherits IOnLine

    Public Sub New()
    End Sub
    Public Sub New(ByVal a As IOn3dPoint, ByVal b As IOn3dPoint)
      from = New On3dPoint(a) : [to] = New On3dPoint(b)
    End Sub
    Public Sub New(ByVal other As IOnLine)
      Me.New(other.from, other.[to])
    End Sub
  End Class

  Public Class OnCircle
    Public plane As OnPlane
    Public radius As Double

    Public Sub New(ByVal p As IOnPlane, ByVal r As Double)
      plane = New OnPlane(p) : radius = r
    End Sub
  End Class

  Public Class OnArc
    Inherits OnCircle
    Public angle As OnInterval

    Public Sub New(ByVal p As IOnPlane, ByVal r As Double, ByVal angle_radians As Double)
      MyBase.New(p, r)
      angle = New OnInterval(0, angle_radians)
    End Sub
  End Class

  Public Class OnSphere
    Public plane As OnPlane = New OnPlane()
    Public radius As Double = 1.0

    ''' <summary>The sphere as a grid of 64 x 32 cells: longitude along u, latitude along v.</summary>
    Public Function SurfaceForm() As OnSurface
      Dim grid As On3dPoint(,) = New On3dPoint(64, 32) {}
      For i As Integer = 0 To 64
        Dim lon As Double = 2 * Math.PI * (i Mod 64) / 64
        For j As Integer = 0 To 32
          Dim lat As Double = -0.5 * Math.PI + Math.PI * j / 32
          grid(i, j) = plane.PointAt(radius * Math.Cos(lat) * Math.Cos(lon), radius * Math.Cos(lat) * Math.Sin(lon), radius * Math.Sin(lat))
        Next
      Next
      Return New OnNurbsSurface(grid, New OnInterval(0, 2 * Math.PI), New OnInterval(-0.5 * Math.PI, 0.5 * Math.PI))
    End Function
  End Class

  ''' <summary>
  ''' Every field here starts at zero or false, unlike OpenNURBS, whose mesh parameters constructor
  ''' fills in non-zero defaults.
  ''' </summary>
  Public Class OnMeshParameters
    Public m_bCustomSettings As Boolean
    Public m_bComputeCurvature As Boolean
    Public m_bJaggedSeams As Boolean
    Public m_bRefine As Boolean
    Public m_bSimplePlanes As Boolean
    Public m_grid_min_count As Integer
    Public m_grid_max_count As Integer
    Public m_tolerance As Double
    Public m_min_tolerance As Double
    Public m_relative_tolerance As Double
    Public m_refine_angle As Double
    Public m_grid_aspect_ratio As Double
    Public m_min_edge_length As Double
    Public m_max_edge_length As Double
  End Class

  ''' <summary>Base of curves, surfaces and breps.</summary>
  Public MustInherit Class OnGeometry
    Public Overridable Function BrepForm() As OnBrep
      Return Nothing
    End Function
    Public MustOverride Function Transform(ByVal xform As OnXform) As Boolean
    Public MustOverride Function BoundingBox() As OnBoundingBox
  End Class

End Namespace
