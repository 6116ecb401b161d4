' Stand-in for the CAD SDK's geometry kernel (RMA.OpenNURBS): vectors, points, planes,
' intervals, lines, circles, arcs, polylines, colours, boxes and arrays. Written from what the
' plug-in calls; the SDK itself is not available here.
Imports System.Collections.Generic

Namespace RMA.OpenNURBS

    ''' <summary>Read-only view of a 3D vector.</summary>
    Public MustInherit Class IOn3dVector
        Public x As Double
        Public y As Double
        Public z As Double

        Public Function Length() As Double
            Return Math.Sqrt(x * x + y * y + z * z)
        End Function

        Public Function IsValid() As Boolean
            ' This stub marks the vector as unset only when x equals On_UNSET_VALUE, while
            ' openNURBS vector validity tests each of x, y and z, so a vector with only y or z
            ' unset passes here but fails in the SDK. IOn3dPoint.IsValid inherits the same gap
            ' because it builds a vector from its coordinates.
            Return Not (Double.IsNaN(x) OrElse Double.IsNaN(y) OrElse Double.IsNaN(z) OrElse Double.IsInfinity(x) OrElse Double.IsInfinity(y) OrElse Double.IsInfinity(z) OrElse x = OnUtil.On_UNSET_VALUE)
        End Function

        Public Function IsTiny(Optional ByVal tolerance As Double = 1.0E-12) As Boolean
            Return Math.Abs(x) <= tolerance AndAlso Math.Abs(y) <= tolerance AndAlso Math.Abs(z) <= tolerance
        End Function

        ''' <summary>1 when parallel, -1 when anti-parallel, 0 otherwise (or when either is zero).</summary>
        Public Function IsParallelTo(ByVal other As IOn3dVector, Optional ByVal angleTolerance As Double = Math.PI / 180.0) As Integer
            Dim l As Double = Length() * other.Length()
            If l <= 0.0 Then Return 0
            Dim c As Double = (x * other.x + y * other.y + z * other.z) / l
            If c >= Math.Cos(angleTolerance) Then Return 1
            If c <= -Math.Cos(angleTolerance) Then Return -1
            Return 0
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.######},{1:0.######},{2:0.######}", x, y, z)
        End Function

        Public Shared Operator +(ByVal a As IOn3dVector, ByVal b As IOn3dVector) As On3dVector
            Return New On3dVector(a.x + b.x, a.y + b.y, a.z + b.z)
        End Operator

        Public Shared Operator -(ByVal a As IOn3dVector, ByVal b As IOn3dVector) As On3dVector
            Return New On3dVector(a.x - b.x, a.y - b.y, a.z - b.z)
        End Operator

        Public Shared Operator -(ByVal a As IOn3dVector) As On3dVector
            Return New On3dVector(-a.x, -a.y, -a.z)
        End Operator

        Public Shared Operator *(ByVal a As IOn3dVector, ByVal s As Double) As On3dVector
            Return New On3dVector(a.x * s, a.y * s, a.z * s)
        End Operator

        Public Shared Operator *(ByVal s As Double, ByVal a As IOn3dVector) As On3dVector
            Return a * s
        End Operator

        ''' <summary>The dot product.</summary>
        Public Shared Operator *(ByVal a As IOn3dVector, ByVal b As IOn3dVector) As Double
            Return a.x * b.x + a.y * b.y + a.z * b.z
        End Operator
    End Class

    Public Class On3dVector : Inherits IOn3dVector

        Public Sub New()
        End Sub

        Public Sub New(ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
            Me.Set(nx, ny, nz)
        End Sub

        Public Sub New(ByVal other As IOn3dVector)
            Me.Set(other.x, other.y, other.z)
        End Sub

        Public Sub [Set](ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
            x = nx : y = ny : z = nz
        End Sub

        ''' <summary>Scales to length 1; False, and unchanged, for a zero vector.</summary>
        Public Function Unitize() As Boolean
            Dim l As Double = Length()
            If l <= 0.0 OrElse Double.IsNaN(l) Then Return False
            x /= l : y /= l : z /= l
            Return True
        End Function

        ''' <summary>Rotates by angle (radians) about axis, right-handed (Rodrigues).</summary>
        Public Function Rotate(ByVal angle As Double, ByVal axis As IOn3dVector) As Boolean
            Dim k As New On3dVector(axis)
            If Not k.Unitize() Then Return False
            Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle)
            Dim kxv As On3dVector = OnUtil.ON_CrossProduct(k, Me)
            Dim r As On3dVector = Me * c + kxv * s + k * ((k * Me) * (1.0 - c))
            Me.Set(r.x, r.y, r.z)
            Return True
        End Function
    End Class

    ''' <summary>Read-only view of a 3D point.</summary>
    Public MustInherit Class IOn3dPoint
        Public x As Double
        Public y As Double
        Public z As Double

        Public Function DistanceTo(ByVal other As IOn3dPoint) As Double
            Return (Me - other).Length()
        End Function

        Public Function IsValid() As Boolean
            Return New On3dVector(x, y, z).IsValid()
        End Function

        Public Overrides Function ToString() As String
            Return New On3dVector(x, y, z).ToString()
        End Function

        Public Shared Operator +(ByVal p As IOn3dPoint, ByVal v As IOn3dVector) As On3dPoint
            Return New On3dPoint(p.x + v.x, p.y + v.y, p.z + v.z)
        End Operator

        Public Shared Operator -(ByVal p As IOn3dPoint, ByVal v As IOn3dVector) As On3dPoint
            Return New On3dPoint(p.x - v.x, p.y - v.y, p.z - v.z)
        End Operator

        Public Shared Operator -(ByVal p As IOn3dPoint, ByVal q As IOn3dPoint) As On3dVector
            Return New On3dVector(p.x - q.x, p.y - q.y, p.z - q.z)
        End Operator
    End Class

    Public Class On3dPoint : Inherits IOn3dPoint

        Public Sub New()
        End Sub

        Public Sub New(ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
            x = nx : y = ny : z = nz
        End Sub

        Public Sub New(ByVal other As IOn3dPoint)
            Me.New(other.x, other.y, other.z)
        End Sub
    End Class

    ''' <summary>
    ''' On_UNSET_VALUE is -1.0E+308 in this stub, whereas openNURBS defines ON_UNSET_VALUE as
    ''' -1.23432101234321e+308. A coordinate that holds the SDK's unset marker is therefore not
    ''' recognised as unset here.
    ''' </summary>
    Public NotInheritable Class OnUtil
        ''' <summary>The value that marks a coordinate as not set.</summary>
        Public Const On_UNSET_VALUE As Double = -1.0E+308

        Public Shared Function ON_CrossProduct(ByVal a As IOn3dVector, ByVal b As IOn3dVector) As On3dVector
            Return New On3dVector(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x)
        End Function

        Public Shared ReadOnly Property On_UNSET_VECTOR() As On3dVector
            Get
                Return New On3dVector(On_UNSET_VALUE, On_UNSET_VALUE, On_UNSET_VALUE)
            End Get
        End Property
    End Class

    ''' <summary>An orthonormal frame: origin and three unit axes.</summary>
    Public Class OnPlane
        Public origin As On3dPoint
        Public xaxis As On3dVector
        Public yaxis As On3dVector
        Public zaxis As On3dVector

        ''' <summary>The world XY plane.</summary>
        Public Sub New()
            origin = New On3dPoint(0, 0, 0)
            xaxis = New On3dVector(1, 0, 0)
            yaxis = New On3dVector(0, 1, 0)
            zaxis = New On3dVector(0, 0, 1)
        End Sub

        Public Sub New(ByVal other As OnPlane)
            origin = New On3dPoint(other.origin)
            xaxis = New On3dVector(other.xaxis)
            yaxis = New On3dVector(other.yaxis)
            zaxis = New On3dVector(other.zaxis)
        End Sub

        ''' <summary>x along xdir, y in the plane of xdir and ydir.</summary>
        Public Sub New(ByVal o As IOn3dPoint, ByVal xdir As IOn3dVector, ByVal ydir As IOn3dVector)
            origin = New On3dPoint(o)
            xaxis = New On3dVector(xdir)
            xaxis.Unitize()
            zaxis = OnUtil.ON_CrossProduct(xaxis, ydir)
            zaxis.Unitize()
            yaxis = OnUtil.ON_CrossProduct(zaxis, xaxis)
        End Sub

        ''' <summary>z along the normal, x and y some perpendicular pair.</summary>
        Public Sub New(ByVal o As IOn3dPoint, ByVal normal As IOn3dVector)
            origin = New On3dPoint(o)
            zaxis = New On3dVector(normal)
            zaxis.Unitize()
            Dim helper As New On3dVector(1, 0, 0)
            If Math.Abs(zaxis.x) > 0.9 Then helper = New On3dVector(0, 1, 0)
            xaxis = OnUtil.ON_CrossProduct(helper, zaxis)
            xaxis.Unitize()
            yaxis = OnUtil.ON_CrossProduct(zaxis, xaxis)
        End Sub

        Public Shared ReadOnly Property World_xy() As OnPlane
            Get
                Return New OnPlane()
            End Get
        End Property

        Public Function PointAt(ByVal px As Double, ByVal py As Double, Optional ByVal pz As Double = 0.0) As On3dPoint
            Return origin + xaxis * px + yaxis * py + zaxis * pz
        End Function

        Public Function ClosestPointTo(ByVal p As IOn3dPoint) As On3dPoint
            Return p - zaxis * ((p - origin) * zaxis)
        End Function

        ''' <summary>Rotates the frame by angle (radians) about axis through center.</summary>
        Public Function Rotate(ByVal angle As Double, ByVal axis As IOn3dVector, ByVal center As IOn3dPoint) As Boolean
            Dim d As On3dVector = origin - center
            If Not d.Rotate(angle, axis) Then Return False
            origin = center + d
            xaxis.Rotate(angle, axis)
            yaxis.Rotate(angle, axis)
            zaxis.Rotate(angle, axis)
            Return True
        End Function

        Public Function IsValid() As Boolean
            Return origin.IsValid() AndAlso Math.Abs(xaxis.Length() - 1) < 0.000001 AndAlso Math.Abs(yaxis.Length() - 1) < 0.000001 AndAlso Math.Abs(zaxis.Length() - 1) < 0.000001
        End Function

        Public Overrides Function ToString() As String
            Return "O(" & origin.ToString() & ") X(" & xaxis.ToString() & ") Y(" & yaxis.ToString() & ") Z(" & zaxis.ToString() & ")"
        End Function
    End Class

    Public Class OnInterval
        Private ReadOnly m_t0 As Double
        Private ReadOnly m_t1 As Double

        Public Sub New(ByVal t0 As Double, ByVal t1 As Double)
            m_t0 = t0 : m_t1 = t1
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Double
            Get
                Return If(i = 0, m_t0, m_t1)
            End Get
        End Property

        Public Function Min() As Double
            Return Math.Min(m_t0, m_t1)
        End Function

        Public Function Max() As Double
            Return Math.Max(m_t0, m_t1)
        End Function

        Public Function Length() As Double
            Return m_t1 - m_t0
        End Function
    End Class

    Public Class OnLine
        Public [from] As On3dPoint
        Public [to] As On3dPoint

        Public Sub New(ByVal a As IOn3dPoint, ByVal b As IOn3dPoint)
            [from] = New On3dPoint(a) : [to] = New On3dPoint(b)
        End Sub

        Public Function Length() As Double
            Return [from].DistanceTo([to])
        End Function

        Public Function PointAt(ByVal t As Double) As On3dPoint
            Return [from] + ([to] - [from]) * t
        End Function

        ''' <summary>t of the foot of the perpendicular, not clamped to the segment.</summary>
        Public Function ClosestPointTo(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
            Dim d As On3dVector = [to] - [from]
            Dim dd As Double = d * d
            If dd <= 0.0 Then Return False
            t = ((p - [from]) * d) / dd
            Return True
        End Function

        Public Function BoundingBox() As OnBoundingBox
            Dim box As New OnBoundingBox()
            box.Set([from], True)
            box.Set([to], True)
            Return box
        End Function

        Public Overrides Function ToString() As String
            Return "(" & [from].ToString() & ") -> (" & [to].ToString() & ")"
        End Function
    End Class

    ''' <summary>Read-only view of a circle: a plane and a radius.</summary>
    Public MustInherit Class IOnCircle
        Public plane As OnPlane
        Public radius As Double

        ''' <summary>The point at angle t (radians) from the plane's x axis.</summary>
        Public Function PointAt(ByVal t As Double) As On3dPoint
            Return plane.PointAt(radius * Math.Cos(t), radius * Math.Sin(t))
        End Function

        ''' <summary>The angle of the closest point, in [0, 2pi).</summary>
        Public Overridable Function ClosestPointTo(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
            Dim d As On3dVector = p - plane.origin
            Dim u As Double = d * plane.xaxis, v As Double = d * plane.yaxis
            t = If(u = 0.0 AndAlso v = 0.0, 0.0, Math.Atan2(v, u))
            If t < 0.0 Then t += 2.0 * Math.PI
            Return True
        End Function
    End Class

    Public Class OnCircle : Inherits IOnCircle
        Public Sub New(ByVal p As OnPlane, ByVal r As Double)
            plane = New OnPlane(p) : radius = r
        End Sub

        Public Overrides Function ToString() As String
            Return "Circle C(" & plane.origin.ToString() & ") R " & radius.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>A circle and an angle interval (radians).</summary>
    Public Class OnArc : Inherits OnCircle
        Public Domain As OnInterval

        Public Sub New(ByVal c As OnCircle, ByVal angles As OnInterval)
            MyBase.New(c.plane, c.radius)
            Domain = angles
        End Sub

        ''' <summary>The arc from a through b to c.</summary>
        Public Sub New(ByVal a As IOn3dPoint, ByVal b As IOn3dPoint, ByVal c As IOn3dPoint)
            MyBase.New(New OnPlane(), 0.0)
            Dim ab As On3dVector = b - a, ac As On3dVector = c - a
            Dim n As On3dVector = OnUtil.ON_CrossProduct(ab, ac)
            Dim nn As Double = n * n
            If nn <= 0.0 Then Domain = New OnInterval(0, 0) : Return
            ' circumcentre of the triangle a, b, c
            Dim center As On3dPoint = a + (OnUtil.ON_CrossProduct(n, ab) * (ac * ac) + OnUtil.ON_CrossProduct(ac, n) * (ab * ab)) * (0.5 / nn)
            plane = New OnPlane(center, a - center, OnUtil.ON_CrossProduct(n, a - center))
            radius = center.DistanceTo(a)
            ' the frame (a - center, n x (a - center), n) meets a, b, c counterclockwise
            Dim tc As Double
            MyBase.ClosestPointTo(c, tc)
            Domain = New OnInterval(0, tc)
        End Sub

        Public Function StartPoint() As On3dPoint
            Return PointAt(Domain.Min())
        End Function

        Public Function EndPoint() As On3dPoint
            Return PointAt(Domain.Max())
        End Function

        ''' <summary>The closest angle within the arc: outside it, the nearer end.</summary>
        Public Overrides Function ClosestPointTo(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
            MyBase.ClosestPointTo(p, t)
            t = Domain.Min() + (t - Domain.Min() + 4.0 * Math.PI) Mod (2.0 * Math.PI)
            If t <= Domain.Max() Then Return True
            t = If(PointAt(Domain.Max()).DistanceTo(p) <= PointAt(Domain.Min()).DistanceTo(p), Domain.Max(), Domain.Min())
            Return True
        End Function

        Public Overrides Function ToString() As String
            Return "Arc (" & StartPoint().ToString() & ") -> (" & EndPoint().ToString() & ") " & MyBase.ToString()
        End Function
    End Class

    Public Class OnPolyline : Inherits List(Of On3dPoint)
        Public Sub Append(ByVal p As IOn3dPoint)
            Add(New On3dPoint(p))
        End Sub

        Public ReadOnly Property First() As On3dPoint
            Get
                Return Me(0)
            End Get
        End Property
    End Class

    Public Class OnColor
        Public ReadOnly Color As Color

        Public Sub New(ByVal c As Color)
            Color = c
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0},{1},{2}", Color.R, Color.G, Color.B)
        End Function
    End Class

    Public Class OnBoundingBox
        Public m_min As On3dPoint
        Public m_max As On3dPoint

        ''' <summary>Adds the point; with grow False the box is reset to it first.</summary>
        Public Sub [Set](ByVal p As IOn3dPoint, ByVal grow As Boolean)
            If Not grow OrElse m_min Is Nothing Then
                m_min = New On3dPoint(p) : m_max = New On3dPoint(p)
                Return
            End If
            m_min = New On3dPoint(Math.Min(m_min.x, p.x), Math.Min(m_min.y, p.y), Math.Min(m_min.z, p.z))
            m_max = New On3dPoint(Math.Max(m_max.x, p.x), Math.Max(m_max.y, p.y), Math.Max(m_max.z, p.z))
        End Sub
    End Class

    Public Class ArrayOn3dPoint : Inherits List(Of On3dPoint)
        Public Sub Append(ByVal p As IOn3dPoint)
            Add(New On3dPoint(p))
        End Sub
    End Class

    Public Class Arraydouble : Inherits List(Of Double)
        Public Sub Append(ByVal d As Double)
            Add(d)
        End Sub
    End Class

End Namespace
