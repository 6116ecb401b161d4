' Stand-in for the host editor's viewport preview (Grasshopper.Display) and its colour gradient
' (Grasshopper.Kernel.Gradient). The viewport is a renderer that can't be had here: this conduit
' records what is drawn, with its colour, for the host to read. The gradient editor is a plain
' modal window that shows the gradient and closes with OK.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS

Namespace Grasshopper.Display

    Public Enum GH_ConduitChannel
        Wires = 0
        Shaded = 1
    End Enum

    ''' <summary>What a component hands the conduit to draw.</summary>
    Public MustInherit Class GH_Bucket
        Public MustOverride Sub Draw(ByVal Conduit As GH_Conduit, ByVal Channel As GH_ConduitChannel)
    End Class

    Public MustInherit Class GH_AbstractBucket(Of T) : Inherits GH_Bucket
        Protected m_owner As GH_Component
        Protected m_Data As New List(Of T)
        Protected m_BBoxCache As OnBoundingBox
        Protected m_expired As Boolean

        Public Sub New(ByVal owner As GH_Component)
            m_owner = owner
        End Sub

        Public Property Expired() As Boolean
            Get
                Return m_expired
            End Get
            Set(ByVal value As Boolean)
                m_expired = value
            End Set
        End Property

        Protected Sub Draw_SetupDefaultWireColour(ByVal conduit As GH_Conduit)
            conduit.SetupAttributes(New OnColor(GH_Conduit.DefaultWireColour))
        End Sub
    End Class

    ''' <summary>The viewport's drawing channel: draws buckets and records each drawn vector.</summary>
    Public Class GH_Conduit
        Public Shared ReadOnly DefaultWireColour As Color = Color.FromArgb(150, 0, 0)

        Private ReadOnly m_buckets As New List(Of GH_Bucket)
        Private m_colour As New OnColor(DefaultWireColour)
        ''' <summary>Every vector drawn since the last Redraw, with the colour it was drawn in.</summary>
        Public ReadOnly Drawn As New List(Of KeyValuePair(Of OnLine, OnColor))

        Public Sub AddBucket(ByVal bucket As GH_Bucket)
            m_buckets.Add(bucket)
        End Sub

        Public Sub SetupAttributes(ByVal colour As OnColor)
            m_colour = colour
        End Sub

        Public Sub DrawVector(ByVal line As OnLine)
            Drawn.Add(New KeyValuePair(Of OnLine, OnColor)(line, m_colour))
        End Sub

        ''' <summary>Collects the components' buckets and draws them on every channel.</summary>
        Public Sub Redraw(ByVal ParamArray components As GH_Component())
            m_buckets.Clear()
            Drawn.Clear()
            For Each c As GH_Component In components
                c.BakePreview(Me)
            Next
            For Each channel As GH_ConduitChannel In [Enum].GetValues(GetType(GH_ConduitChannel))
                m_colour = New OnColor(DefaultWireColour)
                For Each b As GH_Bucket In m_buckets
                    b.Draw(Me, channel)
                Next
            Next
        End Sub
    End Class

End Namespace

Namespace Grasshopper.Kernel.Gradient

    ''' <summary>A colour gradient: grips at parameters, linear between them.</summary>
    Public Class GH_Gradient
        Private ReadOnly m_grips As New SortedList(Of Double, Color)

        Public Sub AddGrip(ByVal t As Double, ByVal colour As Color)
            m_grips(t) = colour
        End Sub

        ''' <summary>The colour at t: linear between neighbouring grips, the end colours outside.</summary>
        Public Function ColorAt(ByVal t As Double) As Color
            If m_grips.Count = 0 Then Return Color.Black
            Dim keys As IList(Of Double) = m_grips.Keys
            If t <= keys(0) Then Return m_grips.Values(0)
            For i As Integer = 1 To keys.Count - 1
                If t <= keys(i) Then
                    Dim f As Double = (t - keys(i - 1)) / (keys(i) - keys(i - 1))
                    Dim a As Color = m_grips.Values(i - 1), b As Color = m_grips.Values(i)
                    Return Color.FromArgb(Mix(a.A, b.A, f), Mix(a.R, b.R, f), Mix(a.G, b.G, f), Mix(a.B, b.B, f))
                End If
            Next
            Return m_grips.Values(keys.Count - 1)
        End Function

        Private Shared Function Mix(ByVal a As Byte, ByVal b As Byte, ByVal f As Double) As Integer
            Return CInt(Math.Round(a + (CInt(b) - a) * f))
        End Function

        Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetInt32("GripCount", m_grips.Count)
            For i As Integer = 0 To m_grips.Count - 1
                writer.SetDouble("GripT" & i, m_grips.Keys(i))
                writer.SetInt32("GripColour" & i, m_grips.Values(i).ToArgb())
            Next
            Return True
        End Function

        Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            m_grips.Clear()
            For i As Integer = 0 To reader.GetInt32("GripCount") - 1
                AddGrip(reader.GetDouble("GripT" & i), Color.FromArgb(reader.GetInt32("GripColour" & i)))
            Next
            Return True
        End Function

        ''' <summary>The host's gradient editor: a modal window showing the gradient, closed with OK.</summary>
        Public Sub DisplayGradientEditor()
            Using editor As New Form(), ok As New Button(), preview As New PictureBox()
                editor.Text = "Gradient"
                editor.ClientSize = New Size(320, 90)
                editor.FormBorderStyle = FormBorderStyle.FixedDialog
                preview.SetBounds(10, 10, 300, 30)
                preview.Image = New Bitmap(300, 30)
                Using g As Graphics = Graphics.FromImage(preview.Image)
                    For x As Integer = 0 To 299
                        Using pen As New Pen(ColorAt(x / 299.0))
                            g.DrawLine(pen, x, 0, x, 29)
                        End Using
                    Next
                End Using
                ok.Text = "OK"
                ok.DialogResult = DialogResult.OK
                ok.SetBounds(235, 55, 75, 25)
                editor.Controls.Add(preview)
                editor.Controls.Add(ok)
                editor.AcceptButton = ok
                editor.ShowDialog()
            End Using
        End Sub
    End Class

End Namespace
