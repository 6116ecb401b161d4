Option Strict On
Imports RMA

Namespace HyperbolicMath

    ''' <summary>
    ''' Shared helpers for mapping plane points onto a Poincare disc and building segments on it.
    ''' </summary>
    Public NotInheritable Class HMath

        ''' <summary>
        ''' Threshold used by PoincareSegment to treat endpoints as coincident or as lying on the
        ''' disc centre.
        ''' </summary>
        Public Const tolerance As Double = 0.0000000000000001

        ' Mapping

        ''' <summary>
        ''' Projects a point from the plane onto the Poincare Disc (radius 1.0).
        ''' </summary>
        ''' <param name="x">X value of plane point.</param>
        ''' <param name="y">Y value of plane point.</param>
        ''' <param name="xm">Projected x value.</param>
        ''' <param name="ym">Projected y value.</param>
        ''' <returns>True if succesful.</returns>
        Public Shared Function MapToPoincareDisc(ByVal x As Double, ByVal y As Double, _
                                                 ByRef xm As Double, ByRef ym As Double) As Boolean

            ' The centre maps to itself.
            If Math.Abs(x) < 1.0E-32 AndAlso Math.Abs(y) < 1.0E-32 Then
                xm = 0
                ym = 0
                Return True
            End If

            Dim teta As Double = Math.Atan2(y, x)
            Dim r As Double = Math.Sqrt(x * x + y * y)

            ' The output distance from the centre is s and does not depend on the input direction.
            ' s stays below 1 for every r. For example, r = 0.5 gives s = 0.5 / (1 + √1.25) = 0.236.
            Dim s As Double = r / (1.0 + Math.Sqrt(1.0 + r * r))
            xm = s * Math.Cos(teta)
            ym = s * Math.Sin(teta)

            Return True
        End Function

        ''' <summary>
        ''' Projects a point from the plane onto the Poincare Disc (general radius).
        ''' </summary>
        ''' <param name="x">X-value of plane point.</param>
        ''' <param name="y">Y.value of plane point.</param>
        ''' <param name="xm">Projected X-value.</param>
        ''' <param name="ym">Projected Y-value.</param>
        ''' <param name="disc">Poincare Disc to project on.</param>
        ''' <returns>True if successful.</returns>
        Public Shared Function MapToPoincareDisc(ByVal x As Double, ByVal y As Double, _
                                                 ByRef xm As Double, ByRef ym As Double, _
                                                 ByVal disc As OpenNURBS.IOnCircle) As Boolean
            ' error condition
            If disc.radius <= 1.0E-32 Then Return False

            ' scaling
            x -= disc.plane.origin.x
            ' Only the world X and Y of the plane origin are subtracted, which moves the point
            ' into unit-disc coordinates before the radius scaling.
            y -= disc.plane.origin.y
            Dim scale As Double = 1.0 / disc.radius
            x *= scale
            y *= scale

            ' The result is in unit-disc units, so the scaling and translation below undo the
            ' steps above in reverse order.
            If MapToPoincareDisc(x, y, xm, ym) = False Then Return False

            ' dilate
            xm *= disc.radius
            ym *= disc.radius

            xm += disc.plane.origin.x
            ym += disc.plane.origin.y

            Return True
        End Function

        ' Hyperbolic segments on the Poincare Disc

        Public Enum HyperbolicSegment
            ''' <summary>
            ''' Returned when the two endpoints coincide within tolerance or a length check fails.
            ''' </summary>
            Invalid
            Line
            Arc
        End Enum

        Public Shared Function PoincareSegment(ByVal x0 As Double, ByVal y0 As Double, _
                                               ByVal x1 As Double, ByVal y1 As Double, _
                                               ByRef arc As OpenNURBS.OnArc, ByRef line As OpenNURBS.OnLine) As HyperbolicSegment

            ' paramterer
            If Math.Abs(x1 - x0) < tolerance AndAlso Math.Abs(y1 - y0) < tolerance Then Return HyperbolicSegment.Invalid

            ' points on origin
            If Math.Abs(x0) < tolerance AndAlso Math.Abs(y0) < tolerance Then
                ' A segment with one end on the disc centre is returned as a straight line.
                ' Hyperbolic geodesics through the centre are diameters.
                line = New OpenNURBS.OnLine(New OpenNURBS.On3dPoint(x0, y0, 0.0), New OpenNURBS.On3dPoint(x1, y1, 0.0))
                Return HyperbolicSegment.Line
            End If
            If Math.Abs(x1) < tolerance AndAlso Math.Abs(y1) < tolerance Then
                line = New OpenNURBS.OnLine(New OpenNURBS.On3dPoint(x0, y0, 0.0), New OpenNURBS.On3dPoint(x1, y1, 0.0))
                Return HyperbolicSegment.Line
            End If

            ' error condition
            Dim d0 As Double = Math.Sqrt(x0 * x0 + y0 * y0)
            If d0 < tolerance Then Return HyperbolicSegment.Invalid
            Dim d1 As Double = 1.0 / d0

            Dim inverse As New OpenNURBS.On3dVector(x0, y0, 0.0)
            inverse.Unitize()
            inverse *= d1

            ' The segment lies on the circle through both points and the first point's inverse; it
            ' is straight when both points lie on one diameter.
            If Math.Abs(x0 * y1 - y0 * x1) < tolerance Then
                line = New OpenNURBS.OnLine(New OpenNURBS.On3dPoint(x0, y0, 0.0), New OpenNURBS.On3dPoint(x1, y1, 0.0))
                Return HyperbolicSegment.Line
            End If
            Dim p0 As New OpenNURBS.On3dPoint(x0, y0, 0.0)
            Dim p1 As New OpenNURBS.On3dPoint(x1, y1, 0.0)
            Dim circle As New OpenNURBS.OnArc(p0, p1, New OpenNURBS.On3dPoint(inverse.x, inverse.y, 0.0))
            ' The arc inside the disc lies on the far side of the chord from the inverse point.
            Dim n As New OpenNURBS.On3dVector(y0 - y1, x1 - x0, 0.0)
            n.Unitize()
            If (inverse.x - x0) * n.x + (inverse.y - y0) * n.y > 0 Then n = -n
            arc = New OpenNURBS.OnArc(p0, circle.plane.origin + n * circle.radius, p1)
            Return HyperbolicSegment.Arc
        End Function

    End Class

End Namespace
