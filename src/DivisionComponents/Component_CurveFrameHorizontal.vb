' Evaluates a curve at one parameter and outputs a plane whose origin is the curve point and whose
' x-axis is the tangent flattened onto the world XY plane, so the frame lies horizontal. The
' tangent's vertical part is dropped before the axes are built, and a world-X fallback covers
' points where nothing horizontal remains.
Imports System

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Namespace DivisionComponents
Public Class Component_CurveFrameHorizontal
    Inherits Kernel.GH_Component

    Public Sub New()
        MyBase.New("Horizontal Frame", "HFrame", "Get a horizontally aligned frame along a curve at a specified parameter.", "Curve", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to evaluate")
        pManager.Register_DoubleParam("Parameter", "t", "Parameter on curve domain to evaluate")
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.Register_PlaneParam("Frame", "F", "Horizontal curve frame at {t}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)

        Dim cGH As GH_Curve = Nothing : Dim t As GH_Number = Nothing

        If Not iData.GetData(0, cGH) Then Return
        If Not iData.GetData(1, t) Then Return

        If Not cGH.IsValid Then Return
        If Not t.IsValid Then Return

        Dim C As IOnCurve = cGH.Curve
        Dim tt As Double = t.Value

        Dim tan As On3dVector = C.TangentAt(tt)
        ' Zeroing Z before unitizing keeps the x-axis in the XY plane, so the plane's normal comes
        ' out as world Z.
        tan.Z = 0 : tan.Unitize()
        ' A vertical tangent such as (0,0,1) flattens to a zero-length vector; world X is used
        ' instead, which then gives a y-axis of (0,1,0).
        If tan.IsTiny Then tan.Set(1, 0, 0)

        ' Z cross x gives a horizontal y-axis at right angles to the flattened tangent; for a
        ' tangent of (1,0,0) it is (0,1,0).
        Dim yAxis As On3dVector = OnUtil.ON_CrossProduct(New On3dVector(0, 0, 1), tan)
        Dim F As New OnPlane(C.PointAt(tt), tan, yAxis)

        iData.SetData(0, F)

    End Sub

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurveHorizontalFrame
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{C048AD76-FFCD-43b1-A007-4DD1B2373326}")
        End Get
    End Property
End Class
End Namespace
