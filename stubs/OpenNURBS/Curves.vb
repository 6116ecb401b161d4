' Stand-in for the CAD SDK's curve classes: the curve base, line, polyline
' and NURBS curves, continuity kinds and curve/surface intersection events. Written from what the
' plug-in calls and from textbook NURBS math; the SDK itself is not available here.
Imports System.Collections.Generic

Namespace RMA.OpenNURBS

    ''' <summary>Holds the continuity kinds used when searching for curve discontinuities.</summary>
    Public NotInheritable Class IOn
        Public Enum continuity
            C0_continuous = 1
            C1_continuous = 2
        End Enum
    End Class

    ''' <summary>Read-only view of a parametric curve. Subclasses supply evaluation, smooth pieces and NURBS form.</summary>
    Public MustInherit Class IOnCurve

        Public MustOverride Function Domain() As OnInterval

        ''' <summary>Position, first and second derivative at t. At a break, fromLeft picks the piece
        ''' ending there, otherwise the piece starting there; outside the domain the end pieces extend.</summary>
        Friend MustOverride Function Evaluate(ByVal t As Double, ByVal fromLeft As Boolean, ByRef d1 As On3dVector, ByRef d2 As On3dVector) As On3dPoint

        ''' <summary>Ascending parameters where the smooth pieces meet, domain ends included.</summary>
        Friend MustOverride Function Breaks() As Double()

        ''' <summary>Fills nurbs with the exact NURBS form, same parameterisation; 1 on success, 0 on failure.</summary>
        Public MustOverride Function GetNurbForm(ByVal nurbs As OnNurbsCurve) As Integer

        Public Function PointAt(ByVal t As Double) As On3dPoint
            Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
            Return Evaluate(t, False, d1, d2)
        End Function

        Public Function PointAtStart() As On3dPoint
            Return PointAt(Domain().Min())
        End Function

        Public Function PointAtEnd() As On3dPoint
            Return PointAt(Domain().Max())
        End Function

        ''' <summary>Unit tangent; at a break the piece after it, at the end the last piece.</summary>
        Public Function TangentAt(ByVal t As Double) As On3dVector
            Return Tangent(t, False)
        End Function

        Friend Function Tangent(ByVal t As Double, ByVal fromLeft As Boolean) As On3dVector
            Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
            If Evaluate(t, fromLeft, d1, d2) Is Nothing Then Return New On3dVector(0, 0, 0)
            ' where the first derivative vanishes the second gives the direction
            Dim v As New On3dVector(If(d1.Length() <= 1.0E-12 * (1.0 + d2.Length()), d2, d1))
            v.Unitize()
            Return v
        End Function

        Public Function IsClosed() As Boolean
            Dim br() As Double = Breaks()
            If br.Length < 2 Then Return False
            Dim a As On3dPoint = PointAtStart(), b As On3dPoint = PointAtEnd()
            If a Is Nothing OrElse b Is Nothing Then Return False
            Return a.DistanceTo(b) <= 0.00000001 AndAlso ArcLength(br(0), br(br.Length - 1)) > 0.00000001
        End Function

        Public Function GetLength(ByRef length As Double) As Boolean
            Dim d As OnInterval = Domain()
            length = ArcLength(d.Min(), d.Max())
            Return Not Double.IsNaN(length)
        End Function

        ''' <summary>Arc length from a to b (Gauss-Legendre on each smooth piece); negative when b &lt; a.</summary>
        Friend Overridable Function ArcLength(ByVal a As Double, ByVal b As Double) As Double
            If b < a Then Return -ArcLength(b, a)
            Dim xs() As Double = {0.0, -0.538469310105683, 0.538469310105683, -0.906179845938664, 0.906179845938664}
            Dim ws() As Double = {0.568888888888889, 0.478628670499366, 0.478628670499366, 0.236926885056189, 0.236926885056189}
            Dim br() As Double = Breaks()
            Dim total As Double = 0.0
            For i As Integer = 0 To br.Length - 2
                Dim lo As Double = Math.Max(a, br(i)), hi As Double = Math.Min(b, br(i + 1))
                If hi <= lo Then Continue For
                Const parts As Integer = 16
                Dim h As Double = (hi - lo) / parts
                For k As Integer = 0 To parts - 1
                    Dim mid As Double = lo + (k + 0.5) * h
                    For g As Integer = 0 To 4
                        Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
                        Evaluate(mid + 0.5 * h * xs(g), False, d1, d2)
                        total += 0.5 * h * ws(g) * d1.Length()
                    Next
                Next
            Next
            Return total
        End Function

        ''' <summary>The parameters at the given arc lengths from the domain start (ascending or not).</summary>
        Friend Function ParametersAtLengths(ByVal lengths As IList(Of Double)) As Double()
            Dim br() As Double = Breaks()
            Dim pieces(Math.Max(0, br.Length - 2)) As Double
            For i As Integer = 0 To br.Length - 2
                pieces(i) = ArcLength(br(i), br(i + 1))
            Next
            Dim result(lengths.Count - 1) As Double
            For n As Integer = 0 To lengths.Count - 1
                Dim s As Double = lengths(n), acc As Double = 0.0
                result(n) = br(br.Length - 1)
                If s <= 0.0 OrElse br.Length < 2 Then result(n) = br(0) : Continue For
                For i As Integer = 0 To br.Length - 2
                    If s <= acc + pieces(i) OrElse i = br.Length - 2 Then
                        result(n) = SolveLength(br(i), br(i + 1), Math.Min(s - acc, pieces(i)), pieces(i))
                        Exit For
                    End If
                    acc += pieces(i)
                Next
            Next
            Return result
        End Function

        ''' <summary>t in [a, b] with ArcLength(a, t) = s: Newton kept inside a shrinking bracket.</summary>
        Private Function SolveLength(ByVal a As Double, ByVal b As Double, ByVal s As Double, ByVal pieceLength As Double) As Double
            If s <= 0.0 OrElse pieceLength <= 0.0 Then Return a
            If s >= pieceLength Then Return b
            Dim lo As Double = a, hi As Double = b
            Dim t As Double = a + (b - a) * s / pieceLength
            For iter As Integer = 1 To 60
                Dim f As Double = ArcLength(a, t) - s
                If Math.Abs(f) <= 1.0E-13 * (1.0 + s) Then Exit For
                If f > 0 Then hi = t Else lo = t
                Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
                Evaluate(t, False, d1, d2)
                Dim speed As Double = d1.Length()
                Dim tn As Double = If(speed > 0.0, t - f / speed, 0.5 * (lo + hi))
                If Not (tn > lo AndAlso tn < hi) Then tn = 0.5 * (lo + hi)
                If tn = t Then Exit For
                t = tn
            Next
            Return t
        End Function

        ''' <summary>Global closest point: samples on every smooth piece, then Newton; t stays in the domain.</summary>
        Public Function GetClosestPoint(ByVal p As IOn3dPoint, ByRef t As Double) As Boolean
            If p Is Nothing Then Return False
            Dim br() As Double = Breaks()
            If br.Length = 0 Then Return False
            Dim bestT As Double = br(0)
            Dim bestD As Double = Double.MaxValue
            If br.Length = 1 Then t = bestT : Return PointAt(bestT) IsNot Nothing
            For i As Integer = 0 To br.Length - 2
                Dim a As Double = br(i), b As Double = br(i + 1)
                Const n As Integer = 16
                Dim ds(n) As Double
                For k As Integer = 0 To n
                    ds(k) = PointAt(If(k = n, b, a + (b - a) * k / n)).DistanceTo(p)
                Next
                For k As Integer = 0 To n
                    ' each sample that beats its neighbours starts a Newton search
                    If (k > 0 AndAlso ds(k) > ds(k - 1)) OrElse (k < n AndAlso ds(k) > ds(k + 1)) Then Continue For
                    Dim tr As Double = RefineClosest(p, If(k = n, b, a + (b - a) * k / n), a, b)
                    Dim dr As Double = PointAt(tr).DistanceTo(p)
                    If dr < bestD Then bestD = dr : bestT = tr
                Next
            Next
            t = bestT
            Return bestD < Double.MaxValue
        End Function

        ''' <summary>Newton on (C(t) - p)·C'(t) = 0 within [a, b], accepting only steps that come closer.</summary>
        Private Function RefineClosest(ByVal p As IOn3dPoint, ByVal t As Double, ByVal a As Double, ByVal b As Double) As Double
            Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
            Dim best As Double = PointAt(t).DistanceTo(p)
            For iter As Integer = 1 To 40
                Dim r As On3dVector = Evaluate(t, t >= b, d1, d2) - p
                Dim f As Double = r * d1, fp As Double = d1 * d1 + r * d2
                If fp <= 0.0 Then fp = d1 * d1
                If fp <= 0.0 Then Exit For
                Dim dt As Double = -f / fp
                Dim improved As Boolean = False
                For half As Integer = 0 To 30
                    Dim tn As Double = Math.Max(a, Math.Min(b, t + dt))
                    Dim dn As Double = Evaluate(tn, tn >= b, Nothing, Nothing).DistanceTo(p)
                    If dn <= best Then
                        improved = (tn <> t) : best = dn : t = tn
                        Exit For
                    End If
                    dt *= 0.5
                Next
                If Not improved OrElse Math.Abs(dt) <= 1.0E-15 * (1.0 + Math.Abs(t)) Then Exit For
            Next
            Return t
        End Function

        ''' <summary>The curvature frame at t: x the unit tangent, y towards the centre of curvature.
        ''' False where the curvature is (numerically) zero.</summary>
        Public Function FrameAt(ByVal t As Double, ByRef plane As OnPlane) As Boolean
            Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
            Dim p As On3dPoint = Evaluate(t, False, d1, d2)
            If p Is Nothing Then Return False
            Dim s2 As Double = d1 * d1
            If s2 <= 0.0 Then Return False
            Dim perp As On3dVector = d2 - d1 * ((d1 * d2) / s2)
            If perp.Length() <= 0.000000001 * d2.Length() OrElse perp.Length() / s2 <= 1.0E-12 Then Return False
            plane = New OnPlane(p, d1, perp)
            Return True
        End Function

        ''' <summary>The first parameter in (t0, t1) where position (C0) or also tangent direction (C1)
        ''' jumps; False when there is none.</summary>
        Public Function GetNextDiscontinuity(ByVal c As IOn.continuity, ByVal t0 As Double, ByVal t1 As Double, ByRef t As Double) As Boolean
            Dim dom As OnInterval = Domain()
            For Each b As Double In Breaks()
                If b <= t0 OrElse b > t1 OrElse b <= dom.Min() OrElse b >= dom.Max() Then Continue For
                If IsBreak(c, b) Then t = b : Return True
            Next
            Return False
        End Function

        Private Function IsBreak(ByVal c As IOn.continuity, ByVal b As Double) As Boolean
            Dim d1 As On3dVector = Nothing, d2 As On3dVector = Nothing
            If Evaluate(b, True, d1, d2).DistanceTo(Evaluate(b, False, d1, d2)) > 0.00000001 Then Return True
            If c = IOn.continuity.C0_continuous Then Return False
            Return (Tangent(b, True) - Tangent(b, False)).Length() > 0.00000001
        End Function
    End Class

    ''' <summary>A curve that may be changed.</summary>
    Public MustInherit Class OnCurve : Inherits IOnCurve
    End Class

    ''' <summary>A straight segment with domain 0..1.</summary>
    Public Class OnLineCurve : Inherits OnCurve
        Public m_line As OnLine

        Public Sub New(ByVal [from] As IOn3dPoint, ByVal [to] As IOn3dPoint)
            m_line = New OnLine([from], [to])
        End Sub

        Public Overrides Function Domain() As OnInterval
            Return New OnInterval(0.0, 1.0)
        End Function

        Friend Overrides Function Evaluate(ByVal t As Double, ByVal fromLeft As Boolean, ByRef d1 As On3dVector, ByRef d2 As On3dVector) As On3dPoint
            d1 = m_line.to - m_line.from
            d2 = New On3dVector(0, 0, 0)
            Return m_line.PointAt(t)
        End Function

        Friend Overrides Function Breaks() As Double()
            Return New Double() {0.0, 1.0}
        End Function

        Friend Overrides Function ArcLength(ByVal a As Double, ByVal b As Double) As Double
            Return m_line.Length() * (b - a)
        End Function

        Public Overrides Function GetNurbForm(ByVal nurbs As OnNurbsCurve) As Integer
            If nurbs Is Nothing Then Return 0
            Return If(nurbs.Create(1, New On3dPoint() {m_line.from, m_line.to}, Nothing, New Double() {0, 0, 1, 1}), 1, 0)
        End Function

        Public Overrides Function ToString() As String
            Return "Line curve " & m_line.ToString()
        End Function
    End Class

    ''' <summary>A polyline with parameters 0, 1, 2, ... at its vertices.</summary>
    Public Class OnPolylineCurve : Inherits OnCurve
        Public m_pline As OnPolyline

        Public Sub New(ByVal pline As OnPolyline)
            m_pline = New OnPolyline()
            If pline Is Nothing Then Return
            For Each p As On3dPoint In pline
                m_pline.Append(p)
            Next
        End Sub

        Public Overrides Function Domain() As OnInterval
            Return New OnInterval(0.0, Math.Max(0, m_pline.Count - 1))
        End Function

        Friend Overrides Function Evaluate(ByVal t As Double, ByVal fromLeft As Boolean, ByRef d1 As On3dVector, ByRef d2 As On3dVector) As On3dPoint
            d1 = New On3dVector(0, 0, 0) : d2 = New On3dVector(0, 0, 0)
            Dim n As Integer = m_pline.Count
            If n = 0 OrElse Double.IsNaN(t) Then Return Nothing
            If n = 1 Then Return New On3dPoint(m_pline(0))
            Dim tc As Double = Math.Max(-1.0, Math.Min(n, t))
            Dim seg As Integer = If(fromLeft, CInt(Math.Ceiling(tc)) - 1, CInt(Math.Floor(tc)))
            seg = Math.Max(0, Math.Min(n - 2, seg))
            d1 = m_pline(seg + 1) - m_pline(seg)
            Return m_pline(seg) + d1 * (t - seg)
        End Function

        Friend Overrides Function Breaks() As Double()
            Dim br(Math.Max(0, m_pline.Count - 1)) As Double
            For i As Integer = 0 To br.Length - 1
                br(i) = i
            Next
            Return br
        End Function

        Friend Overrides Function ArcLength(ByVal a As Double, ByVal b As Double) As Double
            If b < a Then Return -ArcLength(b, a)
            Dim total As Double = 0.0
            For i As Integer = 0 To m_pline.Count - 2
                Dim lo As Double = Math.Max(a, i), hi As Double = Math.Min(b, i + 1)
                If hi > lo Then total += m_pline(i).DistanceTo(m_pline(i + 1)) * (hi - lo)
            Next
            Return total
        End Function

        ''' <summary>Degree 1 with a knot at every vertex parameter.</summary>
        Public Overrides Function GetNurbForm(ByVal nurbs As OnNurbsCurve) As Integer
            If nurbs Is Nothing OrElse m_pline.Count < 2 Then Return 0
            Dim knots As New List(Of Double) From {0.0}
            For i As Integer = 0 To m_pline.Count - 1
                knots.Add(i)
            Next
            knots.Add(m_pline.Count - 1)
            Return If(nurbs.Create(1, m_pline, Nothing, knots), 1, 0)
        End Function

        Public Overrides Function ToString() As String
            Return "Polyline curve (" & m_pline.Count & " points)"
        End Function
    End Class

    ''' <summary>A rational NURBS curve of any degree with a clamped knot vector.</summary>
    Public Class OnNurbsCurve : Inherits OnCurve
        ''' <summary>Degree + 1.</summary>
        Public m_order As Integer = 2
        ''' <summary>Control points (Euclidean, not weighted).</summary>
        Public m_cv As New List(Of On3dPoint)
        ''' <summary>One weight per control point (all 1 when not rational).</summary>
        Public m_w As New List(Of Double)
        ''' <summary>The full knot vector: m_cv.Count + m_order values, clamped at both ends.</summary>
        Public m_knot As Double() = New Double() {}

        Public Sub New()
        End Sub

        ''' <summary>Clamped curve of the given degree (lowered to points - 1) with uniform knots 0, 1, 2, ...</summary>
        Public Sub New(ByVal degree As Integer, ByVal points As IEnumerable(Of IOn3dPoint))
            Create(degree, points, Nothing, Nothing)
        End Sub

        ''' <summary>Replaces the curve; False (and unchanged) when counts or knots do not fit.</summary>
        Public Function Create(ByVal degree As Integer, ByVal points As IEnumerable(Of IOn3dPoint), ByVal weights As IEnumerable(Of Double), ByVal knots As IEnumerable(Of Double)) As Boolean
            If points Is Nothing Then Return False
            Dim cv As New List(Of On3dPoint)
            For Each p As IOn3dPoint In points
                cv.Add(New On3dPoint(p))
            Next
            If cv.Count = 0 OrElse degree < 0 Then Return False
            degree = Math.Min(degree, cv.Count - 1)
            Dim w As New List(Of Double)
            If weights IsNot Nothing Then w.AddRange(weights)
            If weights Is Nothing Then w.AddRange(Linq.Enumerable.Repeat(1.0, cv.Count))
            If w.Count <> cv.Count OrElse w.Exists(Function(x) x <= 0.0) Then Return False
            Dim k() As Double = If(knots Is Nothing, NurbsMath.ClampedUniform(degree, cv.Count), Linq.Enumerable.ToArray(knots))
            If k.Length <> cv.Count + degree + 1 Then Return False
            For i As Integer = 1 To k.Length - 1
                If k(i) < k(i - 1) Then Return False
            Next
            If k(degree) >= k(cv.Count) Then Return False
            m_order = degree + 1 : m_cv = cv : m_w = w : m_knot = k
            Return True
        End Function

        Public ReadOnly Property Degree() As Integer
            Get
                Return m_order - 1
            End Get
        End Property

        Public Overrides Function Domain() As OnInterval
            If m_cv.Count = 0 Then Return New OnInterval(0, 0)
            Return New OnInterval(m_knot(Degree), m_knot(m_cv.Count))
        End Function

        Friend Overrides Function Evaluate(ByVal t As Double, ByVal fromLeft As Boolean, ByRef d1 As On3dVector, ByRef d2 As On3dVector) As On3dPoint
            d1 = New On3dVector(0, 0, 0) : d2 = New On3dVector(0, 0, 0)
            If m_cv.Count = 0 OrElse Double.IsNaN(t) Then Return Nothing
            Dim p As Integer = Degree
            Dim span As Integer = NurbsMath.FindSpan(m_knot, p, m_cv.Count, t, fromLeft)
            Dim N(,) As Double = NurbsMath.BasisDerivs(span, t, p, m_knot, 2)
            ' homogeneous sums: a(k) = sum N^(k) w P, w(k) = sum N^(k) w
            Dim a(2) As On3dVector, wk(2) As Double
            For k As Integer = 0 To 2
                a(k) = New On3dVector(0, 0, 0)
            Next
            For j As Integer = 0 To p
                Dim i As Integer = span - p + j
                For k As Integer = 0 To 2
                    Dim c As Double = N(k, j) * m_w(i)
                    a(k).Set(a(k).x + c * m_cv(i).x, a(k).y + c * m_cv(i).y, a(k).z + c * m_cv(i).z)
                    wk(k) += c
                Next
            Next
            Dim c0 As On3dVector = a(0) * (1.0 / wk(0))
            d1 = (a(1) - c0 * wk(1)) * (1.0 / wk(0))
            d2 = (a(2) - d1 * (2.0 * wk(1)) - c0 * wk(2)) * (1.0 / wk(0))
            Return New On3dPoint(c0.x, c0.y, c0.z)
        End Function

        Friend Overrides Function Breaks() As Double()
            If m_cv.Count = 0 Then Return New Double() {0.0}
            Dim br As New List(Of Double)
            For i As Integer = Degree To m_cv.Count
                If br.Count = 0 OrElse m_knot(i) > br(br.Count - 1) Then br.Add(m_knot(i))
            Next
            Return br.ToArray()
        End Function

        Public Overrides Function GetNurbForm(ByVal nurbs As OnNurbsCurve) As Integer
            If nurbs Is Nothing OrElse m_cv.Count = 0 Then Return 0
            Return If(nurbs.Create(Degree, m_cv, m_w, m_knot), 1, 0)
        End Function

        ''' <summary>Appends every place in interval where the curve comes within tol1 of the surface, ordered
        ''' by curve parameter; returns how many were added. Crossings are found as sign changes of the
        ''' signed distance to the surface, touches as minima of the distance, both refined.</summary>
        Public Function IntersectSurface(ByVal srf As OnSurface, ByVal events As ArrayOnX_EVENT, ByVal tol1 As Double, ByVal tol2 As Double, Optional ByVal interval As OnInterval = Nothing) As Integer
            If srf Is Nothing OrElse events Is Nothing OrElse m_cv.Count = 0 Then Return 0
            Dim tol As Double = Math.Max(tol1, 1.0E-10)
            Dim a As Double = Domain().Min(), b As Double = Domain().Max()
            If interval IsNot Nothing Then a = Math.Max(a, interval.Min()) : b = Math.Min(b, interval.Max())
            If b < a Then Return 0
            Dim proj As New SurfaceProjector(srf)

            ' samples: 16 per smooth piece inside [a, b]
            Dim ts As New List(Of Double) From {a}
            Dim cuts As New List(Of Double)(Breaks())
            cuts.Add(b)
            Dim lo As Double = a
            For Each c As Double In cuts
                If c <= lo OrElse c > b Then Continue For
                For k As Integer = 1 To 16
                    ts.Add(If(k = 16, c, lo + (c - lo) * k / 16))
                Next
                lo = c
            Next
            ' distances below the noise floor count as exact zeros (a sample on the surface is a hit)
            Dim scale As Double = 1.0
            For Each c As On3dPoint In m_cv
                scale = Math.Max(scale, Math.Max(Math.Abs(c.x), Math.Max(Math.Abs(c.y), Math.Abs(c.z))))
            Next
            Dim zeroTol As Double = 0.00000000001 * scale
            Dim hits As New List(Of Double)
            Dim ds(ts.Count - 1) As Double
            For i As Integer = 0 To ts.Count - 1
                ds(i) = SignedDistance(proj, ts(i))
                If Math.Abs(ds(i)) <= zeroTol Then ds(i) = 0.0 : hits.Add(ts(i))
            Next

            For i As Integer = 0 To ts.Count - 2
                If ds(i) * ds(i + 1) < 0.0 Then
                    ' crossing: bisection on the sign
                    Dim x0 As Double = ts(i), x1 As Double = ts(i + 1), s0 As Double = Math.Sign(ds(i))
                    For iter As Integer = 1 To 100
                        Dim xm As Double = 0.5 * (x0 + x1)
                        If xm <= x0 OrElse xm >= x1 Then Exit For
                        Dim dm As Double = SignedDistance(proj, xm)
                        If Math.Abs(dm) <= zeroTol Then x0 = xm : x1 = xm : Exit For
                        If Math.Sign(dm) = s0 Then x0 = xm Else x1 = xm
                    Next
                    Dim tr As Double = If(Math.Abs(SignedDistance(proj, x0)) <= Math.Abs(SignedDistance(proj, x1)), x0, x1)
                    If Math.Abs(SignedDistance(proj, tr)) <= tol Then hits.Add(tr)
                End If
            Next
            For i As Integer = 0 To ts.Count - 1
                ' touch: a local minimum of the distance not next to a crossing
                Dim di As Double = Math.Abs(ds(i))
                If di = 0.0 Then Continue For
                If i > 0 AndAlso (Math.Abs(ds(i - 1)) < di OrElse ds(i - 1) * ds(i) < 0.0) Then Continue For
                If i < ts.Count - 1 AndAlso (Math.Abs(ds(i + 1)) < di OrElse ds(i + 1) * ds(i) < 0.0) Then Continue For
                Dim x0 As Double = ts(Math.Max(0, i - 1)), x1 As Double = ts(Math.Min(ts.Count - 1, i + 1))
                Dim tr As Double = MinimizeDistance(proj, x0, x1)
                If Math.Abs(SignedDistance(proj, tr)) <= tol Then hits.Add(tr)
            Next

            hits.Sort()
            Dim added As Integer = 0, last As Double = Double.NaN
            For Each t As Double In hits
                If Not Double.IsNaN(last) AndAlso t - last <= 0.000000001 * (1.0 + Math.Abs(b - a)) Then Continue For
                last = t
                Dim x As New OnX_EVENT()
                x.m_a(0) = t : x.m_a(1) = t
                x.m_pointA(0) = PointAt(t) : x.m_pointA(1) = x.m_pointA(0)
                events.Add(x)
                added += 1
            Next
            Return added
        End Function

        ''' <summary>Distance from C(t) to the surface, negative on the side opposite the normal.</summary>
        Private Function SignedDistance(ByVal proj As SurfaceProjector, ByVal t As Double) As Double
            Dim p As On3dPoint = PointAt(t)
            Dim u As Double, v As Double
            If Not proj.Find(p, u, v) Then Return Double.MaxValue
            Dim r As On3dVector = p - proj.Surface.PointAt(u, v)
            Dim d As Double = r.Length()
            Dim n As On3dVector = proj.Surface.NormalAt(u, v)
            If d = 0.0 OrElse n Is Nothing Then Return d
            Return If(r * n < 0.0, -d, d)
        End Function

        ''' <summary>Golden-section search for the smallest distance to the surface on [x0, x1].</summary>
        Private Function MinimizeDistance(ByVal proj As SurfaceProjector, ByVal x0 As Double, ByVal x1 As Double) As Double
            Const g As Double = 0.618033988749895
            Dim c As Double = x1 - g * (x1 - x0), d As Double = x0 + g * (x1 - x0)
            Dim fc As Double = Math.Abs(SignedDistance(proj, c)), fd As Double = Math.Abs(SignedDistance(proj, d))
            For iter As Integer = 1 To 100
                If x1 - x0 <= 1.0E-15 * (1.0 + Math.Abs(x0)) Then Exit For
                If fc <= fd Then
                    x1 = d : d = c : fd = fc : c = x1 - g * (x1 - x0) : fc = Math.Abs(SignedDistance(proj, c))
                Else
                    x0 = c : c = d : fc = fd : d = x0 + g * (x1 - x0) : fd = Math.Abs(SignedDistance(proj, d))
                End If
            Next
            Dim best As Double = If(fc <= fd, c, d)
            ' the ends themselves may be closer (a touch at the interval end)
            For Each e As Double In New Double() {x0, x1}
                If Math.Abs(SignedDistance(proj, e)) < Math.Abs(SignedDistance(proj, best)) Then best = e
            Next
            Return best
        End Function

        Public Overrides Function ToString() As String
            Return "NURBS curve (degree " & Degree & ", " & m_cv.Count & " points)"
        End Function
    End Class

    ''' <summary>One curve/surface intersection: the curve parameter(s) in m_a.</summary>
    Public Class OnX_EVENT
        Public m_a(1) As Double
        ''' <summary>The point on the curve.</summary>
        Public m_pointA(1) As On3dPoint
    End Class

    Public Class ArrayOnX_EVENT : Inherits List(Of OnX_EVENT)
        Public ReadOnly Property First() As OnX_EVENT
            Get
                Return Me(0)
            End Get
        End Property
    End Class

    ''' <summary>Textbook B-spline helpers shared by curves and surfaces.</summary>
    Friend NotInheritable Class NurbsMath

        ''' <summary>Clamped knots 0..0, 1, 2, ..., m..m for count control points.</summary>
        Public Shared Function ClampedUniform(ByVal degree As Integer, ByVal count As Integer) As Double()
            Dim k(count + degree) As Double
            For i As Integer = 0 To k.Length - 1
                k(i) = Math.Max(0, Math.Min(count - degree, i - degree))
            Next
            Return k
        End Function

        ''' <summary>The non-empty span i (knots(i) &lt; knots(i+1)) holding t, from the right (or left) at a knot;
        ''' the first or last span outside the domain.</summary>
        Public Shared Function FindSpan(ByVal knots() As Double, ByVal p As Integer, ByVal count As Integer, ByVal t As Double, ByVal fromLeft As Boolean) As Integer
            Dim last As Integer = p
            For i As Integer = p To count - 1
                If knots(i) >= knots(i + 1) Then Continue For
                last = i
                If t < knots(i + 1) OrElse (fromLeft AndAlso t = knots(i + 1)) Then Return i
            Next
            Return last
        End Function

        ''' <summary>Degree-p basis functions on span i at t and their derivatives: ders(k, j) is the k-th
        ''' derivative of N(i-p+j). The triangular scheme of Piegl and Tiller (algorithm A2.3).</summary>
        Public Shared Function BasisDerivs(ByVal i As Integer, ByVal t As Double, ByVal p As Integer, ByVal U() As Double, ByVal nd As Integer) As Double(,)
            Dim ders(nd, p) As Double
            Dim ndu(p, p) As Double, left(p) As Double, right(p) As Double
            ndu(0, 0) = 1.0
            For j As Integer = 1 To p
                left(j) = t - U(i + 1 - j) : right(j) = U(i + j) - t
                Dim saved As Double = 0.0
                For r As Integer = 0 To j - 1
                    ndu(j, r) = right(r + 1) + left(j - r)
                    Dim temp As Double = ndu(r, j - 1) / ndu(j, r)
                    ndu(r, j) = saved + right(r + 1) * temp
                    saved = left(j - r) * temp
                Next
                ndu(j, j) = saved
            Next
            For j As Integer = 0 To p
                ders(0, j) = ndu(j, p)
            Next
            Dim n As Integer = Math.Min(nd, p)
            Dim a(1, p) As Double
            For r As Integer = 0 To p
                Dim s1 As Integer = 0, s2 As Integer = 1
                a(0, 0) = 1.0
                For k As Integer = 1 To n
                    Dim d As Double = 0.0
                    Dim rk As Integer = r - k, pk As Integer = p - k
                    If r >= k Then
                        a(s2, 0) = a(s1, 0) / ndu(pk + 1, rk)
                        d = a(s2, 0) * ndu(rk, pk)
                    End If
                    Dim j1 As Integer = If(rk >= -1, 1, -rk)
                    Dim j2 As Integer = If(r - 1 <= pk, k - 1, p - r)
                    For j As Integer = j1 To j2
                        a(s2, j) = (a(s1, j) - a(s1, j - 1)) / ndu(pk + 1, rk + j)
                        d += a(s2, j) * ndu(rk + j, pk)
                    Next
                    If r <= pk Then
                        a(s2, k) = -a(s1, k - 1) / ndu(pk + 1, r)
                        d += a(s2, k) * ndu(r, pk)
                    End If
                    ders(k, r) = d
                    Dim sw As Integer = s1 : s1 = s2 : s2 = sw
                Next
            Next
            Dim f As Double = p
            For k As Integer = 1 To n
                For j As Integer = 0 To p
                    ders(k, j) *= f
                Next
                f *= (p - k)
            Next
            Return ders
        End Function
    End Class

End Namespace
