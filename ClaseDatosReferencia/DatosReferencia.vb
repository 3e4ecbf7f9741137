Imports System.Data.OleDb
Imports ClaseCadenaConexion

''' <summary>
''' Reads the reference data of the project file: the conductor's constants, the cable catalogue
''' and the number of cables that each circuit type takes.
''' </summary>
Public Class DatosReferencia
    Inherits CadenaConexion

    Public Function muestraDatosInternos(ByVal rutaArchivo As String) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter("SELECT numeroCircuitos, resistividadElectrica20C, coeficienteTemperatura20C, cantidadAuxiliar FROM DatosInternos", dbcon)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "DatosInternos")
        dbcon.Close()
        Return dbdat
    End Function

    ' Weight of the catalogue cable of that section; 0 where there is none.
    Public Function muestraPesoCable(ByVal rutaArchivo As String, ByVal seccion As Double) As Double
        Return consultaNumero(rutaArchivo, "SELECT peso FROM Cable WHERE seccionNominal=?", seccion)
    End Function

    ' Cables that a circuit type takes with a cable type; 0 where the table has no such pair.
    Public Function muestraNumeroCables(ByVal rutaArchivo As String, ByVal idTipoCable As String, ByVal idTipoCircuito As String) As Double
        Return consultaNumero(rutaArchivo, "SELECT numeroCables FROM Numero_Cables WHERE IdTipoCable=? AND IdTipoCircuito=?", idTipoCable, idTipoCircuito)
    End Function

    ' The catalogue section just below seccion.
    Public Function seleccionaSec1(ByVal rutaArchivo As String, ByVal seccion As Double) As DataSet
        Return consultaCable(rutaArchivo, "SELECT TOP 1 seccionNominal, peso FROM Cable WHERE seccionNominal<? ORDER BY seccionNominal DESC", seccion)
    End Function

    ' The catalogue section at or above seccion.
    Public Function seleccionaSec2(ByVal rutaArchivo As String, ByVal seccion As Double) As DataSet
        Return consultaCable(rutaArchivo, "SELECT TOP 1 seccionNominal, peso FROM Cable WHERE seccionNominal>=? ORDER BY seccionNominal", seccion)
    End Function

    Private Function consultaCable(ByVal rutaArchivo As String, ByVal sql As String, ByVal seccion As Double) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter(sql, dbcon)
        dbadc.SelectCommand.Parameters.AddWithValue("seccionNominal", seccion)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "Cable")
        dbcon.Close()
        Return dbdat
    End Function

    ' On an error, or where no row is found, the method returns 0.
    Private Function consultaNumero(ByVal rutaArchivo As String, ByVal sql As String, ByVal ParamArray valores() As Object) As Double
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbcmd As OleDbCommand = New OleDbCommand(sql, dbcon)
        For Each valor As Object In valores
            dbcmd.Parameters.AddWithValue("valor", valor)
        Next
        Dim numero As Double = 0
        Try
            dbcon.Open()
            Dim resultado As Object = dbcmd.ExecuteScalar
            If resultado IsNot Nothing Then numero = CDbl(resultado)
            dbcon.Close()
        Catch ex As Exception
            dbcon.Close()
        End Try

        Return numero
    End Function

End Class
