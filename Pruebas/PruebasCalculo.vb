Imports Xunit

''' <summary>
''' Each test gets new configuration and project files and starts under cultureSetFormat from
''' PruebaConArchivos's constructor, so no test sees another's circuits.
''' </summary>
Public Class PruebasCalculo
    Inherits PruebaConArchivos

    Private ReadOnly Calculo As New ClaseCalculo.Calculo

    <Fact>
    Public Sub realizaCalculoGuardaElResultado()
        ' Economic section 353.6 mm²: 400 mm² is the cheapest of 300, 400 and the technical 95.
        agregaCircuito("3", "Alimentador", 150)
        Assert.True(Calculo.realizaCalculo(proyecto))
        ' Section columns come back from SQLite as Double, so they are compared with 95.0 and
        ' 400.0.
        Assert.Equal(95.0, consulta(proyecto, "SELECT seccionNominal_Tecnico FROM Calculo"))
        Assert.Equal(703.0, CDbl(consulta(proyecto, "SELECT CI_Tecnico FROM Calculo")), 6)
        Assert.Equal(9741.031, CDbl(consulta(proyecto, "SELECT CJ_Tecnico FROM Calculo")), 3)
        Assert.Equal(400.0, consulta(proyecto, "SELECT seccionNominal_Optimo FROM Calculo"))
        Assert.Equal(5273.495, CDbl(consulta(proyecto, "SELECT CT_Optimo FROM Calculo")), 3)
        Assert.Equal(6.0774, CDbl(consulta(proyecto, "SELECT TiempoRetornoInversion FROM Calculo")), 4)
    End Sub

    <Fact>
    Public Sub muestraCalculoDaCadaResultadoConSuCircuito()
        agregaCircuito("3", "Alimentador", 150)
        agregaCircuito("1", "Iluminação", 60)
        Assert.True(Calculo.realizaCalculo(proyecto))
        Dim tabla As DataTable = Calculo.muestraCalculo(proyecto).Tables("Calculo")
        ' The first Calculo row belongs to the circuit that was added first.
        Assert.Equal(2, tabla.Rows.Count)
        Assert.Equal("Alimentador", tabla.Rows(0)("descripcion"))
        Assert.Equal(400.0, tabla.Rows(0)("seccionNominal_Optimo"))
        Assert.Equal("Iluminação", tabla.Rows(1)("descripcion"))
    End Sub

    ' With a tripolar cable, a circuit with neutral has no cable count, 1000 A on a three-phase
    ' circuit gives an economic section above 400 mm², and a Calculo table without the
    ' ReduccionCO2 column takes no result.
    <Theory>
    <InlineData("UPDATE DatosGenerales SET idTipoCable=3", "4", 100)>
    <InlineData("UPDATE DatosGenerales SET idTipoCable=3", "3", 1000)>
    <InlineData("ALTER TABLE Calculo RENAME COLUMN ReduccionCO2 TO Reduccion", "3", 150)>
    Public Sub realizaCalculoSeDetieneSinGuardarElCircuito(ByVal cambio As String, ByVal idTipoCircuito As String, ByVal corrienteMaxima As Double)
        ' The change runs straight on the project file through SQLite, before the circuit is
        ' added.
        consulta(proyecto, cambio)
        agregaCircuito(idTipoCircuito, "Alimentador", corrienteMaxima)
        ' The failing run opens message boxes, and the timer closes them so Assert.False is
        ' reached. The Using disposes the timer once the call returns.
        Using reloj = cierraMensajes()
            Assert.False(Calculo.realizaCalculo(proyecto))
        End Using
        ' COUNT(*) comes back from SQLite as a Long, hence 0L: the stopped run keeps no Calculo
        ' row.
        Assert.Equal(0L, consulta(proyecto, "SELECT COUNT(*) FROM Calculo"))
        ' The run ends under cultureSetFormat, as it started.
        Assert.Equal(",", Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Sub

    <Fact>
    Public Sub realizaCalculoMantieneLaSeccionTecnicaSiIgualaALaMasBarata()
        ' Economic section 89.6 mm²: 95 mm², the technical section and seleccionaSec2's, is cheapest.
        agregaCircuito("3", "Alimentador", 38)
        Assert.True(Calculo.realizaCalculo(proyecto))
        Assert.Equal(95.0, consulta(proyecto, "SELECT seccionNominal_Optimo FROM Calculo"))
        Assert.Equal(1328.158, CDbl(consulta(proyecto, "SELECT CT_Optimo FROM Calculo")), 3)
        ' Formulas.TRI gives 0 where both losses are equal. Z1 and Z2 each give 0 where both
        ' resistances and both weights are equal, as with one section on both sides.
        Assert.Equal(0.0, consulta(proyecto, "SELECT TiempoRetornoInversion FROM Calculo"))
        Assert.Equal(0.0, consulta(proyecto, "SELECT ReduccionCO2 FROM Calculo"))
    End Sub

    <Fact>
    Public Sub seleccionaSeccionesYNumeroDeCables()
        Dim DatosReferencia As New ClaseDatosReferencia.DatosReferencia
        ' seleccionaSec1 wants a section strictly below 95, so it returns 70. seleccionaSec2 uses
        ' >=, so it returns 95 itself with its weight.
        Assert.Equal(70.0, DatosReferencia.seleccionaSec1(proyecto, 95).Tables("Cable").Rows(0)("seccionNominal"))
        Assert.Equal(95.0, DatosReferencia.seleccionaSec2(proyecto, 95).Tables("Cable").Rows(0)("seccionNominal"))
        Assert.Equal(845.0, DatosReferencia.seleccionaSec2(proyecto, 95).Tables("Cable").Rows(0)("peso"))
        ' consultaNumero returns 0 where Numero_Cables has no row for this pair.
        Assert.Equal(0.0, DatosReferencia.muestraNumeroCables(proyecto, "3", "4"))
    End Sub

    <Fact>
    Public Sub formulasDeUnCasoResueltoAMano()
        Dim Formulas As New ClaseFormulas.Formulas
        ' r(10, 10, 21) = 1.1² · 1.1 / 1.21 = 1.331 / 1.21 = 1.1.
        Assert.Equal(1.1, Formulas.r(10, 10, 21), 9)
        Assert.Equal(1.5, Formulas.Q(0.5, 2), 9)
        ' With r = 1, Q returns N early, because (1 - r^N)/(1 - r) would divide by zero.
        Assert.Equal(20.0, Formulas.Q(1, 20), 9)
        Assert.Equal(4000.0, Formulas.T(20, 200), 9)
        ' F(2, 1, 1000, 0.1, 50, 2, 0) = 2·1·(1000·0.1 + 50)·2 / 1000 = 0.6. With i = 20 the same
        ' is divided by 1.2, giving 0.5.
        Assert.Equal(0.6, Formulas.F(2, 1, 1000, 0.1, 50, 2, 0), 9)
        Assert.Equal(0.5, Formulas.F(2, 1, 1000, 0.1, 50, 2, 20), 9)
        Assert.Equal(50.0, Formulas.teta_m(90, 30), 9)
        ' Sec: 1 + 0.004·(45 − 20) = 1.1, and 100²·1e-8·1.1 / 0.011 = 0.01. Its root, 0.1, times
        ' 1000 gives 100 mm².
        Assert.Equal(100.0, Formulas.Sec(100, 1, 0.00000001, 1, 0.004, 45, 0.011), 9)
        ' R_Sec uses the same 1.1 factor: 1e-8·1.1 / 100 · 1e6 = 0.00011.
        Assert.Equal(0.00011, Formulas.R_Sec(0.00000001, 1, 0.004, 45, 100), 12)
        Assert.Equal(20.0, Formulas.CJ(100, 0.0001, 10, 2), 9)
        Assert.Equal(3000.0, Formulas.CI(2, 10, 50, 3), 9)
        Assert.Equal(3020.0, Formulas.CT(3000, 20), 9)
        ' TRI(300, 100, 10, 30, 20) = 200 / ((30 − 10)/20) = 200. On the next line the losses are
        ' equal, so TRI takes the early 0.
        Assert.Equal(200.0, Formulas.TRI(300, 100, 10, 30, 20), 9)
        Assert.Equal(0.0, Formulas.TRI(300, 100, 10, 10, 20), 9)
        ' Z1 = 20·3·1·100²·(0.0003 − 0.0001)·10·1000/1000·0.5 = 600, and Z2 = 3·(300 −
        ' 100)·10/1000·2 = 12.
        Assert.Equal(600.0, Formulas.Z1(20, 3, 1, 100, 0.0003, 0.0001, 1000, 10, 0.5), 9)
        Assert.Equal(12.0, Formulas.Z2(3, 100, 300, 10, 2), 9)
        Assert.Equal(588.0, Formulas.Z(600, 12), 9)
    End Sub

End Class
