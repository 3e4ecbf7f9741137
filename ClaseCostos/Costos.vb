Imports System.Data.OleDb
Imports ClaseCadenaConexion

''' <summary>
''' Reads the default cable costs of the configuration file and deletes a circuit's cost rows in the
''' project file.
''' </summary>
Public Class Costos
    Inherits CadenaConexion

    Public Function muestraCostosCableDefault(ByVal rutaArchivoConf As String) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivoConf))
        ' Circuito.insertaTablaCostosNuevoCircuito reads IdCable, costoCable and costoInstalacion
        ' at positions 1, 3 and 4. Keep this column order.
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter("SELECT IdCostoCable, IdCable, seccionNominal, costoCable, costoInstalacion FROM Costo_Cables ORDER BY IdCable", dbcon)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "Costo_Cables")
        dbcon.Close()
        Return dbdat
    End Function

    Public Function eliminaCostosCircuito(ByVal rutaArchivo As String, ByVal idCircuito As String) As Boolean
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbcmd As OleDbCommand = New OleDbCommand("DELETE FROM Costo_Cables_Circuito WHERE IdCircuito=?", dbcon)
        dbcmd.Parameters.AddWithValue("IdCircuito", idCircuito)

        Try
            dbcon.Open()
            dbcmd.ExecuteNonQuery()
            dbcon.Close()
            Return True
        Catch ex As Exception
            dbcon.Close()
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

End Class
