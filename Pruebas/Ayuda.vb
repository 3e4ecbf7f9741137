Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Data.Sqlite
Imports Xunit

' The classes switch the thread's culture, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes database files from the project's scripts and closes the message boxes that the classes
''' open.
''' </summary>
Friend Module Ayuda

    Public Function creaArchivo(ByVal script As String) As String
        Dim ruta As String = Path.GetTempFileName()
        consulta(ruta, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "datos", script)))
        Return ruta
    End Function

    ' Runs the SQL, a whole script too, and returns the first value it reads.
    Public Function consulta(ByVal ruta As String, ByVal sql As String) As Object
        Using conexion As New SqliteConnection("Data Source=" & ruta & ";Pooling=False")
            conexion.Open()
            Using comando As SqliteCommand = conexion.CreateCommand()
                comando.CommandText = sql
                Return comando.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Closes every open form, the message boxes among them, while the test waits in one.
    Public Function cierraMensajes() As Timer
        Dim reloj As New Timer With {.Interval = 100}
        AddHandler reloj.Tick, Sub()
                                   For Each ventana As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       ventana.Close()
                                   Next
                               End Sub
        reloj.Start()
        Return reloj
    End Function

End Module

''' <summary>
''' Each test starts under cultureSetFormat, as the program does, on new files made from the scripts.
''' </summary>
Public MustInherit Class PruebaConArchivos

    Protected ReadOnly Culture As New Culture.Culture
    Protected ReadOnly Circuito As New ClaseCircuito.Circuito
    Protected ReadOnly configuracion As String
    Protected ReadOnly proyecto As String

    Protected Sub New()
        Culture.cultureSetFormat()
        configuracion = creaArchivo("configuracion.sql")
        proyecto = creaArchivo("proyecto.sql")
    End Sub

    ' Stages the default costs and saves a circuit, as the program does.
    Protected Sub agregaCircuito(ByVal idTipoCircuito As String, ByVal descripcion As String, ByVal corrienteMaxima As Double)
        Assert.True(Circuito.insertaTablaCostosNuevoCircuito(configuracion, proyecto))
        Assert.True(Circuito.insertaCircuito(configuracion, proyecto, idTipoCircuito, descripcion, 380, 95, 100, corrienteMaxima, 1, 90, 40, 20, 200, 0.074, 0.074, True))
    End Sub

End Class
