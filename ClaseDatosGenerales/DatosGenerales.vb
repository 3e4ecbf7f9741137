Imports System.Data.OleDb
Imports ClaseCadenaConexion

''' <summary>
''' Reads the project's general data: its one row of economic inputs and its cable type.
''' </summary>
Public Class DatosGenerales
    Inherits CadenaConexion

    Public Function muestraDatosGenerales(ByVal rutaArchivo As String) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        ' TipoCable is the name of the project's cable type.
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter("SELECT DatosGenerales.idTipoCable, Tipo_Cable.nombreTipoCable as TipoCable, fecha, descripcion, precioEnergia, aumentoAnualCostoEnergia, precioVariacionAnualDemanda, tasaInteres, vidaInstalacion, emisionCO2K1, emisionCO2K2 FROM DatosGenerales INNER JOIN Tipo_Cable ON Tipo_Cable.IdTipoCable = DatosGenerales.idTipoCable", dbcon)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "DatosGenerales")
        dbcon.Close()
        Return dbdat
    End Function

End Class
