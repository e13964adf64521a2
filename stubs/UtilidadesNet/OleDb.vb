' Stand-in for System.Data.OleDb's reader and connection, which Mono does not implement: the
' reader holds the rows that ConexionNet.ConsultaBD read, with its columns named case-insensitively
' as OLE DB names them.
Imports System.Collections.Generic

Namespace System.Data.OleDb

    Public Class OleDbDataReader
        Private ReadOnly columnas As Dictionary(Of String, Integer)
        Private ReadOnly filas As List(Of Object())
        Private actual As Integer = -1

        Friend Sub New(columnas As Dictionary(Of String, Integer), filas As List(Of Object()))
            Me.columnas = columnas
            Me.filas = filas
        End Sub

        ''' <summary>Moves to the next row; False when there is none.</summary>
        Public Function Read() As Boolean
            If actual < filas.Count Then actual += 1
            Return actual < filas.Count
        End Function

        ''' <summary>The value of the named column in the current row, or DBNull.</summary>
        Default Public ReadOnly Property Item(nombre As String) As Object
            Get
                Return filas(actual)(columnas(nombre))
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

    ''' <summary>Stand-in: the module names this type only for its fields.</summary>
    Public Class OleDbConnection
    End Class

End Namespace
