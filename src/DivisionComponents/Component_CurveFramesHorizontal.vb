' Divides a curve into a given number of segments and builds a horizontal frame at each division
' parameter. The x-axis is the tangent flattened to XY and the y-axis is world Z cross that.
' Frames and their parameters are collected in two parallel lists and written out together, so
' each frame lines up with the parameter it came from.
Imports System
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents
Public Class Component_CurveFramesHorizontal
    Inherits Kernel.GH_Component

    Public Sub New()
        MyBase.New("Horizontal Frames", "HFrames", "Generate a number of equally spaced, horizontally aligned curve frames.", "Curve", "Division")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to divide")
        pManager.Register_IntegerParam("Number", "N", "Number of segments", 10)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.Register_PlaneParam("Frames", "F", "Curvature frames")
        pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)
        Dim cGH As GH_Curve = Nothing
        Dim nGH As GH_Integer = Nothing
        If Not iData.GetData(0, cGH) Then Return
        If Not iData.GetData(1, nGH) Then Return

        If Not cGH.IsValid Then Return
        If Not nGH.IsValid Then Return

        Dim C As IOnCurve = cGH.Curve

        Dim points As New ArrayOn3dPoint
        Dim params As New Arraydouble

        Dim frames As New List(Of GH_Plane)
        Dim parameters As New List(Of GH_Number)

        ' Only the parameter array is used afterward; division points are re-evaluated through
        ' PointAt. If division fails, both outputs are set to empty lists.
        If RhUtil.RhinoDivideCurve(C, CInt(nGH), 0, False, True, points, params) Then

            For Each t As Double In params

                Dim tan As On3dVector = C.TangentAt(t)
                ' There is no world-X fallback here. A division point with a vertical tangent is
                ' skipped, and its parameter is skipped with it, so the two lists stay paired.
                tan.Z = 0 : If Not tan.Unitize Then Continue For
                Dim yAxis As On3dVector = OnUtil.ON_CrossProduct(New On3dVector(0, 0, 1), tan)
                Dim F As New OnPlane(C.PointAt(t), tan, yAxis)

                frames.Add(New GH_Plane(F))
                parameters.Add(New GH_Number(t))

            Next

        End If

        iData.SetDataList(0, frames)
        iData.SetDataList(1, parameters)

    End Sub

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurveFramesHorizontal
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{8D058945-CE47-4e7c-82AF-3269295D7890}")
        End Get
    End Property
End Class
End Namespace
