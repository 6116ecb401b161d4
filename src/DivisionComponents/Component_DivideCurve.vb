' Divides a curve into N equal segments and can add points at tangent discontinuities, outputting
' a point, tangent and parameter for each. SolveInstance first gathers DivisionItem records from
' the division, then from a scan of C1 discontinuities. It sorts them by parameter and finally
' splits them into three parallel output lists. DivisionItem's comparison on parameter is what
' lets the sort interleave kink points with division points.
Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents

''' <summary>
''' Divide Curve component.
''' </summary>
Public Class Component_DivideCurve
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Divide Curve", "Divide", "Divide a curve into equal length segments", "Curve", "Division")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
    pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
    pManager.Register_BooleanParam("Kinks", "K", "Split segments at kinks", False, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.Register_PointParam("Points", "P", "Division points")
    pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
    pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.IGH_DataAccess)
    Dim goo_Curve As GH_Curve = Nothing
    Dim goo_Number As GH_Integer = Nothing
    Dim goo_Boolean As GH_Boolean = Nothing

    If Not iData.GetData(0, goo_Curve) Then Return
    If Not iData.GetData(1, goo_Number) Then Return
    ' All three inputs must be read and valid; otherwise no output is set.
    If Not iData.GetData(2, goo_Boolean) Then Return

    If Not goo_Curve.IsValid Then Return
    If Not goo_Number.IsValid Then Return
    If Not goo_Boolean.IsValid Then Return

    Dim crv As IOnCurve = goo_Curve.Curve
    Dim points As New ArrayOn3dPoint
    Dim params As New Arraydouble
    Dim itemList As New List(Of DivisionItem)

    ' N of zero or less skips the division. With K true the output then holds only kink points,
    ' and with K false it is empty. A failed division returns with no output even when K is true.
    If goo_Number.Value > 0 Then
      If Not RhUtil.RhinoDivideCurve(crv, goo_Number, 0, False, True, points, params) Then Return

      For Each t As Double In params
        Dim itm As New DivisionItem
        itm.m_Param = t
        itm.m_P = crv.PointAt(t)
        itm.m_T = crv.TangentAt(t)
        itemList.Add(itm)
      Next
    End If

    If goo_Boolean.Value = True Then
      Dim t0 As Double = crv.Domain()(0)
      Dim t1 As Double = crv.Domain()(1)
      Dim t_out As Double = t0

      Dim ctType As IOn.continuity = IOn.continuity.C1_continuous

      ' Each call searches from t0 to t1 for the next break in first-derivative continuity and
      ' writes it to t_out. Moving t0 to t_out afterwards makes the next call search beyond the
      ' kink just found.
      Do While crv.GetNextDiscontinuity(ctType, t0, t1, t_out)
        ' A discontinuity at the domain end is not treated as a kink and ends the scan.
        If Math.Abs(t_out - t1) < 4.9407E-320 Then Exit Do
        
        Dim itm As New DivisionItem
        itm.m_Param = t_out
        itm.m_P = crv.PointAt(t_out)
        itm.m_T = crv.TangentAt(t_out)
        itemList.Add(itm)

        t0 = t_out
      Loop

      ' Sorting by parameter places each kink among the division points. A kink that falls exactly
      ' on a division parameter appears twice, because nothing removes duplicates.
      itemList.Sort()
    End If

    Dim pointList As New List(Of GH_Point)
    Dim tanList As New List(Of GH_Vector)
    Dim parameterList As New List(Of GH_Number)

    For Each itm As DivisionItem In itemList
      pointList.Add(New GH_Point(itm.m_P))
      tanList.Add(New GH_Vector(itm.m_T))
      parameterList.Add(New GH_Number(itm.m_Param))
    Next

    iData.SetDataList(0, pointList)
    iData.SetDataList(1, tanList)
    iData.SetDataList(2, parameterList)
  End Sub

  Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_DivideCurve
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{2162E72E-72FC-4bf8-9459-D4D82FA8AA14}")
    End Get
  End Property

  ''' <summary>
  ''' Holds the point, tangent and parameter for one output position together, so that sorting by
  ''' parameter keeps the three output lists aligned.
  ''' </summary>
  Protected Class DivisionItem
    Implements IComparable(Of DivisionItem)

    Public m_Param As Double
    Public m_P As On3dPoint
    Public m_T As On3dVector


    Public Function CompareTo(ByVal other As DivisionItem) As Integer Implements System.IComparable(Of DivisionItem).CompareTo
      ' Orders items by ascending curve parameter, so 0.25 sorts before 0.5.
      Return m_Param.CompareTo(other.m_Param)
    End Function
  End Class
End Class
End Namespace
