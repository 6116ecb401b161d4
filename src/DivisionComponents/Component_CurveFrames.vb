' Divides a curve into N equal segments and outputs a plane and its parameter at each division
' point. SolveInstance divides the curve, then walks the returned parameters and builds a plane at
' each one. It uses the curve's own frame where FrameAt succeeds and a tangent-based plane
' otherwise. Frames and parameters are appended together, so index i in F always matches index i
' in t.
Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents

''' <summary>
''' Component to generate a number of curve frames by dividing into equal distance segments.
''' </summary>
Public Class Component_CurveFrames
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Curve Frames", "Frames", "Generate a number of equally spaced curve frames.", "Curve", "Division")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
    pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.Register_PlaneParam("Frames", "F", "Curve frames")
    pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
    Dim goo_Curve As GH_Curve = Nothing
    Dim goo_Number As GH_Integer = Nothing

    If Not iData.GetData(0, goo_Curve) Then Return
    If Not iData.GetData(1, goo_Number) Then Return

    If Not goo_Curve.IsValid Then Return
    If Not goo_Number.IsValid Then Return

    Dim crv As IOnCurve = goo_Curve.Curve
    Dim points As New ArrayOn3dPoint
    Dim params As New Arraydouble

    Dim framesList As New List(Of GH_Plane)
    Dim parameterList As New List(Of GH_Number)

    ' Passing the count with a length of 0 divides by segment count. Each returned parameter then
    ' drives one frame.
    If RhUtil.RhinoDivideCurve(crv, goo_Number, 0, False, True, points, params) Then
      For Each t As Double In params
        Dim frame As New OnPlane
        If crv.FrameAt(t, frame) Then
          framesList.Add(New GH_Plane(frame))
          parameterList.Add(New GH_Number(t))
        Else
          ' This is the same fallback as the single-frame component. The plane's second axis is
          ' the tangent crossed with world Z, or with world X when the tangent is parallel or
          ' antiparallel to Z, so the cross product is not taken of two parallel vectors.
          Dim tangent As On3dVector = crv.TangentAt(t)
          Dim Y As New On3dVector(0, 0, 1)
          If tangent.IsParallelTo(Y) <> 0 Then Y = New On3dVector(1, 0, 0)
          Y = OnUtil.ON_CrossProduct(tangent, Y)
          Y.Unitize()
          Dim newPlane As New OnPlane(crv.PointAt(t), tangent, Y)
          framesList.Add(New GH_Plane(newPlane))
          parameterList.Add(New GH_Number(t))
        End If
      Next
    End If

    ' Both lists are set whether or not the division succeeded, so a failed division gives empty F
    ' and t lists rather than unset outputs.
    iData.SetDataList(0, framesList)
    iData.SetDataList(1, parameterList)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_CurveFrames
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{0E94542A-2E46-4793-9F98-2200B06B28F4}")
    End Get
  End Property

End Class
End Namespace
