' Divides a curve into a given number of segments and outputs, at each division parameter, a plane
' through the curve point whose normal is the tangent, alongside the parameters themselves. Each
' plane is built independently, so nothing controls how its in-plane axes turn from one point to
' the next. Hidden exposure keeps the component off the tabs, while its fixed GUID still lets
' saved definitions find it.
Imports System

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports System.Drawing

Namespace DivisionComponents
Public Class Component_CurvePerpendicular_OBSOLETE
    Inherits Kernel.GH_Component

    Public Sub New()
        MyBase.New("Perp Frames [OBSOLETE]", "Frm", "OBSOLETE_COMPONENT replaced by a new Perpendicular frame routine", "Curve", "Util")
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

        Dim gh_crv As GH_Curve = Nothing
        Dim i_div As Integer = -1

        If Not iData.GetData(0, gh_crv) Then Return
        ' The count is read straight into an Integer. A count of zero or less, or a missing curve,
        ' ends the solve with no message and no output.
        If Not iData.GetData(1, i_div) Then Return
        If gh_crv Is Nothing Or i_div <= 0 Then Return

        Dim on_crv As OnCurve = gh_crv.Curve
        If on_crv Is Nothing Then
            AddRuntimeMessage(Kernel.GH_RuntimeMessageLevel.Error, "Curve object could not be reconstructed")
            Exit Sub
        End If

        Dim crv_divpts As New ArrayOn3dPoint
        Dim crv_t As New Arraydouble

        ' If division fails, neither output is set and no message is raised.
        If RhUtil.RhinoDivideCurve(on_crv, i_div, 0, False, True, crv_divpts, crv_t) Then
            Dim plns As New Collections.Generic.List(Of OnPlane)
            For Each t As Double In crv_t
                ' The plane constructor takes the tangent as the plane's normal, leaving its x and
                ' y axes to the constructor.
                Dim pln As New OnPlane(on_crv.PointAt(t), on_crv.TangentAt(t))
                plns.Add(pln)
            Next
            iData.SetDataList(0, plns)
            iData.SetDataList(1, crv_t)
        End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
        Get
            Return Grasshopper.Kernel.GH_Exposure.hidden
        End Get
    End Property

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            ' No icon is supplied for this component.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{6DA4B70C-CE98-4d52-A2BB-2FADCCF39DA0}")
        End Get
    End Property
End Class
End Namespace
