Imports RMA.OpenNURBS
Imports VectorComponents.HyperbolicMath
Imports Xunit

''' <summary>
''' Checks HMath's mapping into the Poincaré disc and its segment construction against hand-worked
''' values.
''' </summary>
Public Class HMathTests

    <Fact>
    Public Sub MapsOntoTheUnitDiscAndOntoAnyCircle()
        Dim xm, ym As Double
        Assert.True(HMath.MapToPoincareDisc(0.5, 0, xm, ym))
        ' Radius 0.5 maps to √5 − 2 ≈ 0.236, and the origin stays put.
        Assert.Equal(Math.Sqrt(5) - 2, xm, 9)
        Assert.True(HMath.MapToPoincareDisc(3, 4, xm, ym))
        Assert.True(xm > 0 AndAlso xm * xm + ym * ym < 1)
        Assert.True(HMath.MapToPoincareDisc(0, 0, xm, ym))
        Assert.Equal(0.0, xm)
        Dim disc As New OnCircle(New OnPlane(P(10, 0, 0), V(1, 0, 0), V(0, 1, 0)), 2.0)
        ' (10,1) lies half a radius from the circle's centre along y, so its mapped y is 2·(√5 −
        ' 2) in world units and x keeps the centre's 10.
        Assert.True(HMath.MapToPoincareDisc(10, 1, xm, ym, disc))
        Assert.Equal(10.0, xm, 9)
        Assert.Equal(2 * (Math.Sqrt(5) - 2), ym, 9)
        ' A zero-radius circle cannot be mapped to.
        Assert.False(HMath.MapToPoincareDisc(1, 1, xm, ym, New OnCircle(New OnPlane(), 0.0)))
    End Sub

    <Fact>
    Public Sub SegmentIsAnArcOrthogonalToTheDiscOrADiameterLine()
        Dim arc As OnArc = Nothing, line As OnLine = Nothing
        Assert.Equal(HMath.HyperbolicSegment.Arc, HMath.PoincareSegment(0.5, 0, 0, 0.5, arc, line))
        Near(0.5, 0, 0, arc.StartPoint())
        Near(0, 0.5, 0, arc.EndPoint())
        ' The arc's circle is orthogonal to the unit circle: |c|² = 1.25² + 1.25² = 3.125 = r² + 1
        ' with r² = 2.125, and (0.5,0) lies on it because 0.75² + 1.25² = 2.125.
        Near(1.25, 1.25, 0, arc.plane.origin)
        Assert.Equal(Math.Sqrt(2.125), arc.radius, 9)
        Near(0.5, 0, 0, arc.PointAt(arc.Domain.Min()))
        Dim t As Double
        ' (0.219,0.219) lies on the short arc inside the disc, which shows the arc takes the inner
        ' way between its ends.
        arc.ClosestPointTo(P(0.219, 0.219, 0), t)
        Assert.True(arc.PointAt(t).DistanceTo(P(0.219, 0.219, 0)) < 0.001)

        ' Both points lie on a diameter, so the segment is straight.
        Assert.Equal(HMath.HyperbolicSegment.Line, HMath.PoincareSegment(0.2, 0, 0.6, 0, arc, line))
        Near(0.6, 0, 0, line.to)
        Assert.Equal(HMath.HyperbolicSegment.Line, HMath.PoincareSegment(0, 0, 0.3, 0.3, arc, line))
    End Sub

    <Fact>
    Public Sub SegmentBetweenCoincidentPointsIsInvalid()
        Assert.Equal(HMath.HyperbolicSegment.Invalid, HMath.PoincareSegment(0.3, 0.4, 0.3, 0.4, Nothing, Nothing))
    End Sub

End Class
