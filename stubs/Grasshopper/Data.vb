' Stand-in for the host editor's data trees (Grasshopper.Kernel.Data) and its global helpers
' (Grasshopper.Global_Proc).
Imports System.Collections
Imports System.Collections.Generic

Namespace Grasshopper.Kernel.Data

    ''' <summary>The address of a branch in a data tree, shown as {0;2;1}.</summary>
    Public Class GH_Path
        Private ReadOnly m_indices As Integer()

        Public Sub New(ByVal ParamArray indices As Integer())
            m_indices = CType(indices.Clone(), Integer())
        End Sub

        Public Sub New(ByVal other As GH_Path)
            Me.New(other.m_indices)
        End Sub

        ''' <summary>A new path, one element longer.</summary>
        Public Function AppendElement(ByVal index As Integer) As GH_Path
            Dim longer As New List(Of Integer)(m_indices)
            longer.Add(index)
            Return New GH_Path(longer.ToArray())
        End Function

        Public Overrides Function ToString() As String
            Return "{" & String.Join(";", m_indices) & "}"
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is GH_Path AndAlso obj.ToString() = ToString()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ToString().GetHashCode()
        End Function
    End Class

    ''' <summary>What the host reads of any data tree.</summary>
    Public Interface IGH_Structure
        ReadOnly Property Paths() As IList(Of GH_Path)
        Function Branch(ByVal index As Integer) As IList
    End Interface

    ''' <summary>A data tree: branches of T kept in the order they were added.</summary>
    Public Class GH_Structure(Of T) : Implements IGH_Structure
        ''' <summary>
        ''' Branches stay in insertion order in this stub, while the host's GH_Structure keeps them
        ''' sorted by path, so the k-th branch here need not be the k-th path the host would list.
        ''' </summary>
        Private ReadOnly m_paths As New List(Of GH_Path)
        Private ReadOnly m_branches As New List(Of List(Of T))

        Public ReadOnly Property Paths() As IList(Of GH_Path) Implements IGH_Structure.Paths
            Get
                Return m_paths
            End Get
        End Property

        Public Function Branch(ByVal index As Integer) As IList Implements IGH_Structure.Branch
            Return m_branches(index)
        End Function

        ''' <summary>The branch at path, made when missing.</summary>
        Public Function EnsurePath(ByVal path As GH_Path) As List(Of T)
            Dim i As Integer = m_paths.IndexOf(path)
            If i >= 0 Then Return m_branches(i)
            m_paths.Add(path)
            m_branches.Add(New List(Of T))
            Return m_branches(m_branches.Count - 1)
        End Function

        Public Sub Append(ByVal item As T, ByVal path As GH_Path)
            EnsurePath(path).Add(item)
        End Sub

        Public Sub AppendRange(ByVal items As IEnumerable(Of T), ByVal path As GH_Path)
            EnsurePath(path).AddRange(items)
        End Sub

        Public Sub Clear()
            m_paths.Clear()
            m_branches.Clear()
        End Sub

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return m_branches.TrueForAll(Function(b) b.Count = 0)
            End Get
        End Property
    End Class

End Namespace

Namespace Grasshopper

    Public NotInheritable Class Global_Proc
        Public Const ellipses As String = "..."

        Public Shared Function IIf(Of T)(ByVal condition As Boolean, ByVal a As T, ByVal b As T) As T
            Return If(condition, a, b)
        End Function
    End Class

End Namespace
