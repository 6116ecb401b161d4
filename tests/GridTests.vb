Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS
Imports Xunit

''' <summary>
''' Solves the grid and cloud components, mostly on the default plane (input left as Nothing), and
''' checks branch layout, point positions, cell outlines and error messages. Paths joins an output's
''' branch paths into one string, so a whole layout is compared at once.
''' </summary>
Public Class GridTests

    Private Shared Function Paths(ByVal c As GH_Component, ByVal i As Integer) As String
        Return String.Join(" ", c.Params.Output(i).VolatileData.Paths)
    End Function

    <Fact>
    Public Sub SquareAndRectangularGridsGiveOneBranchPerColumn()
        ' Size 2 with extents 2 by 1 gives two cell columns and three point columns, one branch
        ' each.
        Dim sq As GH_Component = Solve("SqGrid", Nothing, 2.0, 2, 1)
        Assert.Equal("{0;0;0} {0;0;1}", Paths(sq, 0))
        Assert.Equal("{0;0;0} {0;0;1} {0;0;2}", Paths(sq, 1))
        ' Point column 2, row 1 lies at (2·2, 1·2, 0).
        Near(4, 2, 0, Out(sq, 1, 2)(1))
        ' A square cell outline repeats its first corner, so 4 corners give 5 points.
        Assert.Equal(5, Out(sq, 0, 1)(0).m_pline.Count)

        ' Cell size 1 in x and 3 in y with extents 1 by 2, so point column 1, row 2 is at (1, 6,
        ' 0).
        Dim rec As GH_Component = Solve("RecGrid", Nothing, 1.0, 3.0, 1, 2)
        Assert.Equal(2, Out(rec, 0, 0).Count)
        Near(1, 6, 0, Out(rec, 1, 1)(2))
        ' Extent 0 only warns here; the triangular grid treats it as an error.
        Assert.Equal("Grid extents cannot be less than 1.", Solve("SqGrid", Nothing, 1.0, 0, 5).RuntimeMessages(GH_RuntimeMessageLevel.Warning)(0))
    End Sub

    <Fact>
    Public Sub HexagonalColumnsInterlock()
        ' Hexagon columns step 1.5 in x and rows step √3 in y; odd columns are raised by √0.75,
        ' half a row, and even ones are not, as (3, √3) in column 2 shows.
        Dim c As GH_Component = Solve("HexGrid", Nothing, 1.0, 3, 2)
        Near(0, 0, 0, Out(c, 1, 0)(0))
        Near(1.5, Math.Sqrt(0.75), 0, Out(c, 1, 1)(0))
        Near(3, Math.Sqrt(3), 0, Out(c, 1, 2)(1))
        ' Six corners plus the repeated first give 7 points.
        Assert.Equal(7, Out(c, 0, 0)(0).m_pline.Count)
    End Sub

    <Fact>
    Public Sub TriangularCentroidsAlternateUpAndDown()
        Dim c As GH_Component = Solve("TriGrid", Nothing, 1.0, 2, 2)
        Assert.Equal("{0;0;0} {0;0;1}", Paths(c, 1))
        ' The upward triangle (0,0),(1,0),(0.5,√0.75) has centroid height √0.75/3; the downward
        ' one with its apex at (1,0) has 2√0.75/3.
        Near(0.5, Math.Sqrt(0.75) / 3, 0, Out(c, 1, 0)(0))
        Near(1, 2 * Math.Sqrt(0.75) / 3, 0, Out(c, 1, 1)(0))
        Assert.True(c.Params.Output(1).Hidden)
        Assert.Equal("Grid extents cannot be less than 1.", Solve("TriGrid", Nothing, 1.0, 1, 0).RuntimeMessages(GH_RuntimeMessageLevel.Error)(0))
    End Sub

    <Fact>
    Public Sub SphericalCloudSpreadsPointsOverTheSphere()
        Dim c As GH_Component = Solve("SphCloud", P(0, 0, 0), 10.0, 12)
        Dim pts As List(Of Object) = Out(c, 0)
        Assert.Equal(12, pts.Count)
        ' Every point lies on the radius-10 sphere, output 1 holds unit vectors, and no two points
        ' are 5 or closer.
        For i As Integer = 0 To 11
            Assert.Equal(10.0, CDbl(pts(i).DistanceTo(P(0, 0, 0))), 6)
            Assert.Equal(1.0, CDbl(Out(c, 1)(i).Length()), 6)
            For j As Integer = i + 1 To 11
                Assert.True(pts(i).DistanceTo(pts(j)) > 5.0)
            Next
        Next
        ' A fresh solve reproduces point 4, so placement does not vary between runs.
        Near(pts(4).x, pts(4).y, pts(4).z, Out(Solve("SphCloud", P(0, 0, 0), 10.0, 12), 0)(4))
    End Sub

    <Fact>
    Public Sub SphericalCloudRejectsTooFewPointsAndNoRadius()
        Dim one As GH_Component = Solve("SphCloud", P(0, 0, 0), 10.0, 1)
        Assert.Equal("Cloud needs to have at least 2 particles", one.RuntimeMessages(GH_RuntimeMessageLevel.Error)(0))
        Assert.Empty(one.Params.Output(0).VolatileData.Paths)
        Dim flat As GH_Component = Solve("SphCloud", P(0, 0, 0), 0.0, 12)
        Assert.Equal("Sphere radius must be larger than zero", flat.RuntimeMessages(GH_RuntimeMessageLevel.Error)(0))
        Assert.Empty(flat.Params.Output(0).VolatileData.Paths)
    End Sub

End Class
