Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS
Imports Xunit

''' <summary>
''' Solves the plug-in's curve components through Solve and checks their outputs on a few small
''' curves. Kinked is a right-angle polyline of two 10-long segments whose parameter runs one unit
''' per segment, Arch is a quadratic arch, and the rest are straight lines. The tests cover division
''' by count, chord distance and arc length, and single, horizontal, perpendicular and closed-loop
''' frames. The loop test also calls RhUtil.RhinoGet1RailFrames directly, to compare the component's
''' frames with the raw carried ones. Items come back as Object and are used late-bound.
''' </summary>
Public Class CurveTests

    Private Shared ReadOnly Kinked As OnPolylineCurve = Polyline(P(0, 0, 0), P(10, 0, 0), P(10, 10, 0))

    ''' <summary>A degree-2 arch over the x axis, bending down at its top.</summary>
    Private Shared Function Arch() As OnNurbsCurve
        ' The three control points make a quadratic Bezier, so its mid-parameter point is
        ' 0.25·(0,0,0) + 0.5·(5,5,0) + 0.25·(10,0,0) = (5,2.5,0), the origin several tests expect.
        Return New OnNurbsCurve(2, New List(Of On3dPoint) From {P(0, 0, 0), P(5, 5, 0), P(10, 0, 0)})
    End Function

    ''' <summary>
    ''' Midpoint of the domain, so callers need not know how the curve is parameterised.
    ''' </summary>
    Private Shared Function Mid(ByVal c As IOnCurve) As Double
        Return 0.5 * (c.Domain().Min() + c.Domain().Max())
    End Function

    <Fact>
    Public Sub FrameFollowsTheBendOrFallsBackToTheTangent()
        Dim bent As OnPlane = Out(Solve("Frame", Arch(), Mid(Arch())), 0)(0)
        Near(5, 2.5, 0, bent.origin)
        ' At the top of the arch the tangent is (1,0,0) and y points down, toward the inside of
        ' the bend.
        Near(1, 0, 0, bent.xaxis)
        Near(0, -1, 0, bent.yaxis)
        ' Parameter 0.5 is the middle of Kinked's straight first segment, where no bend can guide
        ' y; y (0,-1,0) and z (0,0,-1) form a right-handed set with the tangent (1,0,0).
        Dim straight As OnPlane = Out(Solve("Frame", Kinked, 0.5), 0)(0)
        Near(5, 0, 0, straight.origin)
        Near(0, -1, 0, straight.yaxis)
        Near(0, 0, -1, straight.zaxis)
    End Sub

    <Fact>
    Public Sub HorizontalFramesStayLevel()
        Dim slope As OnPolylineCurve = Polyline(P(0, 0, 0), P(10, 0, 10))
        ' At parameter 0.5 the sloped line is at (5,0,5); the expected x is the level part of its
        ' tangent (1,0,1), and y is level too.
        Dim f As OnPlane = Out(Solve("HFrame", slope, 0.5), 0)(0)
        Near(5, 0, 5, f.origin)
        Near(1, 0, 0, f.xaxis)
        Near(0, 1, 0, f.yaxis)
        Dim frames As List(Of Object) = Out(Solve("HFrames", slope, 2), 0)
        Assert.Equal(3, frames.Count)
        ' z = x × y = (0,0,1): horizontal frames keep z vertical whatever the slope.
        Near(0, 0, 1, frames(2).zaxis)
        ' A vertical line has no horizontal tangent part, so no frame is output.
        Assert.Empty(Out(Solve("HFrames", Polyline(P(0, 0, 0), P(0, 0, 10)), 2), 0))
    End Sub

    <Fact>
    Public Sub DivideAddsKinksInParameterOrder()
        Dim c As GH_Component = Solve("Divide", Kinked, 4, True)
        ' Four equal pieces put parameters at 0, 0.5, 1, 1.5 and 2, and the kink at 1.0 is added
        ' again, giving six entries in parameter order with 1.0 twice.
        Assert.Equal(New Object() {0.0, 0.5, 1.0, 1.0, 1.5, 2.0}, Out(c, 2).ToArray())
        ' Entry 4 is parameter 1.5, halfway up the second segment, where the tangent is (0,1,0).
        Near(10, 5, 0, Out(c, 0)(4))
        Near(0, 1, 0, Out(c, 1)(4))
        ' Leaving out the end leaves five points.
        Assert.Equal(5, Out(Solve("Divide", Kinked, 4, False), 0).Count)
        ' Count 0 makes no divisions, so only the kink parameter remains.
        Assert.Equal(New Object() {1.0}, Out(Solve("Divide", Kinked, 0, True), 2).ToArray())
    End Sub

    <Fact>
    Public Sub DivideDistanceStepsByChord()
        ' Five points each 5 apart in straight-line distance: on Kinked these fall at every 5
        ' units along its two 10-long legs.
        Dim pts As List(Of Object) = Out(Solve("DivDist", Kinked, 5.0), 0)
        Assert.Equal(5, pts.Count)
        For i As Integer = 1 To pts.Count - 1
            Assert.Equal(5.0, CDbl(pts(i).DistanceTo(pts(i - 1))), 4)
        Next
        Dim arc As List(Of Object) = Out(Solve("DivDist", Arch(), 3.0), 0)
        Assert.True(arc.Count >= 3)
        ' On the arch, successive chords are checked, not arc lengths.
        Assert.Equal(3.0, CDbl(arc(2).DistanceTo(arc(1))), 4)
    End Sub

    <Fact>
    Public Sub DivideLengthStepsByArcLength()
        Dim line As OnPolylineCurve = Polyline(P(0, 0, 0), P(10, 0, 0))
        Dim c As GH_Component = Solve("DivLength", line, 3.0)
        ' Along a 10-long line, steps of 3 give points at 0, 3, 6 and 9; the leftover 1 gets no
        ' point.
        Assert.Equal(4, Out(c, 0).Count)
        Near(9, 0, 0, Out(c, 0)(3))
        ' A length longer than the curve still yields the start point alone.
        Dim longer As List(Of Object) = Out(Solve("DivLength", line, 20.0), 0)
        Assert.Equal(1, longer.Count)
        Near(0, 0, 0, longer(0))
        Dim zero As GH_Component = Solve("DivLength", line, 0.0)
        ' Zero length is an error and leaves no output branch.
        Assert.Equal("Division length too small, operation aborted", zero.RuntimeMessages(GH_RuntimeMessageLevel.Error)(0))
        Assert.Empty(zero.Params.Output(0).VolatileData.Paths)
    End Sub

    <Fact>
    Public Sub CurveFramesAtEqualArcLengths()
        Dim c As GH_Component = Solve("Frames", Arch(), 2)
        Dim frames As List(Of Object) = Out(c, 0)
        ' Two equal arc-length pieces of the symmetric arch put the middle frame at its top,
        ' (5,2.5,0).
        Assert.Equal(3, frames.Count)
        Near(5, 2.5, 0, frames(1).origin)
        Near(0, -1, 0, frames(1).yaxis)
        ' Kinked's first frame lies on its straight segment and takes the same y as the single
        ' frame at 0.5.
        Near(0, -1, 0, Out(Solve("Frames", Kinked, 2), 0)(0).yaxis)
    End Sub

    <Fact>
    Public Sub PerpendicularFrameHasTheTangentAsNormal()
        Dim f As OnPlane = Out(Solve("PFrame", Arch(), Mid(Arch())), 0)(0)
        Near(5, 2.5, 0, f.origin)
        ' Perpendicular frames take the tangent as z, here (1,0,0) at the top of the arch.
        Near(1, 0, 0, f.zaxis)
        Dim outside As GH_Component = Solve("PFrame", Polyline(P(0, 0, 0), P(10, 0, 0)), 2.0)
        ' Parameter 2.0 lies outside the line's domain; the component warns but still outputs a
        ' frame.
        Assert.Equal("Parameter is not within curve domain, results may be unexpected", outside.RuntimeMessages(GH_RuntimeMessageLevel.Warning)(0))
        Near(1, 0, 0, Out(outside, 0)(0).zaxis)
    End Sub

    <Fact>
    Public Sub PerpendicularFramesDoNotTwist()
        ' Four divisions plus the end give five frames; on a straight line x must not turn.
        Dim straight As List(Of Object) = Out(Solve("PFrames", Polyline(P(0, 0, 0), P(0, 0, 10)), 4, True), 0)
        Assert.Equal(5, straight.Count)
        For Each f As OnPlane In straight
            Near(0, 0, 1, f.zaxis)
            Near(straight(0).xaxis.x, straight(0).xaxis.y, straight(0).xaxis.z, f.xaxis)
        Next
        Dim loop3d As OnPolylineCurve = Polyline(P(0, 0, 0), P(10, 0, 0), P(10, 10, 0), P(0, 10, 10), P(0, 0, 0))
        Dim closed As GH_Component = Solve("PFrames", loop3d, 8, True)
        ' The loop is closed, so eight divisions give eight parameters with no repeated end.
        Assert.Equal(8, Out(closed, 1).Count)
        ' frame i turns by i/8 of the twist between the last untwisted frame and the first
        Dim raw() As OnPlane = Nothing
        Dim ts() As Double = Out(closed, 1).ConvertAll(Function(t) CDbl(t)).ToArray()
        ' Raw carried frames at the same parameters, started from y = (0,1,0), for comparison with
        ' the component's output.
        RMA.Rhino.RhUtil.RhinoGet1RailFrames(loop3d, ts, V(0, 1, 0), raw)
        ' Frame 7's x projected into frame 0's plane; its angle from frame 0's x is the twist the
        ' check below distributes.
        Dim lastX As On3dVector = raw(0).ClosestPointTo(raw(0).origin + raw(7).xaxis) - raw(0).origin
        lastX.Unitize()
        Dim twist As Double = Math.Acos(raw(0).xaxis * lastX)
        ' A measurable twist is required, so the per-frame check is meaningful.
        Assert.True(twist > 0.1)
        For i As Integer = 0 To 7
            ' Min(1.0, …) keeps a dot product rounded above 1 from making Acos return NaN; at i =
            ' 0 the component frame must equal the raw one.
            Assert.Equal(i / 8.0 * twist, Math.Acos(Math.Min(1.0, raw(i).xaxis * Out(closed, 0)(i).xaxis)), 6)
        Next
        ' on a smooth loop the correction closes the twist instead of doubling it
        Dim twisted As New OnNurbsCurve(3, New List(Of On3dPoint) From {P(0, 0, 0), P(4, 0, 0), P(10, 0, 3), P(10, 10, 0), P(0, 10, 6), P(-4, 0, 0), P(0, 0, 0)})
        ' A closed cubic whose first and last control points coincide, split into 32 frames.
        Dim fs As List(Of Object) = Out(Solve("PFrames", twisted, 32, True), 0)
        Dim first As OnPlane = fs(0)
        Dim closing As On3dVector = first.ClosestPointTo(first.origin + fs(31).xaxis) - first.origin
        closing.Unitize()
        ' A dot above 0.999 means the last x, projected into the first plane, lies within about
        ' 2.6 degrees of the first x.
        Assert.True(first.xaxis * closing > 0.999)
        Dim unaligned As List(Of Object) = Out(Solve("PFrames", loop3d, 8, False), 0)
        ' With the last input False, the first frame's z is still along the first segment,
        ' (1,0,0).
        Near(1, 0, 0, unaligned(0).zaxis)
    End Sub

    <Fact>
    Public Sub ObsoleteDivideAndFramesOutputFlatLists()
        ' The obsolete divider splits the 10-long line in two: points at 0, 5 and 10 with
        ' parameters 0, 0.5 and 1, all in one flat branch.
        Dim c As GH_Component = Solve("Div", Polyline(P(0, 0, 0), P(10, 0, 0)), 2)
        Assert.Equal(3, Out(c, 0).Count)
        Near(5, 0, 0, Out(c, 0)(1))
        Assert.Equal(New Object() {0.0, 0.5, 1.0}, Out(c, 2).ToArray())
        ' Along a line toward +y, the last frame sits at its end with z = (0,1,0).
        Dim frm As GH_Component = Solve("Frm", Polyline(P(0, 0, 0), P(0, 10, 0)), 2)
        Assert.Equal(3, Out(frm, 0).Count)
        Near(0, 1, 0, Out(frm, 0)(2).zaxis)
        Near(0, 10, 0, Out(frm, 0)(2).origin)
    End Sub

End Class
