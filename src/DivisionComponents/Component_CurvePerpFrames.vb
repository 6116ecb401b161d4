' Divides a curve into equal segments and outputs one frame per division parameter. When alignment
' is on, these are perpendicular rail frames carried along from the start frame; when alignment is
' off or fails, they are independent planes whose normal is the local tangent. On closed curves
' the aligned frames are rotated progressively about their own normals to spread out the mismatch
' between the last frame and the first. Parameters are written before any frame work, so they
' appear even when frame solving fails.
Imports System
Imports System.Collections.Generic

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports System.Drawing

Namespace DivisionComponents
Public Class Component_CurvePerpFrames
    Inherits Kernel.GH_Component

    Public Sub New()
        MyBase.New("Perp Frames", "PFrames", "Generate a number of equally spaced, perpendicular frames along a curve.", "Curve", "Division")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to divide")
        pManager.Register_IntegerParam("Number", "N", "Number of segments", 10)
        pManager.Register_BooleanParam("Align", "A", "Align the frames", True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.Register_PlaneParam("Frames", "F", "Curve frames")
        pManager.Register_DoubleParam("Parameters", "t", "Parameter values at frame points")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)

        Dim cGH As GH_Curve = Nothing
        Dim nGH As GH_Integer = Nothing
        Dim aGH As GH_Boolean = Nothing

        If Not iData.GetData(0, cGH) Then Return
        If Not iData.GetData(1, nGH) Then Return
        If Not iData.GetData(2, aGH) Then Return

        If Not cGH.IsValid Then Return
        If Not nGH.IsValid Then Return
        If Not aGH.IsValid Then Return

        Dim C As IOnCurve = cGH.Curve

        Dim points As New ArrayOn3dPoint
        Dim params As New Arraydouble

        If RhUtil.RhinoDivideCurve(C, CInt(nGH), 0, False, True, points, params) Then
            iData.SetDataList(1, params)

            If aGH.Value Then
                ' The start frame's y-axis seeds the rail frames, and the division parameters are
                ' copied into a plain array for that call.
                Dim plnA As New OnPlane : C.FrameAt(C.Domain().Min(), plnA)
                Dim divs(params.Count - 1) As Double : For i As Integer = 0 To params.Count - 1 : divs(i) = params(i) : Next
                Dim pln() As OnPlane = Nothing

                If RhUtil.RhinoGet1RailFrames(C, divs, plnA.yaxis, pln) Then

                    If C.IsClosed Then
                        ' Moving the first origin along the last frame's x-axis and projecting
                        ' back onto the first plane gives vecB, the last x-axis as seen in the
                        ' first frame. The angle between vecB and the first x-axis measures the
                        ' accumulated twist.
                        Dim ptB As On3dPoint = pln(0).origin + pln(pln.Length - 1).xaxis

                        Dim ptC As On3dPoint = pln(0).ClosestPointTo(ptB)
                        Dim vecB As On3dVector = ptC - pln(0).origin : vecB.Unitize()

                        ' m is the chord length between the unit vectors xaxis and vecB, and
                        ' 2*asin(m/2) is the angle between them. For example, m = √2 gives tt =
                        ' π/2. tt then takes the sign that turns the frames back against the twist.
                        Dim m As Double = (pln(0).xaxis.x - vecB.x) * (pln(0).xaxis.x - vecB.x) + (pln(0).xaxis.y - vecB.y) * (pln(0).xaxis.y - vecB.y) + (pln(0).xaxis.z - vecB.z) * (pln(0).xaxis.z - vecB.z)
                        m = Math.Sqrt(m)
                        Dim tt As Double = 2 * Math.Asin(0.5 * m)
                        If OnUtil.ON_CrossProduct(pln(0).xaxis, vecB) * pln(0).zaxis > 0 Then tt = -tt

                        For i As Integer = 1 To pln.Length - 1
                            ' Each frame's share of the twist grows with its index. With 10
                            ' frames, frame 0 does not turn, frame 5 turns by 0.5·tt and frame 9
                            ' by 0.9·tt. The / operator divides as Double, so s is not truncated
                            ' to zero.
                            Dim s As Double = i / pln.Length
                            pln(i).Rotate(s * tt, pln(i).zaxis, pln(i).origin)
                        Next
                    End If
                    ' Returning here keeps the fallback below from overwriting the aligned frames.
                    iData.SetDataList(0, pln)
                    Return
                Else
                    AddRuntimeMessage(Kernel.GH_RuntimeMessageLevel.Warning, "Frame alignment failed, output frames are not aligned.")
                End If
            End If

            ' Fallback planes take the tangent as normal, so each frame is built on its own with
            ' no link to its neighbours.
            Dim plnB As New List(Of GH_Plane)
            For Each t As Double In params
                plnB.Add(New GH_Plane(C.PointAt(t), C.TangentAt(t)))
            Next
            iData.SetDataList(0, plnB)
        Else
            AddRuntimeMessage(Kernel.GH_RuntimeMessageLevel.Error, "Curve division failed")
        End If

    End Sub

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurveFramesPerpendicular
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{983C7600-980C-44da-BC53-C804067F667F}")
        End Get
    End Property
End Class
End Namespace
