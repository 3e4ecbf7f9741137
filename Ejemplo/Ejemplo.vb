''' <summary>
''' Runs the classes as the program does: resets the defaults, adds two circuits and sizes them.
''' Arguments: the configuration file and the project file.
''' </summary>
Module Ejemplo

    Sub Main(ByVal args() As String)
        Dim rutaArchivoConf As String = args(0)
        Dim rutaArchivo As String = args(1)

        ' The program works under cultureSetFormat; the classes leave it in force.
        Dim Culture As New Culture.Culture
        Culture.cultureSetFormat()

        Dim Defaults As New ClaseDefaults.Defaults
        Defaults.reestableceDefaults(rutaArchivoConf)
        muestraTabla(Defaults.muestraDefaults(rutaArchivoConf).Tables("Predeterminados"))

        ' Each new circuit gets the default cost table staged before it is saved.
        Dim Circuito As New ClaseCircuito.Circuito
        Circuito.insertaTablaCostosNuevoCircuito(rutaArchivoConf, rutaArchivo)
        Circuito.insertaCircuito(rutaArchivoConf, rutaArchivo, "3", "Alimentador QGBT", 380, 95, 100, 150, 1, 90, 40, 20, 200, 0.074, 0.074, True)
        Circuito.insertaTablaCostosNuevoCircuito(rutaArchivoConf, rutaArchivo)
        Circuito.insertaCircuito(rutaArchivoConf, rutaArchivo, "1", "Iluminação", 220, 35, 50, 60, 1, 70, 30, 10, 300, 0.074, 0.074, True)
        muestraTabla(Circuito.muestraCircuitos(rutaArchivo).Tables("Circuito"))

        Dim Calculo As New ClaseCalculo.Calculo
        Calculo.realizaCalculo(rutaArchivo)
        muestraTabla(Calculo.muestraCalculo(rutaArchivo).Tables("Calculo"))
    End Sub

    Private Sub muestraTabla(ByVal tabla As DataTable)
        For Each fila As DataRow In tabla.Rows
            For Each columna As DataColumn In tabla.Columns
                Console.WriteLine(columna.ColumnName & ": " & fila(columna).ToString())
            Next
            Console.WriteLine()
        Next
    End Sub

End Module
