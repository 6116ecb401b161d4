Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Display
Imports Grasshopper.Kernel
Imports GH_IO.Serialization
Imports Xunit

''' <summary>
''' Solves the vector components and checks their arithmetic and angle conventions, then the display
''' component's drawing, context-menu gradient and saved settings. Draw and Click drive the display
''' component as a viewport and its menu would.
''' </summary>
Public Class VectorTests

    <Fact>
    Public Sub UnitScalesToLengthOneAndConstantsScaleTheAxes()
        ' (3,4,0) has length 5, giving (0.6,0.8,0).
        Near(0.6, 0.8, 0, Out(Solve("Unit", V(3, 4, 0)), 0)(0))
        Near(2, 0, 0, Out(Solve("X", 2.0), 0)(0))
        ' With no input, the factor defaults to 1.
        Near(0, 1, 0, Out(Solve("Y"), 0)(0))
        Near(0, 0, -3, Out(Solve("Z", -3.0), 0)(0))
    End Sub

    <Fact>
    Public Sub AdditionUnitizesTheSum()
        ' (3,0,0) + (0,4,0) = (3,4,0), of length 5, unitized to (0.6,0.8,0); output 1 is then
        ' length 1.
        Dim c As GH_Component = Solve("VAdd", V(3, 0, 0), V(0, 4, 0), True)
        Near(0.6, 0.8, 0, Out(c, 0)(0))
        Assert.Equal(1.0, CDbl(Out(c, 1)(0)), 9)
    End Sub

    <Fact>
    Public Sub MassAdditionUnitizesCopiesOfTheInputs()
        Dim a As RMA.OpenNURBS.On3dVector = V(0, 2, 0)
        ' Unitized inputs (0,1,0) + (1,0,0) sum to (1,1,0), raw ones to (3,2,0); a must still read
        ' (0,2,0) afterwards.
        Near(1, 1, 0, Out(Solve("MassAdd", New Object() {a, V(3, 0, 0)}, True), 0)(0))
        Near(3, 2, 0, Out(Solve("MassAdd", New Object() {a, V(3, 0, 0)}, False), 0)(0))
        Near(0, 2, 0, a)
    End Sub

    <Fact>
    Public Sub AngleInAPlaneIsSignedAndIn3DIsNot()
        Dim xy As New RMA.OpenNURBS.OnPlane()
        Assert.Equal(Math.PI / 2, CDbl(Out(Solve("Angle", V(1, 0, 0), V(0, 1, 0), xy), 0)(0)), 9)
        Dim reverse As GH_Component = Solve("Angle", V(0, 1, 0), V(1, 0, 0), xy)
        ' Measured counter-clockwise in the plane, y to x is 3π/2, while output 1 keeps π/2.
        Assert.Equal(3 * Math.PI / 2, CDbl(Out(reverse, 0)(0)), 9)
        Assert.Equal(Math.PI / 2, CDbl(Out(reverse, 1)(0)), 9)
        ' Without a plane the angle is unsigned, π/2.
        Assert.Equal(Math.PI / 2, CDbl(Out(Solve("Angle", V(0, 1, 0), V(1, 0, 0)), 0)(0)), 9)
        ' The z vector projects to zero in the xy plane, so no angle is output.
        Dim flat As GH_Component = Solve("Angle", V(0, 0, 1), V(1, 0, 0), xy)
        Assert.Empty(flat.Params.Output(0).VolatileData.Paths)
        Assert.Equal("First vector is zero-length after projection onto the Plane", flat.RuntimeMessages(GH_RuntimeMessageLevel.Error)(0))
    End Sub

    <Fact>
    Public Sub ObsoleteAngleMeasuresIn3DAndRejectsZeroVectors()
        Dim c As GH_Component = Solve("Component_VectorAngle_OBSOLETE", V(0, 1, 0), V(1, 0, 0))
        Assert.Equal(GH_Exposure.hidden, c.Exposure)
        Assert.Equal(Math.PI / 2, CDbl(Out(c, 0)(0)), 9)
        ' The obsolete angle gives π/2 in output 0 and 3π/2 in output 1.
        Assert.Equal(3 * Math.PI / 2, CDbl(Out(c, 1)(0)), 9)
        Assert.Equal("Vector is zero-length", Solve("Component_VectorAngle_OBSOLETE", V(0, 0, 0), V(1, 0, 0)).RuntimeMessages(GH_RuntimeMessageLevel.Error)(0))
    End Sub

    <Fact>
    Public Sub CrossDotAndRotate()
        ' (2,0,0) × (0,3,0) = (0,0,6), of length 6.
        Dim cross As GH_Component = Solve("XProd", V(2, 0, 0), V(0, 3, 0), False)
        Near(0, 0, 6, Out(cross, 0)(0))
        Assert.Equal(6.0, CDbl(Out(cross, 1)(0)), 9)
        Assert.Equal(6.0, CDbl(Out(Solve("DProd", V(2, 0, 0), V(3, 4, 0), False), 0)(0)), 9)
        ' (2,0,0)·(3,4,0) = 6; unitized, 1·0.6 = 0.6.
        Assert.Equal(0.6, CDbl(Out(Solve("DProd", V(2, 0, 0), V(3, 4, 0), True), 0)(0)), 9)
        ' Rotating x by π/2 about z gives y.
        Near(0, 1, 0, Out(Solve("VRot", V(1, 0, 0), V(0, 0, 1), Math.PI / 2), 0)(0))
    End Sub

    Private Shared Function Draw(ByVal c As GH_Component) As GH_Conduit
        Dim conduit As New GH_Conduit()
        ' Redraw fills Drawn with line and colour pairs, which the tests read back.
        conduit.Redraw(c)
        Return conduit
    End Function

    Private Shared Sub Click(ByVal c As GH_Component, ByVal text As String)
        ' Clicks every menu entry with this text, as a user would, and leaves the others alone.
        For Each item As ToolStripItem In c.AppendMenuItems(New ContextMenuStrip()).Items
            If item.Text = text Then item.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub DisplayDrawsInWireColourThenInTheGradient()
        Dim c As GH_Component = Solve("Dis", P(0, 0, 0), New Object() {V(2, 0, 0), V(4, 0, 0), V(6, 0, 0)})
        Dim plain As GH_Conduit = Draw(c)
        Assert.Equal(3, plain.Drawn.Count)
        ' Each line runs from the base point along its vector, so the third ends at (6,0,0).
        Near(6, 0, 0, plain.Drawn(2).Key.to)
        Assert.All(plain.Drawn, Sub(d) Assert.Equal(GH_Conduit.DefaultWireColour, d.Value.Color))

        Click(c, "Apply Gradient")
        Dim coloured As GH_Conduit = Draw(c)
        ' With the gradient on, vectors of length 2, 4 and 6 are drawn red, orange and lawn green.
        Assert.Equal(Color.Red.ToArgb(), coloured.Drawn(0).Value.Color.ToArgb())
        Assert.Equal(Color.Orange.ToArgb(), coloured.Drawn(1).Value.Color.ToArgb())
        Assert.Equal(Color.LawnGreen.ToArgb(), coloured.Drawn(2).Value.Color.ToArgb())
    End Sub

    <Fact>
    Public Sub DisplaySettingsAreReadBackFromWhatWasWritten()
        ' Assigning the GH_Component result to the concrete type relies on an implicit narrowing
        ' conversion.
        Dim first As VectorComponents.VectorComponents.Component_VectorDisplay = Solve("Dis", P(0, 0, 0), V(1, 0, 0))
        Click(first, "Apply Gradient")
        ' A blue grip at 0.25 makes the written gradient differ from the default.
        first.Gradient.AddGrip(0.25, Color.Blue)
        Dim archive As New GH_Chunk()
        Assert.True(first.Write(archive))

        Dim second As VectorComponents.VectorComponents.Component_VectorDisplay = Solve("Dis", P(0, 0, 0), V(1, 0, 0))
        Assert.True(second.Read(archive))
        Assert.True(second.ApplyGradient)
        ' Step 0.125 is exact in binary, so t takes all nine values from 0 to 1.
        For t As Double = 0 To 1 Step 0.125
            Assert.Equal(first.Gradient.ColorAt(t).ToArgb(), second.Gradient.ColorAt(t).ToArgb())
        Next
        Assert.Equal(Color.Blue.ToArgb(), second.Gradient.ColorAt(0.25).ToArgb())

        ' An empty chunk fails to read, and the test then expects ApplyGradient off and no blue at
        ' 0.25.
        Assert.False(second.Read(New GH_Chunk()))
        Assert.False(second.ApplyGradient)
        Assert.NotEqual(Color.Blue.ToArgb(), second.Gradient.ColorAt(0.25).ToArgb())
    End Sub

End Class
