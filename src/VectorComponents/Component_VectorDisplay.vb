' Turns pairs of anchor points and vectors into line segments and previews them as arrows in the
' Rhino viewport, with an optional colour gradient. SolveInstance starts a fresh VectorBucket on
' iteration 0 and appends one line for each valid pair on each iteration. BakePreview hands the
' current bucket to the conduit, which calls Draw. With gradient colouring on, Draw maps each
' line's length onto the component's gradient the first time it runs. Write and Read persist the
' toggle and the gradient.
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows.Forms


Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Display

Imports RMA.OpenNURBS


Namespace VectorComponents

Public Class Component_VectorDisplay : Inherits GH_Component

    #Region "Members"
    ''' <summary>
    ''' Holds the lines of the current solution; it stays Nothing until the first solve and is
    ''' replaced at the start of every new solution.
    ''' </summary>
    Protected m_bucket As VectorBucket = Nothing
    Protected m_gradient As New Grasshopper.Kernel.Gradient.GH_Gradient
    Protected m_apply_gradient As Boolean = False
    #End Region

    Public Sub New()
        MyBase.New("Display", "Dis", "Preview vectors in the viewport", "Vector", "Vector")
        CreateDefaultGradient()
    End Sub

    ''' <summary>
    ''' Grips at 0, 0.5 and 1 cover the whole 0 to 1 range that SetupGradientColours produces, so
    ''' the shortest vector maps to red and the longest to green.
    ''' </summary>
    Private Sub CreateDefaultGradient()
        m_gradient = New Grasshopper.Kernel.Gradient.GH_Gradient
        m_gradient.AddGrip(0.0, Color.Red)
        m_gradient.AddGrip(0.5, Color.Orange)
        m_gradient.AddGrip(1.0, Color.LawnGreen)
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
        pManager.Register_PointParam("Anchor", "A", "Anchor point for preview vector", False)
        pManager.Register_VectorParam("Vector", "V", "Vector to preview", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
        'No output parameters
    End Sub

    Public Overrides Sub BakePreview(ByVal iConduit As Grasshopper.Display.GH_Conduit)
        MyBase.BakePreview(iConduit)

        ' Before the first solve there is no bucket, so nothing is added to the preview.
        If Not (iConduit Is Nothing) AndAlso Not (m_bucket Is Nothing) Then
            iConduit.AddBucket(m_bucket)
        End If
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
        'On first iteration, clean up bucket and recreate it
        If iData.Iteration = 0 Then
            If Not (m_bucket Is Nothing) Then
                ' Expiring the old bucket makes its Draw return at once, so a conduit that still
                ' holds it stops drawing stale vectors.
                m_bucket.Expired = True
                m_bucket = Nothing
            End If

            m_bucket = New VectorBucket(Me)
        End If

        'Get input data
        Dim anchor As GH_Point = Nothing
        ' A missing or invalid input skips only this iteration's pair; later iterations still add
        ' their lines to the same bucket.
        If Not iData.GetData(0, anchor) Then Return
        If Not anchor.IsValid Then Return

        Dim vector As GH_Vector = Nothing
        If Not iData.GetData(1, vector) Then Return
        If Not vector.IsValid Then Return

        m_bucket.AddVector(anchor.Point, vector)
    End Sub

    Protected Overrides Sub Menu_AppendCustomComponentItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
        ' The final argument checks the menu item when gradient colouring is on.
        Menu_AppendGenericMenuItem(iMenu, "Apply Gradient", AddressOf Menu_ApplyGradientClicked, Nothing, Nothing, True, m_apply_gradient)
        Menu_AppendGenericMenuItem(iMenu, "Gradient" + Global_Proc.ellipses, AddressOf Menu_GradientClicked, Nothing, Nothing, True, False)
    End Sub

    Private Sub Menu_ApplyGradientClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Re-solving builds a new bucket with no cached colours, so the next draw recomputes them
        ' under the new setting.
        m_apply_gradient = Not m_apply_gradient
        ExpireSolution(True)
    End Sub

    Private Sub Menu_GradientClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Edits made in the editor are applied to the gradient object, and re-solving rebuilds the
        ' colour cache from them.
        Gradient.DisplayGradientEditor()
        ExpireSolution(True)
    End Sub

    ''' <summary>
    ''' Read sets the field to Nothing when no gradient chunk is stored, so the getter falls back to
    ''' the default gradient.
    ''' </summary>
    Public Property Gradient() As Grasshopper.Kernel.Gradient.GH_Gradient
        Get
            'Ensure at least a default gradient always exists.
            If m_gradient Is Nothing Then CreateDefaultGradient()

            Return m_gradient
        End Get
        Set(ByVal value As Grasshopper.Kernel.Gradient.GH_Gradient)
            m_gradient = value
        End Set
    End Property

    Public Property ApplyGradient() As Boolean
        Get
            Return m_apply_gradient
        End Get
        Set(ByVal value As Boolean)
            m_apply_gradient = value
        End Set
    End Property

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.tertiary
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorDisplay
        End Get
    End Property
    
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{2A3F7078-2E25-4dd4-96F7-0EFB491BD61C}")
        End Get
    End Property

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
        writer.SetBoolean("ApplyGradient", m_apply_gradient)

        Dim Chunk = writer.CreateChunk("Gradient")
        Gradient.Write(Chunk)

        Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
        ' Resetting first means a file without these items loads with the toggle off and the
        ' default gradient.
        m_apply_gradient = False
        m_gradient = Nothing
        If reader.ItemExists("ApplyGradient") Then m_apply_gradient = reader.GetBoolean("ApplyGradient")
        If reader.ChunkExists("Gradient") Then
            m_gradient = New Grasshopper.Kernel.Gradient.GH_Gradient()
            m_gradient.Read(reader.FindChunk("Gradient"))
        End If

        Return MyBase.Read(reader)
    End Function

    ''' <summary>
    ''' Stores line segments for one solution, grows a bounding box around them, and draws them as
    ''' vectors, either in the wire colour or with per-line gradient colours.
    ''' </summary>
    Protected Class VectorBucket : Inherits Grasshopper.Display.GH_AbstractBucket(Of OnLine)

        Protected m_col As List(Of OnColor)

        Public Sub New(ByVal nOwner As Component_VectorDisplay)
            MyBase.New(nOwner)
        End Sub

        Public Sub AddVector(ByVal anchor As On3dPoint, ByVal vector As IOn3dVector)
            ' For example, anchor (1,2,0) with vector (3,0,0) gives the line (1,2,0) to (4,2,0).
            AddVector(New OnLine(anchor, anchor + vector))
        End Sub

        Public Sub AddVector(ByVal line As OnLine)
            m_Data.Add(line)
            ' The first line sets the box, and each later line grows it to include both endpoints.
            If m_BBoxCache Is Nothing Then
                m_BBoxCache = line.BoundingBox()
            Else
                m_BBoxCache.Set(line.from, True)
                m_BBoxCache.Set(line.to, True)
            End If
        End Sub

        Private Sub SetupGradientColours()
            ' Colours are computed once per bucket. A change of gradient or toggle takes effect
            ' through a new bucket, not through this cache.
            If Not (m_col Is Nothing) Then Return

            Dim owner = CType(m_owner, Component_VectorDisplay)
            If owner.ApplyGradient = False Then Return

            Dim lengths As New List(Of Double)(m_Data.Count)

            Dim MinV As Double = Double.MaxValue
            ' Starting at zero is enough because lengths are never negative.
            Dim MaxV As Double = 0.0
            For i = 0 To (m_Data.Count - 1)
                Dim tdist = m_Data(i).Length()
                MinV = Math.Min(MinV, tdist)
                MaxV = Math.Max(MaxV, tdist)
                lengths.Add(tdist)
            Next i

            Dim InvDist As Double = 0.0
            ' With equal lengths the span is zero, InvDist stays 0 and every line gets the colour
            ' at 0. For lengths 2, 4 and 6, InvDist is 0.25, giving parameters 0, 0.5 and 1.
            If MaxV - MinV > 0.0 Then InvDist = 1.0 / (MaxV - MinV)

            m_col = New List(Of OnColor)(m_Data.Count)
            For i = 0 To (lengths.Count - 1)
                Dim t = owner.Gradient.ColorAt((lengths(i) - MinV) * InvDist)
                m_col.Add(New OnColor(t))
            Next i
        End Sub

        Public Overrides Sub Draw(ByVal Conduit As Grasshopper.Display.GH_Conduit, ByVal Channel As Grasshopper.Display.GH_ConduitChannel)
            ' An expired bucket has been replaced by a newer solution and draws nothing.
            If m_expired Then Return
            If Conduit Is Nothing Then Return

            SetupGradientColours()

            'Default draw
            If m_col Is Nothing Then
                ' Vectors are drawn on the wires channel only, so other channels draw nothing.
                If Channel = GH_ConduitChannel.Wires Then
                    ' Without gradient colours, every vector uses the conduit's default wire
                    ' colour.
                    Draw_SetupDefaultWireColour(Conduit)

                    For i = 0 To (m_Data.Count - 1)
                        Conduit.DrawVector(m_Data(i))
                    Next i
                End If
            Else
                If Channel = GH_ConduitChannel.Wires Then
                    For i = 0 To (m_Data.Count - 1)
                        ' Colour i belongs to line i because both lists are filled in the same
                        ' order and have the same count.
                        Conduit.SetupAttributes(m_col(i))
                        Conduit.DrawVector(m_Data(i))
                    Next i
                End If
            End If
        End Sub
    End Class

End Class

End Namespace
