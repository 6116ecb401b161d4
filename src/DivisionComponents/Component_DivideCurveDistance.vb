' Places points along a curve so that each lies a fixed straight-line distance D from the previous
' one, and outputs a point, tangent and parameter for each. SolveInstance starts at the curve
' start and intersects the curve with a sphere of radius D centred on the last point. It takes the
' first hit found from the current parameter onward and moves the sphere there. The sphere surface
' is built once and translated each step, with startPoint tracking its current centre.
Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents

''' <summary>
''' Divide Curve By Distance component.
''' </summary>
Public Class Component_DivideCurveDistance
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Divide Distance", "DivDist", "Divide a curve with a preset distance between points", "Curve", "Division")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
    pManager.Register_DoubleParam("Distance", "D", "Distance between points", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.Register_PointParam("Points", "P", "Division points")
    pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
    pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
    Dim goo_Curve As GH_Curve = Nothing
    Dim goo_Dist As GH_Number = Nothing

    If Not iData.GetData(0, goo_Curve) Then Return
    If Not iData.GetData(1, goo_Dist) Then Return

    If Not goo_Curve.IsValid Then Return
    If Not goo_Dist.IsValid Then Return

    ' The NURBS form supplies the domain, the start point and the surface intersection used below.
    Dim crv As New OnNurbsCurve
    goo_Curve.Curve.GetNurbForm(crv)

    Dim t0 As Double = crv.Domain.Min
    Dim t1 As Double = crv.Domain.Max

    Dim ssp As New OnSphere(crv.PointAtStart, goo_Dist.Value)
    Dim ssp_srf As New OnNurbsSurface
    ssp.GetNurbForm(ssp_srf)

    Dim startPoint As On3dPoint = crv.PointAtStart

    Dim pointList As New List(Of GH_Point)
    Dim tanList As New List(Of GH_Vector)
    Dim paramList As New List(Of GH_Number)

    ' The curve start is the first output, with its tangent and the domain minimum, before any
    ' intersection is tried.
    pointList.Add(New GH_Point(crv.PointAtStart))
    tanList.Add(New GH_Vector(crv.TangentAt(t0)))
    paramList.Add(New GH_Number(t0))

    Do
      Dim ssi As New ArrayOnX_EVENT
      ' Searching only from t0 to t1 keeps hits behind the current point out. For example, D = 2
      ' on a line from (0,0,0) to (5,0,0) yields (0,0,0), (2,0,0) and (4,0,0); the next sphere,
      ' centred at (4,0,0), would reach (6,0,0), past the end, so no hit ends the loop.
      crv.IntersectSurface(ssp_srf, ssi, 0.0001, 0.0001, New OnInterval(t0, t1))

      If ssi.Count() = 0 Then Exit Do

      t0 = ssi.First.m_a(0)

      pointList.Add(New GH_Point(ssi.First.m_pointA(0)))
      tanList.Add(New GH_Vector(crv.TangentAt(t0)))
      paramList.Add(New GH_Number(t0))

      ' A hit at the curve end leaves no interval to search, so the loop stops there.
      If t1 - t0 < 0.00000001 Then Exit Do

      Dim hitPoint As New On3dPoint(ssi.First.m_pointA(0))
      ' Translating by hitPoint - startPoint recentres the existing sphere surface on the new
      ' point instead of rebuilding it.
      ssp_srf.Translate(hitPoint - startPoint)
      startPoint = hitPoint
    Loop While True


    iData.SetDataList(0, pointList)
    iData.SetDataList(1, tanList)
    iData.SetDataList(2, paramList)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_DivideDistance
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{1E531C08-9C80-46d6-8850-1B50D1DAE69F}")
    End Get
  End Property

End Class
End Namespace
