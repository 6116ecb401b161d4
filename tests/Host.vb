Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports Xunit

' Each test loads the plug-in file; under Mono two threads loading it at once once failed with
' "Invalid Image", so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Loads and solves components through the example host, as the program does.</summary>
Public Module Host

    ''' <summary>
    ''' Solves the component named as the start names it. Each input is a value, an Object() list of
    ''' values, or Nothing to leave it at its default.
    ''' </summary>
    Public Function Solve(ByVal name As String, ByVal ParamArray inputs As Object()) As GH_Component
        Dim c As GH_Component = ExampleHost.Host.FindComponent(ExampleHost.Host.LoadComponents(ExampleHost.Host.LoadPlugin()), name)
        For i As Integer = 0 To inputs.Length - 1
            If inputs(i) Is Nothing Then Continue For
            Dim values As Object() = If(TypeOf inputs(i) Is Object(), CType(inputs(i), Object()), New Object() {inputs(i)})
            c.Params.Input(i).AddVolatileData(New GH_Path(0), values)
        Next
        c.ComputeData()
        Return c
    End Function

    ''' <summary>The plain values of output i in branch k (Nothing items kept).</summary>
    Public Function Out(ByVal c As GH_Component, ByVal i As Integer, Optional ByVal k As Integer = 0) As List(Of Object)
        Dim values As New List(Of Object)
        For Each goo As IGH_Goo In c.Params.Output(i).VolatileData.Branch(k)
            values.Add(If(goo Is Nothing, Nothing, goo.Unwrap()))
        Next
        Return values
    End Function

    Public Function P(ByVal x As Double, ByVal y As Double, ByVal z As Double) As On3dPoint
        Return New On3dPoint(x, y, z)
    End Function

    Public Function V(ByVal x As Double, ByVal y As Double, ByVal z As Double) As On3dVector
        Return New On3dVector(x, y, z)
    End Function

    Public Function Polyline(ByVal ParamArray pts As On3dPoint()) As OnPolylineCurve
        Dim pl As New OnPolyline()
        pl.AddRange(pts)
        Return New OnPolylineCurve(pl)
    End Function

    ''' <summary>Asserts a point or vector's coordinates to 6 decimals.</summary>
    Public Sub Near(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal actual As Object)
        Assert.Equal(x, CDbl(actual.x), 6)
        Assert.Equal(y, CDbl(actual.y), 6)
        Assert.Equal(z, CDbl(actual.z), 6)
    End Sub

End Module
