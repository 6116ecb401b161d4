' Stand-in for the CAD SDK's surface classes: the surface base, NURBS
' surfaces, spheres, boundary representations and meshes, plus the host editor's goo that wraps
' them. Written from what the plug-in calls and from textbook NURBS
' math; the SDK itself is not available here.
Imports System.Collections.Generic
Imports RMA.OpenNURBS

Namespace RMA.OpenNURBS

    ''' <summary>A parametric surface. Subclasses supply the domain and evaluation.</summary>
    Public MustInherit Class OnSurface

        Public MustOverride Function Domain(ByVal dir As Integer) As OnInterval

        ''' <summary>{S, Su, Sv, Suu, Suv, Svv} at (u, v), the position as a vector; Nothing where it fails.
        ''' Parameters just outside the domain extend the edge pieces.</summary>
        Friend MustOverride Function Evaluate(ByVal u As Double, ByVal v As Double) As On3dVector()

        ''' <summary>Number of smooth pieces along dir, which sizes the closest-point search grid.</summary>
        Friend Overridable Function SpanCount(ByVal dir As Integer) As Integer
            Return 1
        End Function

        Public Function PointAt(ByVal u As Double, ByVal v As Double) As On3dPoint
            Dim e() As On3dVector = Evaluate(u, v)
            If e Is Nothing OrElse Not e(0).IsValid() Then Return Nothing
            Return New On3dPoint(e(0).x, e(0).y, e(0).z)
        End Function

        ''' <summary>Unit normal Su x Sv; at a pole the limit normal; Nothing where there is none.</summary>
        Public Function NormalAt(ByVal u As Double, ByVal v As Double) As On3dVector
            Dim su As On3dVector = Nothing, sv As On3dVector = Nothing
            If Not FirstDerivatives(u, v, su, sv) Then Return Nothing
            Dim n As On3dVector = OnUtil.ON_CrossProduct(su, sv)
            If Not n.Unitize() Then Return Nothing
            Return n
        End Function

        ''' <summary>Origin on the surface, x along the u direction, z the normal.</summary>
        Public Function FrameAt(ByVal u As Double, ByVal v As Double, ByRef plane As OnPlane) As Boolean
            Dim p As On3dPoint = PointAt(u, v)
            Dim su As On3dVector = Nothing, sv As On3dVector = Nothing
            If p Is Nothing OrElse Not FirstDerivatives(u, v, su, sv) Then Return False
            plane = New OnPlane(p, su, sv)
            Return True
        End Function

        ''' <summary>Su and Sv at (u, v); where they are parallel or zero (a pole), those a small step
        ''' towards the middle of the domain, which give the limit normal.</summary>
        Private Function FirstDerivatives(ByVal u As Double, ByVal v As Double, ByRef su As On3dVector, ByRef sv As On3dVector) As Boolean
            For attempt As Integer = 0 To 1
                Dim e() As On3dVector = Evaluate(u, v)
                If e Is Nothing OrElse Not e(0).IsValid() Then Return False
                su = e(1) : sv = e(2)
                Dim scale As Double = Math.Max(su.Length(), sv.Length())
                If scale > 0.0 AndAlso OnUtil.ON_CrossProduct(su, sv).Length() > 0.0000000001 * scale * scale Then Return True
                Dim du As OnInterval = Domain(0), dv As OnInterval = Domain(1)
                u += 0.0000001 * du.Length() * Math.Sign(0.5 * (du.Min() + du.Max()) - u)
                v += 0.0000001 * dv.Length() * Math.Sign(0.5 * (dv.Min() + dv.Max()) - v)
            Next
            Return False
        End Function

        ''' <summary>Global closest point: a grid of samples, then Newton kept inside the domain.</summary>
        Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef u As Double, ByRef v As Double) As Boolean
            If p Is Nothing Then Return False
            Return New SurfaceProjector(Me).Find(p, u, v)
        End Function

        ''' <summary>Newton on the distance from (u, v), with line search and parameters held at the domain
        ''' edge when the step points out of it.</summary>
        Friend Sub RefineClosest(ByVal p As IOn3dPoint, ByRef u As Double, ByRef v As Double)
            Dim d0 As OnInterval = Domain(0), d1 As OnInterval = Domain(1)
            Dim e() As On3dVector = Evaluate(u, v)
            If e Is Nothing Then Return
            Dim pv As New On3dVector(p.x, p.y, p.z)
            Dim best As Double = (e(0) - pv).Length()
            For iter As Integer = 1 To 60
                Dim r As On3dVector = e(0) - pv
                Dim gu As Double = r * e(1), gv As Double = r * e(2)
                Dim huu As Double = e(1) * e(1) + r * e(3), huv As Double = e(1) * e(2) + r * e(4), hvv As Double = e(2) * e(2) + r * e(5)
                If huu <= 0.0 OrElse hvv <= 0.0 OrElse huu * hvv - huv * huv <= 0.0 Then
                    ' not convex here: Gauss-Newton
                    huu = e(1) * e(1) : huv = e(1) * e(2) : hvv = e(2) * e(2)
                End If
                Dim det As Double = huu * hvv - huv * huv
                Dim du As Double, dv As Double
                If det > 1.0E-12 * (huu * hvv) AndAlso det > 0.0 Then
                    du = -(hvv * gu - huv * gv) / det : dv = -(huu * gv - huv * gu) / det
                Else
                    du = If(huu > 0.0, -gu / huu, 0.0) : dv = If(hvv > 0.0, -gv / hvv, 0.0)
                End If
                Dim uOut As Boolean = (u <= d0.Min() AndAlso du < 0.0) OrElse (u >= d0.Max() AndAlso du > 0.0)
                Dim vOut As Boolean = (v <= d1.Min() AndAlso dv < 0.0) OrElse (v >= d1.Max() AndAlso dv > 0.0)
                If uOut AndAlso vOut Then Exit For
                If uOut Then du = 0.0 : dv = If(hvv > 0.0, -gv / hvv, 0.0)
                If vOut Then dv = 0.0 : du = If(huu > 0.0, -gu / huu, 0.0)
                Dim moved As Boolean = False
                For half As Integer = 0 To 40
                    Dim nu As Double = Math.Max(d0.Min(), Math.Min(d0.Max(), u + du))
                    Dim nv As Double = Math.Max(d1.Min(), Math.Min(d1.Max(), v + dv))
                    Dim en() As On3dVector = Evaluate(nu, nv)
                    If en IsNot Nothing AndAlso (en(0) - pv).Length() <= best Then
                        moved = (nu <> u OrElse nv <> v)
                        best = (en(0) - pv).Length() : u = nu : v = nv : e = en
                        Exit For
                    End If
                    du *= 0.5 : dv *= 0.5
                Next
                If Not moved Then Exit For
                If Math.Abs(du) <= 1.0E-15 * (1.0 + Math.Abs(u)) AndAlso Math.Abs(dv) <= 1.0E-15 * (1.0 + Math.Abs(v)) Then Exit For
            Next
        End Sub
    End Class

    ''' <summary>Closest points on one surface: the sample grid is built once and reused for many points.</summary>
    Friend Class SurfaceProjector
        Public ReadOnly Surface As OnSurface
        Private ReadOnly m_u() As Double, m_v() As Double
        Private ReadOnly m_pts(,) As On3dPoint

        Public Sub New(ByVal srf As OnSurface)
            Surface = srf
            m_u = Samples(srf.Domain(0), Math.Max(8, 4 * srf.SpanCount(0)))
            m_v = Samples(srf.Domain(1), Math.Max(8, 4 * srf.SpanCount(1)))
            ReDim m_pts(m_u.Length - 1, m_v.Length - 1)
            For i As Integer = 0 To m_u.Length - 1
                For j As Integer = 0 To m_v.Length - 1
                    m_pts(i, j) = srf.PointAt(m_u(i), m_v(j))
                Next
            Next
        End Sub

        Private Shared Function Samples(ByVal d As OnInterval, ByVal n As Integer) As Double()
            Dim s(n) As Double
            For i As Integer = 0 To n
                s(i) = If(i = n, d.Max(), d.Min() + (d.Max() - d.Min()) * i / n)
            Next
            Return s
        End Function

        Public Function Find(ByVal p As IOn3dPoint, ByRef u As Double, ByRef v As Double) As Boolean
            Dim best As Double = Double.MaxValue
            For i As Integer = 0 To m_u.Length - 1
                For j As Integer = 0 To m_v.Length - 1
                    If m_pts(i, j) Is Nothing Then Continue For
                    Dim d As Double = m_pts(i, j).DistanceTo(p)
                    If d < best Then best = d : u = m_u(i) : v = m_v(j)
                Next
            Next
            If best = Double.MaxValue Then Return False
            Surface.RefineClosest(p, u, v)
            Return True
        End Function
    End Class

    ''' <summary>A rational NURBS surface of any degree in u and v with clamped knot vectors.</summary>
    Public Class OnNurbsSurface : Inherits OnSurface
        ''' <summary>Degree + 1 in u (0) and v (1).</summary>
        Public m_order() As Integer = {2, 2}
        ''' <summary>Full clamped knot vectors in u (0) and v (1): count + order values each.</summary>
        Public m_knot()() As Double = {New Double() {}, New Double() {}}
        ''' <summary>Control points (Euclidean), index (i along u, j along v).</summary>
        Public m_cv(,) As On3dPoint = New On3dPoint(-1, -1) {}
        ''' <summary>Weights, same indexing as m_cv.</summary>
        Public m_w(,) As Double = New Double(-1, -1) {}

        Public Sub New()
        End Sub

        ''' <summary>Weights Nothing means all 1; knots Nothing means clamped uniform 0, 1, 2, ...</summary>
        Public Sub New(ByVal degreeU As Integer, ByVal degreeV As Integer, ByVal points(,) As On3dPoint, Optional ByVal weights(,) As Double = Nothing, Optional ByVal knotsU() As Double = Nothing, Optional ByVal knotsV() As Double = Nothing)
            Create(degreeU, degreeV, points, weights, knotsU, knotsV)
        End Sub

        ''' <summary>The bilinear patch with corners a (0,0), b (1,0), c (1,1), d (0,1); domain 0..1 both ways.</summary>
        Public Shared Function FromCorners(ByVal a As IOn3dPoint, ByVal b As IOn3dPoint, ByVal c As IOn3dPoint, ByVal d As IOn3dPoint) As OnNurbsSurface
            Dim pts(1, 1) As On3dPoint
            pts(0, 0) = New On3dPoint(a) : pts(1, 0) = New On3dPoint(b)
            pts(1, 1) = New On3dPoint(c) : pts(0, 1) = New On3dPoint(d)
            Return New OnNurbsSurface(1, 1, pts)
        End Function

        ''' <summary>Replaces the surface; False (and unchanged) when counts or knots do not fit.</summary>
        Public Function Create(ByVal degreeU As Integer, ByVal degreeV As Integer, ByVal points(,) As On3dPoint, Optional ByVal weights(,) As Double = Nothing, Optional ByVal knotsU() As Double = Nothing, Optional ByVal knotsV() As Double = Nothing) As Boolean
            If points Is Nothing Then Return False
            Dim nu As Integer = points.GetLength(0), nv As Integer = points.GetLength(1)
            If nu = 0 OrElse nv = 0 OrElse degreeU < 0 OrElse degreeV < 0 Then Return False
            degreeU = Math.Min(degreeU, nu - 1) : degreeV = Math.Min(degreeV, nv - 1)
            If weights IsNot Nothing AndAlso (weights.GetLength(0) <> nu OrElse weights.GetLength(1) <> nv) Then Return False
            Dim ku() As Double = If(knotsU, NurbsMath.ClampedUniform(degreeU, nu))
            Dim kv() As Double = If(knotsV, NurbsMath.ClampedUniform(degreeV, nv))
            If ku.Length <> nu + degreeU + 1 OrElse kv.Length <> nv + degreeV + 1 Then Return False
            If ku(degreeU) >= ku(nu) OrElse kv(degreeV) >= kv(nv) Then Return False
            Dim cv(nu - 1, nv - 1) As On3dPoint, w(nu - 1, nv - 1) As Double
            For i As Integer = 0 To nu - 1
                For j As Integer = 0 To nv - 1
                    If points(i, j) Is Nothing Then Return False
                    cv(i, j) = New On3dPoint(points(i, j))
                    w(i, j) = If(weights Is Nothing, 1.0, weights(i, j))
                    If w(i, j) <= 0.0 Then Return False
                Next
            Next
            m_order = New Integer() {degreeU + 1, degreeV + 1}
            m_knot = New Double()() {CType(ku.Clone(), Double()), CType(kv.Clone(), Double())}
            m_cv = cv : m_w = w
            Return True
        End Function

        Public Function CVCount(ByVal dir As Integer) As Integer
            Return m_cv.GetLength(dir)
        End Function

        Public Overrides Function Domain(ByVal dir As Integer) As OnInterval
            If CVCount(dir) = 0 Then Return New OnInterval(0, 0)
            Return New OnInterval(m_knot(dir)(m_order(dir) - 1), m_knot(dir)(CVCount(dir)))
        End Function

        Friend Overrides Function SpanCount(ByVal dir As Integer) As Integer
            Dim n As Integer = 0
            For i As Integer = m_order(dir) - 1 To CVCount(dir) - 1
                If m_knot(dir)(i) < m_knot(dir)(i + 1) Then n += 1
            Next
            Return Math.Max(1, n)
        End Function

        ''' <summary>Moves the control net by v.</summary>
        Public Function Translate(ByVal v As IOn3dVector) As Boolean
            If v Is Nothing OrElse Not v.IsValid() Then Return False
            For i As Integer = 0 To m_cv.GetLength(0) - 1
                For j As Integer = 0 To m_cv.GetLength(1) - 1
                    m_cv(i, j) = m_cv(i, j) + v
                Next
            Next
            Return True
        End Function

        Friend Overrides Function Evaluate(ByVal u As Double, ByVal v As Double) As On3dVector()
            If CVCount(0) = 0 OrElse CVCount(1) = 0 OrElse Double.IsNaN(u) OrElse Double.IsNaN(v) Then Return Nothing
            Dim pu As Integer = m_order(0) - 1, pv As Integer = m_order(1) - 1
            Dim spanU As Integer = NurbsMath.FindSpan(m_knot(0), pu, CVCount(0), u, False)
            Dim spanV As Integer = NurbsMath.FindSpan(m_knot(1), pv, CVCount(1), v, False)
            Dim Nu(,) As Double = NurbsMath.BasisDerivs(spanU, u, pu, m_knot(0), 2)
            Dim Nv(,) As Double = NurbsMath.BasisDerivs(spanV, v, pv, m_knot(1), 2)
            ' homogeneous sums A(k, l) and W(k, l) of the k-th u and l-th v derivatives, k + l <= 2
            Dim ax(2, 2) As Double, ay(2, 2) As Double, az(2, 2) As Double, w(2, 2) As Double
            For a As Integer = 0 To pu
                For b As Integer = 0 To pv
                    Dim i As Integer = spanU - pu + a, j As Integer = spanV - pv + b
                    Dim wt As Double = m_w(i, j), c As On3dPoint = m_cv(i, j)
                    For k As Integer = 0 To 2
                        For l As Integer = 0 To 2 - k
                            Dim f As Double = Nu(k, a) * Nv(l, b) * wt
                            ax(k, l) += f * c.x : ay(k, l) += f * c.y : az(k, l) += f * c.z : w(k, l) += f
                        Next
                    Next
                Next
            Next
            Dim hom As Func(Of Integer, Integer, On3dVector) = Function(k, l) New On3dVector(ax(k, l), ay(k, l), az(k, l))
            Dim iw As Double = 1.0 / w(0, 0)
            Dim S As On3dVector = hom(0, 0) * iw
            Dim Su As On3dVector = (hom(1, 0) - S * w(1, 0)) * iw
            Dim Sv As On3dVector = (hom(0, 1) - S * w(0, 1)) * iw
            Dim Suu As On3dVector = (hom(2, 0) - Su * (2.0 * w(1, 0)) - S * w(2, 0)) * iw
            Dim Suv As On3dVector = (hom(1, 1) - Su * w(0, 1) - Sv * w(1, 0) - S * w(1, 1)) * iw
            Dim Svv As On3dVector = (hom(0, 2) - Sv * (2.0 * w(0, 1)) - S * w(0, 2)) * iw
            Return New On3dVector() {S, Su, Sv, Suu, Suv, Svv}
        End Function

        Public Overrides Function ToString() As String
            Return "NURBS surface (degree " & (m_order(0) - 1) & "x" & (m_order(1) - 1) & ", " & CVCount(0) & "x" & CVCount(1) & " points)"
        End Function
    End Class

    Public Class OnSphere
        Public center As On3dPoint
        Public radius As Double

        Public Sub New(ByVal center As IOn3dPoint, ByVal radius As Double)
            Me.center = New On3dPoint(center)
            Me.radius = radius
        End Sub

        ''' <summary>The exact rational sphere: degree 2 both ways, u the longitude 0..2pi (four quarter
        ''' circles), v the latitude -pi/2..pi/2 (south pole to north pole); normals point outward.</summary>
        Public Function GetNurbForm(ByVal srf As OnNurbsSurface) As Integer
            If srf Is Nothing OrElse Not (radius > 0.0) OrElse Not center.IsValid() Then Return 0
            Dim h As Double = Math.Sqrt(0.5)
            ' unit circle in xy (9 points) and a meridian half circle in (r, z) (5 points)
            Dim cx() As Double = {1, 1, 0, -1, -1, -1, 0, 1, 1}, cy() As Double = {0, 1, 1, 1, 0, -1, -1, -1, 0}
            Dim cw() As Double = {1, h, 1, h, 1, h, 1, h, 1}
            Dim mr() As Double = {0, 1, 1, 1, 0}, mz() As Double = {-1, -1, 0, 1, 1}, mw() As Double = {1, h, 1, h, 1}
            Dim pts(8, 4) As On3dPoint, w(8, 4) As Double
            For i As Integer = 0 To 8
                For j As Integer = 0 To 4
                    pts(i, j) = New On3dPoint(center.x + radius * cx(i) * mr(j), center.y + radius * cy(i) * mr(j), center.z + radius * mz(j))
                    w(i, j) = cw(i) * mw(j)
                Next
            Next
            Dim q As Double = 0.5 * Math.PI
            Dim ku() As Double = {0, 0, 0, q, q, 2 * q, 2 * q, 3 * q, 3 * q, 4 * q, 4 * q, 4 * q}
            Dim kv() As Double = {-q, -q, -q, 0, 0, q, q, q}
            Return If(srf.Create(2, 2, pts, w, ku, kv), 1, 0)
        End Function
    End Class

    ''' <summary>A boundary representation reduced to its faces (untrimmed surfaces).</summary>
    Public Class OnBrep
        Public ReadOnly m_F As New List(Of OnSurface)

        Public Sub New(ByVal ParamArray faces() As OnSurface)
            If faces Is Nothing Then Return
            For Each f As OnSurface In faces
                If f IsNot Nothing Then m_F.Add(f)
            Next
        End Sub

        ''' <summary>The closest point over all faces.</summary>
        Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef result As On3dPoint) As Boolean
            If p Is Nothing Then Return False
            Dim best As Double = Double.MaxValue
            For Each f As OnSurface In m_F
                Dim u As Double, v As Double
                If Not f.GetClosestPoint(p, u, v) Then Continue For
                Dim q As On3dPoint = f.PointAt(u, v)
                If q IsNot Nothing AndAlso q.DistanceTo(p) < best Then best = q.DistanceTo(p) : result = q
            Next
            Return best < Double.MaxValue
        End Function
    End Class

    ''' <summary>A polygon mesh: vertices and faces of 3 or 4 vertex indices.</summary>
    Public Class OnMesh
        Public ReadOnly m_V As New List(Of On3dPoint)
        Public ReadOnly m_F As New List(Of Integer())

        ''' <summary>Adds a vertex and returns its index.</summary>
        Public Function AddVertex(ByVal p As IOn3dPoint) As Integer
            m_V.Add(New On3dPoint(p))
            Return m_V.Count - 1
        End Function

        ''' <summary>Adds a triangle (d omitted or -1) or a quad; False when an index is out of range.</summary>
        Public Function AddFace(ByVal a As Integer, ByVal b As Integer, ByVal c As Integer, Optional ByVal d As Integer = -1) As Boolean
            Dim f() As Integer = If(d < 0, New Integer() {a, b, c}, New Integer() {a, b, c, d})
            For Each i As Integer In f
                If i < 0 OrElse i >= m_V.Count Then Return False
            Next
            m_F.Add(f)
            Return True
        End Function

        ''' <summary>The exact closest point over all faces (quads as two triangles).</summary>
        Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef result As On3dPoint) As Boolean
            If p Is Nothing Then Return False
            Dim best As Double = Double.MaxValue
            For Each f As Integer() In m_F
                For k As Integer = 2 To f.Length - 1
                    Dim q As On3dPoint = ClosestOnTriangle(p, m_V(f(0)), m_V(f(k - 1)), m_V(f(k)))
                    Dim d As Double = q.DistanceTo(p)
                    If d < best Then best = d : result = q
                Next
            Next
            Return best < Double.MaxValue
        End Function

        ''' <summary>Closest point on triangle abc by its Voronoi regions (vertices, edges, inside).</summary>
        Private Shared Function ClosestOnTriangle(ByVal p As IOn3dPoint, ByVal a As On3dPoint, ByVal b As On3dPoint, ByVal c As On3dPoint) As On3dPoint
            Dim ab As On3dVector = b - a, ac As On3dVector = c - a
            Dim d1 As Double = ab * (p - a), d2 As Double = ac * (p - a)
            If d1 <= 0.0 AndAlso d2 <= 0.0 Then Return New On3dPoint(a)
            Dim d3 As Double = ab * (p - b), d4 As Double = ac * (p - b)
            If d3 >= 0.0 AndAlso d4 <= d3 Then Return New On3dPoint(b)
            Dim vc As Double = d1 * d4 - d3 * d2
            If vc <= 0.0 AndAlso d1 >= 0.0 AndAlso d3 <= 0.0 Then Return a + ab * (d1 / (d1 - d3))
            Dim d5 As Double = ab * (p - c), d6 As Double = ac * (p - c)
            If d6 >= 0.0 AndAlso d5 <= d6 Then Return New On3dPoint(c)
            Dim vb As Double = d5 * d2 - d1 * d6
            If vb <= 0.0 AndAlso d2 >= 0.0 AndAlso d6 <= 0.0 Then Return a + ac * (d2 / (d2 - d6))
            Dim va As Double = d3 * d6 - d5 * d4
            If va <= 0.0 AndAlso d4 - d3 >= 0.0 AndAlso d5 - d6 >= 0.0 Then Return b + (c - b) * ((d4 - d3) / ((d4 - d3) + (d5 - d6)))
            Dim sum As Double = va + vb + vc
            If sum <= 0.0 Then
                ' degenerate (zero-area) triangle: the nearest of its edges
                Dim best As On3dPoint = ClosestOnSegment(p, a, b)
                For Each q As On3dPoint In New On3dPoint() {ClosestOnSegment(p, b, c), ClosestOnSegment(p, c, a)}
                    If q.DistanceTo(p) < best.DistanceTo(p) Then best = q
                Next
                Return best
            End If
            Return a + ab * (vb / sum) + ac * (vc / sum)
        End Function

        Private Shared Function ClosestOnSegment(ByVal p As IOn3dPoint, ByVal a As On3dPoint, ByVal b As On3dPoint) As On3dPoint
            Dim d As On3dVector = b - a
            Dim dd As Double = d * d
            If dd <= 0.0 Then Return New On3dPoint(a)
            Return a + d * Math.Max(0.0, Math.Min(1.0, ((p - a) * d) / dd))
        End Function
    End Class

End Namespace

Namespace Grasshopper.Kernel.Types

    ''' <summary>Goo holding an untrimmed surface.</summary>
    Public Class GH_Surface : Inherits GH_Goo(Of OnSurface) : Implements IGH_GeometricGoo
        Public Sub New(ByVal s As OnSurface)
            Value = s
        End Sub

        Public ReadOnly Property Surface() As OnSurface
            Get
                Return Value
            End Get
        End Property

        ''' <summary>Always False: these surfaces are untrimmed.</summary>
        Public ReadOnly Property Trimmed() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>True inside the domain (edges included).</summary>
        Public Function IsPointOnFace(ByVal u As Double, ByVal v As Double) As Boolean
            If Value Is Nothing Then Return False
            Dim du As OnInterval = Value.Domain(0), dv As OnInterval = Value.Domain(1)
            Return u >= du.Min() AndAlso u <= du.Max() AndAlso v >= dv.Min() AndAlso v <= dv.Max()
        End Function

        Public Function PointAt(ByVal u As Double, ByVal v As Double) As On3dPoint
            If Value Is Nothing Then Return Nothing
            Return Value.PointAt(u, v)
        End Function

        Public Function NormalAt(ByVal u As Double, ByVal v As Double) As On3dVector
            If Value Is Nothing Then Return Nothing
            Return Value.NormalAt(u, v)
        End Function

        ''' <summary>The surface frame at (u, v); Nothing where it cannot be made.</summary>
        Public Function FrameAt(ByVal u As Double, ByVal v As Double) As OnPlane
            Dim plane As OnPlane = Nothing
            If Value Is Nothing OrElse Not Value.FrameAt(u, v, plane) Then Return Nothing
            Return plane
        End Function

        ''' <summary>The closest point on the surface, with its parameters.</summary>
        Public Function ProjectTrimmed(ByVal p As IOn3dPoint, ByRef u As Double, ByRef v As Double, ByRef result As On3dPoint) As Boolean
            If Value Is Nothing OrElse Not Value.GetClosestPoint(p, u, v) Then Return False
            result = Value.PointAt(u, v)
            Return result IsNot Nothing
        End Function

        Public Overrides Function ToString() As String
            If Value Is Nothing Then Return "Null surface"
            Return "Untrimmed surface U(" & Value.Domain(0).Min() & " to " & Value.Domain(0).Max() & ") V(" & Value.Domain(1).Min() & " to " & Value.Domain(1).Max() & ")"
        End Function
    End Class

    ''' <summary>Goo holding a boundary representation.</summary>
    Public Class GH_Brep : Inherits GH_Goo(Of OnBrep) : Implements IGH_GeometricGoo
        Public Sub New(ByVal b As OnBrep)
            Value = b
        End Sub

        ''' <summary>The closest point over all faces.</summary>
        Public Function Project(ByVal p As IOn3dPoint, ByRef result As On3dPoint) As Boolean
            If Value Is Nothing Then Return False
            Return Value.GetClosestPoint(p, result)
        End Function

        Public Overrides Function ToString() As String
            If Value Is Nothing Then Return "Null brep"
            Return "Brep (" & Value.m_F.Count & " faces)"
        End Function
    End Class

    ''' <summary>Goo holding a polygon mesh.</summary>
    Public Class GH_Mesh : Inherits GH_Goo(Of OnMesh) : Implements IGH_GeometricGoo
        Public Sub New(ByVal m As OnMesh)
            Value = m
        End Sub

        Public ReadOnly Property Mesh() As OnMesh
            Get
                Return Value
            End Get
        End Property

        Public Overrides Function ToString() As String
            If Value Is Nothing Then Return "Null mesh"
            Return "Mesh (" & Value.m_V.Count & " vertices, " & Value.m_F.Count & " faces)"
        End Function
    End Class

End Namespace
