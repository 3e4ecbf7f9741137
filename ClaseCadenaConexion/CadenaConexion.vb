''' <summary>
''' Base class of the data and calculation classes: builds the OLE DB connection string of an
''' Access file.
''' </summary>
Public Class CadenaConexion

    Public Function CadenaConexion(ByVal rutaArchivo As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & rutaArchivo
    End Function

End Class
