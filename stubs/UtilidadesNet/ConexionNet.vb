' Stand-in for UtilidadesNet.ConexionNet, the maker's database connection, which is not served.
' The real program reads an Access database through OLE DB; this one opens a SQLite database and
' hands the module's Access SQL on to it through Microsoft.Data.Sqlite.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Text
Imports Microsoft.Data.Sqlite

Namespace UtilidadesNet

    Public Class ConexionNet
        Private ReadOnly conexion As SqliteConnection

        ''' <summary>Opens the SQLite database at rutaBD (":memory:" for one held in memory).</summary>
        Public Sub New(rutaBD As String)
            conexion = New SqliteConnection("Data Source=" & rutaBD)
            conexion.Open()
        End Sub

        ''' <summary>Runs a query and returns all its rows.</summary>
        Public Function ConsultaBD(sSQL As String) As OleDbDataReader
            Using comando = Crear(sSQL), lector = comando.ExecuteReader()
                Dim columnas As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                For i = 0 To lector.FieldCount - 1
                    If Not columnas.ContainsKey(lector.GetName(i)) Then columnas.Add(lector.GetName(i), i)
                Next
                Dim filas As New List(Of Object())
                While lector.Read()
                    Dim fila(lector.FieldCount - 1) As Object
                    lector.GetValues(fila)
                    filas.Add(fila)
                End While
                Return New OleDbDataReader(columnas, filas)
            End Using
        End Function

        ''' <summary>Runs one or more statements that write.</summary>
        Public Sub GrabacionBD(sSQL As String)
            Using comando = Crear(sSQL)
                comando.ExecuteNonQuery()
            End Using
        End Sub

        ' Access joins text with &, SQLite with ||: the & outside quoted literals is translated.
        Private Function Crear(sSQL As String) As SqliteCommand
            Dim texto As New StringBuilder()
            Dim enLiteral As Boolean = False
            For Each c As Char In sSQL
                If c = "'"c Then enLiteral = Not enLiteral
                If c = "&"c AndAlso Not enLiteral Then texto.Append("||") Else texto.Append(c)
            Next
            Dim comando = conexion.CreateCommand()
            comando.CommandText = texto.ToString()
            Return comando
        End Function
    End Class

    ''' <summary>Stand-in: the module names this type only for a field.</summary>
    Public Class RedimensionarNet
    End Class

    ''' <summary>Stand-in: the module names this type only for a field.</summary>
    Public Class ColorearNet
    End Class

    ''' <summary>Stand-in: the module names this type only for a field.</summary>
    Public Class IdiomasNet
    End Class

End Namespace
