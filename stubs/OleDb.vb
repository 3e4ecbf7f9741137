' STAND-IN, not the real System.Data.OleDb: Access does not run on Linux and Mono's OleDb is not
' implemented. These Friend types, compiled into each project that uses OleDb, win over the
' framework's and hand the work on to SQLite. Only the members that the classes call are here.
Imports System.Data.Common
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Friend ReadOnly Conexion As SqliteConnection

        ' Opens the file that Data Source names; it must exist, as with Access.
        Public Sub New(ByVal cadena As String)
            Dim partes As New DbConnectionStringBuilder()
            partes.ConnectionString = cadena
            Dim sqlite As New SqliteConnectionStringBuilder()
            sqlite.DataSource = CStr(partes("Data Source"))
            sqlite.Mode = SqliteOpenMode.ReadWrite
            Conexion = New SqliteConnection(sqlite.ToString())
        End Sub

        Public Sub Open()
            Conexion.Open()
        End Sub

        Public Sub Close()
            Conexion.Close()
        End Sub
    End Class

    Friend Class OleDbParameterCollection
        Friend ReadOnly Valores As New List(Of Object)

        ' Bound by position; the name is ignored, as in OLE DB.
        Public Sub AddWithValue(ByVal nombre As String, ByVal valor As Object)
            Valores.Add(If(valor, DBNull.Value))
        End Sub
    End Class

    Friend Class OleDbCommand
        Public ReadOnly Parameters As New OleDbParameterCollection
        Private ReadOnly sql As String
        Friend ReadOnly conexion As OleDbConnection

        Public Sub New(ByVal sql As String, ByVal conexion As OleDbConnection)
            Me.sql = sql
            Me.conexion = conexion
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return creaComando().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return creaComando().ExecuteScalar()
        End Function

        Friend Function ejecutaLectura() As SqliteDataReader
            Return creaComando().ExecuteReader()
        End Function

        ' Access's SELECT TOP n becomes LIMIT n, and each ? marker outside quotes @p1, @p2, ...
        Private Function creaComando() As SqliteCommand
            Dim texto As String = sql
            Dim top As Match = Regex.Match(texto, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If top.Success Then texto = "SELECT " & top.Groups(2).Value & " LIMIT " & top.Groups(1).Value

            Dim traducido As New StringBuilder
            Dim enComillas As Boolean = False
            Dim marcas As Integer = 0
            For Each c As Char In texto
                If c = "'"c Then enComillas = Not enComillas
                If c = "?"c And Not enComillas Then
                    marcas += 1
                    traducido.Append("@p" & marcas)
                Else
                    traducido.Append(c)
                End If
            Next

            Dim comando As SqliteCommand = conexion.Conexion.CreateCommand()
            comando.CommandText = traducido.ToString()
            For i As Integer = 0 To Parameters.Valores.Count - 1
                comando.Parameters.AddWithValue("@p" & (i + 1), Parameters.Valores(i))
            Next
            Return comando
        End Function
    End Class

    Friend Class OleDbDataAdapter
        Public ReadOnly SelectCommand As OleDbCommand

        Public Sub New(ByVal sql As String, ByVal conexion As OleDbConnection)
            SelectCommand = New OleDbCommand(sql, conexion)
        End Sub

        ' Opens and closes the connection itself when it is closed.
        Public Sub Fill(ByVal datos As DataSet, ByVal tabla As String)
            Dim conexion As OleDbConnection = SelectCommand.conexion
            Dim abierta As Boolean = conexion.Conexion.State = ConnectionState.Open
            If Not abierta Then conexion.Open()
            Try
                Using lector As SqliteDataReader = SelectCommand.ejecutaLectura()
                    datos.Tables.Add(tabla).Load(lector)
                End Using
            Finally
                If Not abierta Then conexion.Close()
            End Try
        End Sub
    End Class

End Namespace
