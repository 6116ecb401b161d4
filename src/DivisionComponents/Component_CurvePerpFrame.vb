' Solves one perpendicular frame on a curve by asking Rhino for rail frames at two parameters and
' keeping the one at the requested parameter. The frame is carried from a starting parameter
' rather than computed locally, so the pair begins at or before t. A parameter outside the domain
' only raises a warning, and solving still goes ahead.
Imports System

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Imports System.Drawing

Namespace DivisionComponents
Public Class Component_CurvePerpFrame
    Inherits Kernel.GH_Component

    Public Sub New()
        MyBase.New("Perp Frame", "PFrame", "Solve the perpendicular (zero-twisting) frame at a specified curve parameter.", "Curve", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Kernel.GH_Component.GH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to evaluate")
        pManager.Register_DoubleParam("Parameter", "t", "Parameter on curve domain to evaluate")
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
        pManager.Register_PlaneParam("Frame", "F", "Perpendicular curve frame at {t}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Kernel.IGH_DataAccess)

        Dim cGH As GH_Curve = Nothing : Dim tGH As GH_Number = Nothing

        If Not iData.GetData(0, cGH) Then Return
        If Not iData.GetData(1, tGH) Then Return

        If Not cGH.IsValid Then Return
        If Not tGH.IsValid Then Return

        Dim C As IOnCurve = cGH.Curve

        Dim pA As Double = C.Domain.Min
        Dim pB As Double = C.Domain.Max
        Dim tt As Double = tGH.Value

        ' This is the tolerance for treating a parameter as equal to a domain end. It is used both
        ' for the range warning and for choosing which pair to solve.
        Dim eps As Double = 0.000000000001
        If (tt < (pA - eps) OrElse tt > (pB + eps)) Then AddRuntimeMessage(Kernel.GH_RuntimeMessageLevel.Warning, "Parameter is not within curve domain, results may be unexpected")

        Dim frames() As OnPlane = Nothing
        Dim tsA(0 To 1) As Double

        ' At or before the domain start there is nothing earlier to carry from, so t itself comes
        ' first and the domain midpoint second. For a domain of [0,10], t = 0 gives (0, 5) and t =
        ' 4 gives (0, 4).
        If tt <= (pA + eps) Then
            tsA(0) = tt
            tsA(1) = 0.5 * (pA + pB)
        Else
            tsA(0) = pA
            tsA(1) = tt
        End If

        ' The unset vector is passed in place of a start direction. A failed call and a null
        ' result both end with an error and no output.
        If Not RhUtil.RhinoGet1RailFrames(C, tsA, OnUtil.On_UNSET_VECTOR, frames) Then
            AddRuntimeMessage(Kernel.GH_RuntimeMessageLevel.Error, "Perpendicular frame could not be solved")
            Exit Sub
        End If

        If (frames Is Nothing) Then
            AddRuntimeMessage(Kernel.GH_RuntimeMessageLevel.Error, "Perpendicular frame could not be solved")
            Exit Sub
        End If

        ' The same test as above picks the frame that sits at t: index 0 when t led the pair,
        ' index 1 otherwise.
        If (tt <= (pA + eps)) Then
            iData.SetData(0, frames(0))
        Else
            iData.SetData(0, frames(1))
        End If

    End Sub

    Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurvePerpendicularFrame
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{69F3E5EE-4770-44b3-8851-AE10AE555398}")
        End Get
    End Property
End Class
End Namespace
