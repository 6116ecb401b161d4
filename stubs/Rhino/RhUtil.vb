' Stand-in for the CAD SDK's application utilities (class RhUtil): curve division, rail frames
' and pulling curves to meshes. Written from what the plug-in calls; the SDK itself is not
' available here.
Imports System.Collections.Generic
Imports RMA.OpenNURBS

Namespace RMA.Rhino

    Public NotInheritable Class RhUtil

        ''' <summary>With count &gt; 0: count pieces of equal arc length (start, each piece end, and the curve
        ''' end when includeEnd and the curve is open). Otherwise with length &gt; 0: a point every length
        ''' of arc length from the start (False when the curve is not longer). reverse measures from the end.</summary>
        Public Shared Function RhinoDivideCurve(ByVal curve As IOnCurve, ByVal count As Integer, ByVal length As Double, ByVal reverse As Boolean, ByVal includeEnd As Boolean, ByVal points As ArrayOn3dPoint, ByVal params As Arraydouble) As Boolean
            If curve Is Nothing OrElse points Is Nothing OrElse params Is Nothing Then Return False
            Dim total As Double
            If Not curve.GetLength(total) OrElse Not (total > 0.0) Then Return False
            Dim lengths As New List(Of Double)
            If count > 0 Then
                For k As Integer = 0 To count - 1
                    lengths.Add(total * k / count)
                Next
                If includeEnd AndAlso Not curve.IsClosed() Then lengths.Add(total)
            ElseIf length > 0.0 Then
                If total <= length Then Return False
                Dim n As Integer = CInt(Math.Floor(total / length + 0.000000001))
                For k As Integer = 0 To n
                    lengths.Add(Math.Min(total, k * length))
                Next
            Else
                Return False
            End If
            If reverse Then lengths = lengths.ConvertAll(Function(s) total - s)
            Dim dom As OnInterval = curve.Domain()
            Dim ts() As Double = curve.ParametersAtLengths(lengths)
            For i As Integer = 0 To ts.Length - 1
                ' the ends exactly, not a solved approximation of them
                If lengths(i) <= 0.0 Then ts(i) = dom.Min()
                If lengths(i) >= total Then ts(i) = dom.Max()
                params.Append(ts(i))
                points.Append(curve.PointAt(ts(i)))
            Next
            Return True
        End Function

        ''' <summary>One frame per parameter: origin on the curve, z the unit tangent. The first y is startY
        ''' made perpendicular (any perpendicular when unset or parallel); each later frame is the previous
        ''' one carried along the curve without twist (rotation-minimizing, by double reflection).</summary>
        Public Shared Function RhinoGet1RailFrames(ByVal curve As IOnCurve, ByVal params() As Double, ByVal startY As IOn3dVector, ByRef frames() As OnPlane) As Boolean
            If curve Is Nothing OrElse params Is Nothing OrElse params.Length = 0 Then Return False
            Dim t As Double = params(0)
            Dim p As On3dPoint = curve.PointAt(t)
            Dim z As On3dVector = curve.TangentAt(t)
            If p Is Nothing OrElse z.Length() < 0.5 Then Return False
            Dim y As On3dVector = Nothing
            If startY IsNot Nothing AndAlso startY.IsValid() Then
                y = startY - z * (startY * z)
                If y.Length() <= 0.000000001 * startY.Length() OrElse Not y.Unitize() Then y = Nothing
            End If
            If y Is Nothing Then y = New OnPlane(p, z).yaxis
            Dim result(params.Length - 1) As OnPlane
            result(0) = MakeFrame(p, y, z)
            Dim br() As Double = curve.Breaks()
            Dim dom As OnInterval = curve.Domain()
            For i As Integer = 1 To params.Length - 1
                Dim a As Double = params(i - 1), b As Double = params(i)
                ' small steps, with every break between a and b as a node
                Dim nodes As New List(Of Double) From {a}
                For Each c As Double In br
                    If (c - a) * (c - b) < 0.0 Then nodes.Add(c)
                Next
                nodes.Add(b)
                If b < a Then nodes.Sort(Function(m, n) n.CompareTo(m)) Else nodes.Sort()
                Dim steps As New List(Of Double) From {a}
                For k As Integer = 1 To nodes.Count - 1
                    Dim m As Integer = Math.Max(1, CInt(Math.Ceiling(256.0 * Math.Abs(nodes(k) - nodes(k - 1)) / Math.Max(dom.Length(), 1.0E-300))))
                    For s As Integer = 1 To m
                        steps.Add(If(s = m, nodes(k), nodes(k - 1) + (nodes(k) - nodes(k - 1)) * s / m))
                    Next
                Next
                For k As Integer = 1 To steps.Count - 1
                    Dim p1 As On3dPoint = curve.PointAt(steps(k))
                    Dim z1 As On3dVector = curve.TangentAt(steps(k))
                    If p1 Is Nothing OrElse z1.Length() < 0.5 Then Return False
                    y = Carry(y, p1 - p, z, z1)
                    If Not y.Unitize() Then Return False
                    p = p1 : z = z1
                Next
                result(i) = MakeFrame(curve.PointAt(b), y, curve.TangentAt(b))
            Next
            frames = result
            Return True
        End Function

        ''' <summary>y carried one step: reflection in the plane normal to the chord, then in the one that
        ''' maps the reflected tangent z onto z1 (a rotation; falls back to projection when a reflection
        ''' is undefined); the result is made exactly perpendicular to z1.</summary>
        Private Shared Function Carry(ByVal y As On3dVector, ByVal chord As On3dVector, ByVal z As On3dVector, ByVal z1 As On3dVector) As On3dVector
            If chord * chord <= 1.0E-24 * (1.0 + y * y) Then chord = z
            Dim tL As On3dVector = Reflect(z, chord)
            Dim v2 As On3dVector = z1 - tL
            If v2 * v2 > 1.0E-24 Then y = Reflect(Reflect(y, chord), v2)
            Return y - z1 * (y * z1)
        End Function

        ''' <summary>v reflected in the plane through the origin perpendicular to n (v when n is zero).</summary>
        Private Shared Function Reflect(ByVal v As On3dVector, ByVal n As On3dVector) As On3dVector
            Dim nn As Double = n * n
            If nn <= 1.0E-30 Then Return New On3dVector(v)
            Return v - n * (2.0 * (n * v) / nn)
        End Function

        Private Shared Function MakeFrame(ByVal origin As IOn3dPoint, ByVal y As IOn3dVector, ByVal z As IOn3dVector) As OnPlane
            Dim f As New OnPlane()
            f.origin = New On3dPoint(origin)
            f.zaxis = New On3dVector(z) : f.zaxis.Unitize()
            f.yaxis = New On3dVector(y) : f.yaxis.Unitize()
            f.xaxis = OnUtil.ON_CrossProduct(f.yaxis, f.zaxis)
            Return f
        End Function

        ''' <summary>The curve pulled onto the mesh: the closest mesh points of points sampled along the
        ''' curve (the first the pull of its start), repeats dropped; Nothing when nothing can be pulled.</summary>
        Public Shared Function RhinoPullCurveToMesh(ByVal curve As IOnCurve, ByVal mesh As OnMesh, ByVal tol As Double) As OnPolylineCurve
            If curve Is Nothing OrElse mesh Is Nothing Then Return Nothing
            Dim pline As New OnPolyline()
            Dim br() As Double = curve.Breaks()
            Dim ts As New List(Of Double) From {br(0)}
            For i As Integer = 0 To br.Length - 2
                For k As Integer = 1 To 32
                    ts.Add(If(k = 32, br(i + 1), br(i) + (br(i + 1) - br(i)) * k / 32))
                Next
            Next
            For Each t As Double In ts
                Dim q As On3dPoint = Nothing
                If Not mesh.GetClosestPoint(curve.PointAt(t), q) Then Continue For
                If pline.Count > 0 AndAlso pline(pline.Count - 1).DistanceTo(q) <= Math.Max(tol, 0.0) Then Continue For
                pline.Append(q)
            Next
            If pline.Count = 0 Then Return Nothing
            Return New OnPolylineCurve(pline)
        End Function
    End Class

End Namespace
