Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS
Imports Xunit

''' <summary>
''' Checks the surface divide and frame components on a flat 10 by 10 square, and that the obsolete
''' versions give the same results as single flat lists.
''' </summary>
Public Class SurfaceTests

    Private Shared Function Square() As OnNurbsSurface
        Return OnNurbsSurface.FromCorners(P(0, 0, 0), P(10, 0, 0), P(10, 10, 0), P(0, 10, 0))
    End Function

    <Fact>
    Public Sub DivideSurfaceGivesOneBranchPerRowWithNormalsAndUV()
        ' Two divisions each way give 3 × 3 points; branch k holds the points at the k-th u value,
        ' so branch 1, item 2 is (5,10,0).
        Dim c As GH_Component = Solve("SDivide", Square(), 2, 2)
        Assert.Equal("{0;0;0} {0;0;1} {0;0;2}", String.Join(" ", c.Params.Output(0).VolatileData.Paths))
        For k As Integer = 0 To 2
            Assert.Equal(3, Out(c, 0, k).Count)
            Near(0, 0, 1, Out(c, 1, k)(2))
        Next
        Near(5, 10, 0, Out(c, 0, 1)(2))
        Dim uv As Object = Out(c, 2, 2)(1)
        ' Branch 2 is the last u column, at the domain's maximum u.
        Assert.Equal(Square().Domain(0).Max(), CDbl(uv.x), 9)
        ' A division count of zero produces no output.
        Assert.Empty(Solve("SDivide", Square(), 0, 2).Params.Output(0).VolatileData.Paths)
    End Sub

    <Fact>
    Public Sub ObsoleteDivideSurfaceGivesTheSamePointsFlat()
        Dim flat As List(Of Object) = Out(Solve("Component_DivideSurface_OBSOLETE", Square(), 2, 2), 0)
        Dim tree As GH_Component = Solve("SDivide", Square(), 2, 2)
        Assert.Equal(9, flat.Count)
        For i As Integer = 0 To 8
            ' Flat item i is branch i \ 3, item i Mod 3: the flat list runs branch after branch.
            Dim p As Object = Out(tree, 0, i \ 3)(i Mod 3)
            Near(p.x, p.y, p.z, flat(i))
        Next
    End Sub

    <Fact>
    Public Sub SurfaceFramesHaveTheNormalAsZ()
        Dim c As GH_Component = Solve("SFrames", Square(), 2, 2)
        Assert.Equal(3, c.Params.Output(0).VolatileData.Paths.Count)
        Dim f As OnPlane = Out(c, 0, 1)(1)
        ' At the centre frame, z is the surface normal and x follows u.
        Near(5, 5, 0, f.origin)
        Near(0, 0, 1, f.zaxis)
        Near(1, 0, 0, f.xaxis)
        Dim old As List(Of Object) = Out(Solve("Component_SurfaceFrames_OBSOLETE", Square(), 2, 2), 0)
        Assert.Equal(9, old.Count)
        Near(0, 0, 1, old(8).zaxis)
        ' The last of the nine obsolete frames is at the far corner.
        Near(10, 10, 0, old(8).origin)
    End Sub

End Class
