' Evaluates one plane on a curve at a given parameter and outputs it. SolveInstance reads the
' curve and the parameter, then asks the curve for its own frame. Only when that fails does it
' build a plane from the tangent and a fixed world axis.
Imports System
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents

''' <summary>
''' Component to calculate the curvature frame of a curve.
''' </summary>
Public Class Component_CurveFrame
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Curve Frame", "Frame", "Get the curvature frame of a curve at a specified parameter.", "Curve", "Analysis")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Curve to evaluate", False)
    pManager.Register_DoubleParam("Parameter", "t", "Parameter on curve domain to evaluate", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.Register_PlaneParam("Frame", "F", "Curve frame at {t}")
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
    Dim goo_Curve As GH_Curve = Nothing
    Dim goo_Param As GH_Number = Nothing

    ' If either input cannot be read, or fails the validity checks below, the method returns
    ' without setting output, so F stays empty for that solution.
    If Not iData.GetData(0, goo_Curve) Then Return
    If Not iData.GetData(1, goo_Param) Then Return

    If Not goo_Curve.IsValid Then Return
    If Not goo_Param.IsValid Then Return

    Dim crv As IOnCurve = goo_Curve.Curve

    Dim frame As New OnPlane
    ' FrameAt fills frame and reports success; the fallback below runs only when it returns False.
    If crv.FrameAt(goo_Param.Value, frame) Then
      iData.SetData(0, frame)
    Else
      ' In the fallback the x axis is the tangent and the y axis is the tangent crossed with world
      ' Z. For example, tangent (1,0,0) gives (1,0,0)×(0,0,1) = (0,-1,0).
      Dim T As On3dVector = crv.TangentAt(goo_Param.Value)
      Dim Y As New On3dVector(0, 0, 1)
      ' A tangent along Z would make that cross product zero, so world X is used instead. Any
      ' nonzero result from IsParallelTo, whether parallel or antiparallel, counts as True here.
      If T.IsParallelTo(Y) Then Y = New On3dVector(1, 0, 0)
      Y = OnUtil.ON_CrossProduct(T, Y)
      Y.Unitize()
      Dim newPlane As New OnPlane(crv.PointAt(goo_Param.Value), T, Y)
      iData.SetData(0, newPlane)
    End If
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_CurveFrame
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{6B2A5853-07AA-4329-BA84-0A5D46B51DBD}")
    End Get
  End Property

End Class
End Namespace
