' Divides a curve into N equal segments and outputs points, tangents and parameters; its Exposure
' keeps it off the component panels. SolveInstance reads the count as a plain integer and rejects
' a missing curve or a non-positive count. It then divides and evaluates a tangent at each
' returned parameter. Outputs are set only when the division succeeds; otherwise they stay unset.
Imports System
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace DivisionComponents

''' <summary>
''' Divide Curve component.
''' </summary>
Public Class Component_DivideCurve_OBSOLETE
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Divide curve [OBSOLETE]", "Div", "[OBSOLETE; Replaced by new Divide Component]", "Curve", "Util")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
    pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.Register_PointParam("Points", "P", "Division points")
    pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
    pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
    Dim goo_Curve As GH_Curve = Nothing
    Dim segmentCount As Integer = -1
    Dim crv As OnCurve

    If Not iData.GetData(0, goo_Curve) Then Return
    If Not iData.GetData(1, segmentCount) Then Return

    ' A zero or negative N returns with no output and no runtime message.
    If goo_Curve Is Nothing Or segmentCount <= 0 Then Return

    crv = goo_Curve.Curve
    ' A curve goo whose geometry is missing reports an error instead of returning silently.
    If crv Is Nothing Then
      Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve object could not be reconstructed")
      Return
    End If
    Dim points As New ArrayOn3dPoint
    Dim params As New Arraydouble

    ' A length of 0 makes this divide by segmentCount.
    If RhUtil.RhinoDivideCurve(crv, segmentCount, 0, False, True, points, params) Then
      ' Tangents are evaluated on the curve at each returned parameter.
      Dim tangents As New Collections.Generic.List(Of On3dVector)
      For Each t As Double In params
        tangents.Add(crv.TangentAt(t))
      Next
      ' The raw point and parameter arrays go straight to the outputs, without the per-item goo
      ' wrapping the other division components use.
      iData.SetDataList(0, points)
      iData.SetDataList(1, tangents)
      iData.SetDataList(2, params)
    End If
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return Nothing
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{93B1066F-060E-440d-A638-AAE8CBE7ACB7}")
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      ' hidden keeps the component off the panels, while its GUID still identifies it.
      Return GH_Exposure.hidden
    End Get
  End Property

End Class
End Namespace
