' Finds the point in a list that lies nearest to a single test point, and reports that point, its
' position in the list and its distance. SolveInstance reads the test point and the list, then
' scans the list once. The scan skips null or invalid entries and keeps the smallest distance seen
' so far. It then writes all three outputs, or Nothing to each of them when no entry qualified.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    Public Class Component_ClosestPoint
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Closest Point", "CP", "Find closest point in a point collection.", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_PointSetCP
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{571CA323-6E55-425a-BF9E-EE103C7BA4B9}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PointParam("Point", "P", "Point to search from", False)
            pManager.Register_PointParam("Set", "S", "Set of points to search", True)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_PointParam("Closest Point", "P", "Point in [S] closest to [P]")
            pManager.Register_IntegerParam("CP Index", "i", "Index of closest point")
            pManager.Register_DoubleParam("Distance", "D", "Distance between [P] and [S](i)")
        End Sub
        Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
            Dim ptGoo As GH_Point
            Dim setPtGooList As List(Of GH_Point) = New List(Of GH_Point)
            Dim testPt As On3dPoint
            Dim idx As Integer
            Dim d As Double
            Dim dist As Double

            ptGoo = Nothing

            ' If either input cannot be read, solving stops here and no output is set.
            If (Not iData.GetData(0, ptGoo)) Then Return
            If (Not iData.GetDataList(1, setPtGooList)) Then Return

            If (Not ptGoo.IsValid) Then Return

            testPt = ptGoo.Point
            ' -1 means "nothing found yet"; it stays that way if every entry is skipped.
            idx = -1
            ' Starting at Double.MaxValue lets the first valid entry's finite distance replace it.
            d = Double.MaxValue

            Dim iSet As Integer
            For iSet = 0 To setPtGooList.Count - 1
                If (Not setPtGooList(iSet) Is Nothing) Then
                    If (setPtGooList(iSet).IsValid) Then
                        dist = testPt.DistanceTo(setPtGooList(iSet).Point)
                        ' Strict less-than keeps the earliest index on ties: distances 3, 1, 1
                        ' give index 1, not 2.
                        If (dist < d) Then
                            d = dist
                            idx = iSet
                        End If
                    End If
                End If
            Next iSet

            ' Reached with idx = -1 when the list is empty or all its entries are null or invalid.
            If (idx < 0) Then
                iData.SetData(0, Nothing)
                iData.SetData(1, Nothing)
                iData.SetData(2, Nothing)
            Else
                ' The list entry itself is output, not a point rebuilt from testPt's search.
                iData.SetData(0, setPtGooList(idx))
                ' The index counts skipped entries, since it is the raw list position: for [null,
                ' A] with A valid, i is 1.
                iData.SetData(1, idx)
                iData.SetData(2, d)
            End If
        End Sub
    End Class
End Namespace
