' Divides a curve into segments of a given length L and outputs a point, tangent and parameter at
' each division point. SolveInstance measures the curve, rejects lengths that are tiny relative to
' it, and divides by length. When that division fails and L is at least the curve length, it
' outputs the start point alone.
Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents

''' <summary>
''' Divide Curve By Length component.
''' </summary>
Public Class Component_DivideCurveLength
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Divide Length", "DivLength", "Divide a curve into segments with a preset length", "Curve", "Division")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
    pManager.Register_DoubleParam("Length", "L", "Length of segments", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.Register_PointParam("Points", "P", "Division points")
    pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
    pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
    Dim goo_Curve As GH_Curve = Nothing
    Dim goo_Length As GH_Number = Nothing

    If Not iData.GetData(0, goo_Curve) Then Return
    If Not iData.GetData(1, goo_Length) Then Return

    If Not goo_Curve.IsValid Then Return
    If Not goo_Length.IsValid Then Return

    Dim crvLength As Double
    ' crvLength serves both as the scale for the lower bound on L and for the fallback test below.
    goo_Curve.Curve.GetLength(crvLength)

    ' Check that division length is reasonable
    If goo_Length.Value < 0.00001 * crvLength Then
      ' The bound scales with the curve: a curve of length 100 rejects any L below 0.001. Zero or
      ' negative L is also rejected on any curve of positive length.
      Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Division length too small, operation aborted")
      Return
    End If

    Dim curve As IOnCurve = goo_Curve.Curve
    Dim points As New ArrayOn3dPoint
    Dim params As New Arraydouble

    ' Calculate division points
    If Not RhUtil.RhinoDivideCurve(curve, 0, goo_Length, False, True, points, params) Then
      ' Let's just pretend failing means that length is greater than curve length
      If goo_Length.Value >= crvLength Then
        ' For example, L = 50 on a curve of length 30 gives just the start point at the domain
        ' minimum. A failure with L shorter than the curve leaves both arrays empty, so all three
        ' outputs are empty lists.
        points.Append(curve.PointAtStart())
        params.Append(curve.Domain.Min)
      End If
    End If


    ' Now collect the output data
    Dim pointList As New List(Of GH_Point)
    Dim tanList As New List(Of GH_Vector)
    Dim parameterList As New List(Of GH_Number)

    ' points and params are filled in step, so the same index selects a point and its parameter.
    ' Tangents are evaluated afresh from each parameter.
    For i As Integer = 0 To params.Count - 1
      pointList.Add(New GH_Point(points(i)))
      tanList.Add(New GH_Vector(curve.TangentAt(params(i))))
      parameterList.Add(New GH_Number(params(i)))
    Next

    iData.SetDataList(0, pointList)
    iData.SetDataList(1, tanList)
    iData.SetDataList(2, parameterList)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_DivideCurveLength
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{FDC466A9-D3B8-4056-852A-09DBA0F74ACA}")
    End Get
  End Property

End Class
End Namespace
