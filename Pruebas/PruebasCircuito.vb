Imports Xunit

''' <summary>
''' Each test works on its own new files from PruebaConArchivos, so the first circuit gets id 1.
''' </summary>
Public Class PruebasCircuito
    Inherits PruebaConArchivos

    <Fact>
    Public Sub muestraCircuitosListaLosCircuitos()
        agregaCircuito("3", "Alimentador", 150)
        Dim fila As DataRow = Circuito.muestraCircuitos(proyecto).Tables("Circuito").Rows(0)
        ' muestraCircuitos gives display columns with Portuguese names. SQLite returns integer
        ' columns as Long, hence 1L.
        Assert.Equal(1L, fila("Id"))
        Assert.Equal("Alimentador", fila("Descrição"))
        ' The circuit type id "3" is shown by its name.
        Assert.Equal("Trifásico", fila("Tipo de Circuito"))
        Assert.Equal(380.0, fila("Tensão nominal"))
    End Sub

    <Fact>
    Public Sub muestraCircuitoDaSusCampos()
        agregaCircuito("3", "Alimentador", 150)
        Dim fila As DataRow = Circuito.muestraCircuito(proyecto, "1").Tables("Circuito").Rows(0)
        Assert.Equal("Trifásico", fila("nombreTipoCircuito"))
        Assert.Equal(100.0, fila("longitud"))
        Assert.Equal(150.0, fila("corrienteMaxima"))
        ' The flag is stored as an integer and reads back as 1.
        Assert.Equal(1L, fila("costoCableChecked"))
    End Sub

    <Fact>
    Public Sub consultaCircuitosDaTodosLosCampos()
        agregaCircuito("3", "Alimentador", 150)
        Dim tabla As DataTable = Circuito.consultaCircuitos(proyecto).Tables("Circuito")
        ' There are fifteen columns in all, and "Custo Cabo" carries the 0.074 that agregaCircuito
        ' passes.
        Assert.Equal(15, tabla.Columns.Count)
        Assert.Equal(3L, tabla.Rows(0)("Numero de Conductores"))
        Assert.Equal(0.074, tabla.Rows(0)("Custo Cabo"))
    End Sub

    <Fact>
    Public Sub insertaCircuitoPasaLosCostosAlNuevoId()
        ' Each staging puts four default cost rows under IdCircuito 0, and insertaCircuito moves
        ' them to the new circuit, so none are left at 0.
        agregaCircuito("3", "Alimentador", 150)
        agregaCircuito("1", "Iluminação", 60)
        Assert.Equal("2", Circuito.consultaUltimoCircuito(proyecto))
        Assert.Equal(4L, consulta(proyecto, "SELECT COUNT(*) FROM Costo_Cables_Circuito WHERE IdCircuito=2"))
        Assert.Equal(0L, consulta(proyecto, "SELECT COUNT(*) FROM Costo_Cables_Circuito WHERE IdCircuito=0"))
        ' The 1.6 comes from the configuration file's default costs for cable 11.
        Assert.Equal(1.6, consulta(proyecto, "SELECT costoInstalacion FROM Costo_Cables_Circuito WHERE IdCircuito=2 AND IdCable=11"))
    End Sub

    <Fact>
    Public Sub eliminaTablaCostosNuevoCircuitoBorraLosCostosPendientes()
        agregaCircuito("3", "Alimentador", 150)
        ' A third staging adds four rows at IdCircuito 0 next to circuit 1's rows, and only the
        ' staged rows are removed.
        Assert.True(Circuito.insertaTablaCostosNuevoCircuito(configuracion, proyecto))
        Assert.True(Circuito.eliminaTablaCostosNuevoCircuito(proyecto))
        Assert.Equal(0L, consulta(proyecto, "SELECT COUNT(*) FROM Costo_Cables_Circuito WHERE IdCircuito=0"))
        Assert.Equal(4L, consulta(proyecto, "SELECT COUNT(*) FROM Costo_Cables_Circuito WHERE IdCircuito=1"))
    End Sub

    <Fact>
    Public Sub actualizaCircuitoCambiaSusCampos()
        agregaCircuito("3", "Alimentador", 150)
        Assert.True(Circuito.actualizaCircuito(proyecto, "1", "1", "Tomadas", 220, 35, 50, 60, 1, 70, 30, 10, 300, 0.08, 0.08, False))
        Dim fila As DataRow = Circuito.muestraCircuito(proyecto, "1").Tables("Circuito").Rows(0)
        Assert.Equal("Tomadas", fila("descripcion"))
        ' Circuit type "1" reads back as Monofásico.
        Assert.Equal("Monofásico", fila("nombreTipoCircuito"))
        Assert.Equal(50.0, fila("longitud"))
    End Sub

    <Fact>
    Public Sub eliminaCircuitoBorraElCircuitoYSusCostos()
        agregaCircuito("3", "Alimentador", 150)
        agregaCircuito("1", "Iluminação", 60)
        ' Deleting circuit 1 also removes its cost rows, while circuit 2 keeps its id and its four
        ' rows.
        Assert.True(Circuito.eliminaCircuito(proyecto, "1"))
        Dim tabla As DataTable = Circuito.muestraCircuitos(proyecto).Tables("Circuito")
        Assert.Equal(1, tabla.Rows.Count)
        Assert.Equal("Iluminação", tabla.Rows(0)("Descrição"))
        Assert.Equal(0L, consulta(proyecto, "SELECT COUNT(*) FROM Costo_Cables_Circuito WHERE IdCircuito=1"))
        Assert.Equal(4L, consulta(proyecto, "SELECT COUNT(*) FROM Costo_Cables_Circuito WHERE IdCircuito=2"))
    End Sub

    <Fact>
    Public Sub insertaCircuitoFallidoDevuelveFalseYRestableceElFormato()
        ' The empty temp file opens, because the connection only needs the file to exist, but it
        ' has no tables, so the insert fails.
        Dim vacio As String = IO.Path.GetTempFileName()
        Using reloj = cierraMensajes()
            Assert.False(Circuito.insertaCircuito(configuracion, vacio, "3", "Alimentador", 380, 95, 100, 150, 1, 90, 40, 20, 200, 0.074, 0.074, True))
        End Using
        ' After the failure the thread is back under cultureSetFormat's "," decimal.
        Assert.Equal(",", Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Sub

End Class
