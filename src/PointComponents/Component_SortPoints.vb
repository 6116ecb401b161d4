' Sorts a list of points by x, then y, then z, and outputs the sorted points together with the
' original index of each one. Each input entry is paired with its index in a PointIndexCombo, and
' the pairs are sorted with its CompareTo. The stored indices then fetch the original entries and
' form the index map. Null entries are kept and sorted ahead of all points, so both outputs stay
' as long as the input.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace PointComponents
    Public Class Component_SortPoints
        Inherits GH_Component

        '''----------------------------------------------------------
        ''' <summary>
        '''     A class which only exists to associate points with
        '''     their indices in the point list. </summary>
        '''----------------------------------------------------------
        Private Class PointIndexCombo
            Implements IComparable(Of PointIndexCombo)
            ''' <summary>
            ''' This is Nothing when the input entry was null, and CompareTo handles that case.
            ''' </summary>
            Public m_pt As On3dPoint
            ''' <summary>
            ''' This is the entry's position in the input list, used afterwards to fetch the
            ''' original entry and to fill the index output.
            ''' </summary>
            Public m_i As Integer
            Public Sub New(ByVal pt As On3dPoint, ByVal index As Integer)
                m_pt = pt
                m_i = index
            End Sub
            ''' <summary>
            ''' Nothing sorts before any point, and two Nothing values compare equal. For real
            ''' points, (1,5,0) against (1,2,9) ties on x and is decided by y, 5 &gt; 2, so it sorts
            ''' after.
            ''' </summary>
            Public Function CompareTo(ByVal other As PointIndexCombo) As Integer Implements IComparable(Of PointIndexCombo).CompareTo
                If (m_pt Is Nothing) Then
                    If (other.m_pt Is Nothing) Then
                        Return (0)
                    Else
                        Return (-1)
                    End If
                ElseIf (other.m_pt Is Nothing) Then
                    Return (1)
                End If
                ' Coordinates are compared exactly, with no tolerance, so x = 1.0 and x =
                ' 1.0000001 count as different.
                Dim order As Integer = m_pt.x.CompareTo(other.m_pt.x)
                If (order <> 0) Then Return order
                order = m_pt.y.CompareTo(other.m_pt.y)
                If (order <> 0) Then Return order
                Return m_pt.z.CompareTo(other.m_pt.z)
            End Function
        End Class

        '''----------------------------------------------------------
        ''' <summary>
        '''     Initializes a new instance of the Component_SortPoints class.
        ''' </summary>
        '''----------------------------------------------------------
        Public Sub New()
            MyBase.New("Sort Points", "Sort Pt", "Sort points by Euclidian coordinates", "Vector", "Point")
        End Sub
        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property
        Protected Overrides ReadOnly Property Internal_Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SortPoints
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{4E86BA36-05E2-4cc0-A0F5-3AD57C91F04E}")
            End Get
        End Property
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.Register_PointParam("Points", "P", "Points to sort", True)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.Register_PointParam("Points", "P", "Sorted points")
            pManager.Register_IntegerParam("Indices", "I", "Point index map")
        End Sub
        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim set_goo As New List(Of GH_Point)

            If (Not DA.GetDataList(0, set_goo)) Then Exit Sub
            ' An empty list gives no outputs at all.
            If (set_goo.Count = 0) Then Exit Sub

            ' Create an intermediate array
            Dim pic As New List(Of PointIndexCombo)(set_goo.Count)
            For i As Integer = 0 To set_goo.Count - 1
                ' Null entries still get a pair, so indices after them keep matching input
                ' positions.
                If (set_goo(i) Is Nothing) Then
                    pic.Add(New PointIndexCombo(Nothing, i))
                Else
                    pic.Add(New PointIndexCombo(set_goo(i).Point, i))
                End If
            Next i

            ' Sort it (by way of its comparison function)
            pic.Sort()

            ' Distribute the sorted values into the result sets
            Dim set_goo_out As New List(Of GH_Point)(set_goo.Count)
            Dim i_set_goo_out As New List(Of GH_Integer)(set_goo.Count)
            ' List.Sort is not stable, so equal points or several null entries may come out in any
            ' relative order. The index output still identifies each one's source.
            For i As Integer = 0 To pic.Count - 1
                ' The original input entry is output, so a null input stays null in the sorted
                ' list.
                set_goo_out.Add(set_goo(pic(i).m_i))
                ' For the input [(3,0,0), (1,0,0), (2,0,0)] the index map is [1, 2, 0].
                i_set_goo_out.Add(New GH_Integer(pic(i).m_i))
            Next

            ' Return the results
            DA.SetDataList(0, set_goo_out)
            ' Entry j of the index output is the input position of entry j in the sorted points.
            DA.SetDataList(1, i_set_goo_out)

        End Sub
    End Class
End Namespace
