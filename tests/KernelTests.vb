Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Xunit

''' <summary>
''' Checks behaviour shared by all components: loading, matching of input lists and branches,
''' warnings for missing data, and expiring. One test feeds branches by hand, because Solve only
''' fills branch {0}.
''' </summary>
Public Class KernelTests

    <Fact>
    Public Sub LoadingFindsEveryComponentWithParamsUniqueGuidsAndIcons()
        Dim all As List(Of GH_Component) = ExampleHost.Host.LoadComponents(ExampleHost.Host.LoadPlugin())
        ' 39 components, each with its own GUID.
        Assert.Equal(39, all.Count)
        Assert.Equal(39, New HashSet(Of Guid)(all.ConvertAll(Function(c) c.ComponentGuid)).Count)
        For Each c As GH_Component In all
            Assert.True(c.Params.Input.Count > 0, c.Name)
            ' Only the component nicknamed Dis may have no output.
            Assert.True(c.Params.Output.Count > 0 OrElse c.NickName = "Dis", c.Name)
            If c.Exposure <> GH_Exposure.hidden Then Assert.NotNull(c.Icon_24x24)
        Next
    End Sub

    <Fact>
    Public Sub ItemsMatchLongestListAndBranchesRepeatTheLastOne()
        ' Two A items against one B item: B is reused, giving (1,1,0) and (2,1,0).
        Dim sums As GH_Component = Solve("VAdd", New Object() {V(1, 0, 0), V(2, 0, 0)}, V(0, 1, 0), False)
        Near(1, 1, 0, Out(sums, 0)(0))
        Near(2, 1, 0, Out(sums, 0)(1))

        Dim c As GH_Component = ExampleHost.Host.FindComponent(ExampleHost.Host.LoadComponents(ExampleHost.Host.LoadPlugin()), "VAdd")
        c.Params.Input(0).AddVolatileData(New GH_Path(0), V(1, 0, 0))
        ' A has branches {0} and {1} while B has only {0}, which is reused for {1}, so item 1
        ' there is (6,0,0) + (0,0,1).
        c.Params.Input(0).AddVolatileData(New GH_Path(1), V(5, 0, 0), V(6, 0, 0))
        c.Params.Input(1).AddVolatileData(New GH_Path(0), V(0, 0, 1))
        c.ComputeData()
        Assert.Equal("{0} {1}", String.Join(" ", c.Params.Output(0).VolatileData.Paths))
        Near(6, 0, 1, Out(c, 0, 1)(1))
        Assert.Equal(2, Out(c, 1, 1).Count)
    End Sub

    <Fact>
    Public Sub EmptyRequiredInputWarnsAndOptionalOneDoesNot()
        Dim missing As GH_Component = Solve("VAdd", V(1, 0, 0))
        ' An empty required input warns and produces no output branch.
        Assert.Equal("Input parameter B failed to collect data", missing.RuntimeMessages(GH_RuntimeMessageLevel.Warning)(0))
        Assert.Empty(missing.Params.Output(0).VolatileData.Paths)
        ' Angle with no plane input solves without a warning, giving π/2 between x and z.
        Dim noPlane As GH_Component = Solve("Angle", V(1, 0, 0), V(0, 0, 1))
        Assert.Empty(noPlane.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
        Assert.Equal(Math.PI / 2, CDbl(Out(noPlane, 0)(0)), 9)
    End Sub

    <Fact>
    Public Sub ExpiringClearsAndSolvesAgainWithTheSameInputs()
        Dim c As GH_Component = Solve("Dist", P(0, 0, 0), P(0, 0, 2))
        ' Expiring without recompute clears the output; with recompute the kept inputs give
        ' distance 2 again.
        c.ExpireSolution(False)
        Assert.Empty(c.Params.Output(0).VolatileData.Paths)
        c.ExpireSolution(True)
        Assert.Equal(New Object() {2.0}, Out(c, 0).ToArray())
    End Sub

End Class
