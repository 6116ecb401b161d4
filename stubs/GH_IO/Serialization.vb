' Stand-in for the host editor's file format (GH_IO.Serialization): named items and chunks of a
' saved document, held in memory so that what one component writes another reads.
Imports System.Collections.Generic

Namespace GH_IO.Serialization

    Public Interface GH_IWriter
        Sub SetBoolean(ByVal name As String, ByVal value As Boolean)
        Sub SetInt32(ByVal name As String, ByVal value As Integer)
        Sub SetDouble(ByVal name As String, ByVal value As Double)
        Sub SetString(ByVal name As String, ByVal value As String)
        Function CreateChunk(ByVal name As String) As GH_IWriter
    End Interface

    Public Interface GH_IReader
        Function ItemExists(ByVal name As String) As Boolean
        Function GetBoolean(ByVal name As String) As Boolean
        Function GetInt32(ByVal name As String) As Integer
        Function GetDouble(ByVal name As String) As Double
        Function GetString(ByVal name As String) As String
        Function ChunkExists(ByVal name As String) As Boolean
        Function FindChunk(ByVal name As String) As GH_IReader
    End Interface

    ''' <summary>An in-memory archive chunk that is both written and read.</summary>
    Public Class GH_Chunk : Implements GH_IWriter, GH_IReader
        Private ReadOnly m_items As New Dictionary(Of String, Object)
        Private ReadOnly m_chunks As New Dictionary(Of String, GH_Chunk)

        Private Sub SetItem(ByVal name As String, ByVal value As Object)
            m_items(name) = value
        End Sub

        Public Sub SetBoolean(ByVal name As String, ByVal value As Boolean) Implements GH_IWriter.SetBoolean
            SetItem(name, value)
        End Sub

        Public Sub SetInt32(ByVal name As String, ByVal value As Integer) Implements GH_IWriter.SetInt32
            SetItem(name, value)
        End Sub

        Public Sub SetDouble(ByVal name As String, ByVal value As Double) Implements GH_IWriter.SetDouble
            SetItem(name, value)
        End Sub

        Public Sub SetString(ByVal name As String, ByVal value As String) Implements GH_IWriter.SetString
            SetItem(name, value)
        End Sub

        Public Function CreateChunk(ByVal name As String) As GH_IWriter Implements GH_IWriter.CreateChunk
            m_chunks(name) = New GH_Chunk()
            Return m_chunks(name)
        End Function

        Public Function ItemExists(ByVal name As String) As Boolean Implements GH_IReader.ItemExists
            Return m_items.ContainsKey(name)
        End Function

        Public Function GetBoolean(ByVal name As String) As Boolean Implements GH_IReader.GetBoolean
            Return CBool(m_items(name))
        End Function

        Public Function GetInt32(ByVal name As String) As Integer Implements GH_IReader.GetInt32
            Return CInt(m_items(name))
        End Function

        Public Function GetDouble(ByVal name As String) As Double Implements GH_IReader.GetDouble
            Return CDbl(m_items(name))
        End Function

        Public Function GetString(ByVal name As String) As String Implements GH_IReader.GetString
            Return CStr(m_items(name))
        End Function

        Public Function ChunkExists(ByVal name As String) As Boolean Implements GH_IReader.ChunkExists
            Return m_chunks.ContainsKey(name)
        End Function

        Public Function FindChunk(ByVal name As String) As GH_IReader Implements GH_IReader.FindChunk
            ' A name that was never created throws KeyNotFoundException in this stub, where the
            ' host's GH_IO FindChunk returns Nothing.
            Return m_chunks(name)
        End Function
    End Class

End Namespace
