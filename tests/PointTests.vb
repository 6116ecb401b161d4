Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS
Imports Xunit

''' <summary>
''' Solves the point components and checks which item wins, indices into the original list, and how
''' empty items and each kind of geometry are handled.
''' </summary>
Public Class PointTests

    <Fact>
    Public Sub ClosestPointSkipsEmptyEntriesButKeepsTheirIndex()
        ' Index 1 is empty; (0,2,0) and (0,-2,0) tie at distance 2, and the earlier one, index 2
        ' in the original list, is expected.
        Dim c As GH_Component = Solve("CP", P(0, 0, 0), New Object() {P(5, 0, 0), Nothing, P(0, 2, 0), P(0, -2, 0)})
        Near(0, 2, 0, Out(c, 0)(0))
        Assert.Equal(2, Out(c, 1)(0))
        Assert.Equal(2.0, CDbl(Out(c, 2)(0)), 9)
        ' A list holding only an empty item gives an empty result.
        Assert.Null(Out(Solve("CP", P(0, 0, 0), New Object() {Nothing}), 0)(0))
    End Sub

    <Fact>
    Public Sub DecomposeAndDistance()
        Dim c As GH_Component = Solve("pComp", P(1, -2, 3))
        Assert.Equal(New Object() {1.0, -2.0, 3.0}, New Object() {Out(c, 0)(0), Out(c, 1)(0), Out(c, 2)(0)})
        Assert.Equal(5.0, CDbl(Out(Solve("Dist", P(0, 0, 0), P(3, 4, 0)), 0)(0)), 9)
    End Sub

    <Fact>
    Public Sub CylindricalPointIsMeasuredInTheBasePlane()
        ' On the default plane, angle π/2 and radius 2 give (0,2,0).
        Near(0, 2, 0, Out(Solve("Pt", Nothing, Math.PI / 2, 2.0), 0)(0))
        Dim raised As New OnPlane(P(1, 1, 1), V(0, 1, 0), V(-1, 0, 0))
        ' The raised plane has x (0,1,0), y (-1,0,0) and normal (0,0,1): origin (1,1,1) + 2·x +
        ' 3·normal = (1,3,4).
        Near(1, 3, 4, Out(Solve("Pt", raised, 0.0, 2.0, 3.0), 0)(0))
    End Sub

    <Fact>
    Public Sub ObsoleteRectangularGridCountsHalfExtents()
        ' The defaults give 11 points per side from −5 to 5 at unit spacing: 121 points, 100
        ' cells, and the first cell centred at (−4.5,−4.5).
        Dim c As GH_Component = Solve("Component_PointGridRectangular_OBSOLETE")
        Assert.Equal(121, Out(c, 0).Count)
        Assert.Equal(100, Out(c, 1).Count)
        Near(-5, -5, 0, Out(c, 0)(0))
        Near(-4.5, -4.5, 0, Out(c, 2)(0).origin)
        Assert.Equal(5, Out(c, 1)(0).m_pline.Count)
        Assert.True(c.Params.Output(2).Hidden)
    End Sub

    <Fact>
    Public Sub SortOrdersByXThenYThenZWithEmptyItemsFirst()
        ' CObj stops the array from being taken as the whole ParamArray, so it reaches input 0 as
        ' one list.
        Dim c As GH_Component = Solve("Sort Pt", CObj(New Object() {P(3, 0, 0), P(1, 0, 0)}))
        Assert.Equal(New Object() {1, 0}, Out(c, 1).ToArray())
        Near(1, 0, 0, Out(c, 0)(0))
        Dim mixed As GH_Component = Solve("Sort Pt", CObj(New Object() {P(1, 2, 4), P(1, 2, 3), Nothing, P(1, 1, 9)}))
        ' The empty item sorts first, then (1,1,9), (1,2,3), (1,2,4): ties in x fall to y, then to
        ' z.
        Assert.Equal(New Object() {2, 3, 1, 0}, Out(mixed, 1).ToArray())
        Assert.Null(Out(mixed, 0)(0))
    End Sub

    ''' <summary>
    ''' Ten entries, one per kind of geometry plus an empty one; the square, brep and mesh lie at z
    ''' = 0, −1 and −2 below the query point.
    ''' </summary>
    Private Shared Function EveryKind() As Object()
        Dim square As OnNurbsSurface = OnNurbsSurface.FromCorners(P(0, 0, 0), P(10, 0, 0), P(10, 10, 0), P(0, 10, 0))
        Dim mesh As New OnMesh()
        mesh.AddVertex(P(0, 0, -2)) : mesh.AddVertex(P(10, 0, -2)) : mesh.AddVertex(P(0, 10, -2))
        mesh.AddFace(0, 1, 2)
        Return New Object() {P(1, 1, 1), New OnPlane(), New OnLine(P(0, 0, 0), P(10, 0, 0)),
            New OnArc(P(3, 0, 0), P(Math.Sqrt(4.5), Math.Sqrt(4.5), 0), P(0, 3, 0)), New OnCircle(New OnPlane(), 2.0),
            Polyline(P(5, 0, 0), P(5, 10, 0)), square, New OnBrep(OnNurbsSurface.FromCorners(P(0, 0, -1), P(10, 0, -1), P(10, 10, -1), P(0, 10, -1))),
            mesh, Nothing}
    End Function

    <Fact>
    Public Sub PullFindsTheNearestOrOnePullPerItem()
        ' The nearest of all is the point (1,1,1), 4 below (1,1,5).
        Dim nearest As GH_Component = Solve("Pull", P(1, 1, 5), EveryKind(), True)
        Near(1, 1, 1, Out(nearest, 0)(0))
        Assert.Equal(4.0, CDbl(Out(nearest, 1)(0)), 6)

        Dim perItem As GH_Component = Solve("Pull", P(1, 1, 5), EveryKind(), False)
        Dim pts As List(Of Object) = Out(perItem, 0)
        Assert.Equal(10, pts.Count)
        Near(1, 1, 1, pts(0))
        Near(1, 1, 0, pts(1))
        ' The line's closest point (1,0,0) is √(0 + 1 + 25) = √26 away, as asserted below.
        Near(1, 0, 0, pts(2))
        ' The arc and circle points lie along the (1,1) direction at radius 3 and 2.
        Near(Math.Sqrt(4.5), Math.Sqrt(4.5), 0, pts(3))
        Near(Math.Sqrt(2), Math.Sqrt(2), 0, pts(4))
        Near(5, 1, 0, pts(5))
        Near(1, 1, 0, pts(6))
        Near(1, 1, -1, pts(7))
        Near(1, 1, -2, pts(8))
        ' The empty entry keeps its place, with empty point and distance.
        Assert.Null(pts(9))
        Assert.Equal(Math.Sqrt(26), CDbl(Out(perItem, 1)(2)), 6)
        Assert.Null(Out(perItem, 1)(9))
    End Sub

    <Fact>
    Public Sub PullClampsLinesAndArcsToTheirEnds()
        Dim line As New OnLine(P(0, 0, 0), P(10, 0, 0))
        ' (14,3,0) lies past the line's end, so the pull stops at (10,0,0); (−5,1,0) lies beyond
        ' the quarter arc, which clamps to its end (0,3,0).
        Near(10, 0, 0, Out(Solve("Pull", P(14, 3, 0), New Object() {line}, True), 0)(0))
        Dim arc As New OnArc(P(3, 0, 0), P(Math.Sqrt(4.5), Math.Sqrt(4.5), 0), P(0, 3, 0))
        Near(0, 3, 0, Out(Solve("Pull", P(-5, 1, 0), New Object() {arc}, True), 0)(0))
    End Sub

End Class
