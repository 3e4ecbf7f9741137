Imports Xunit

''' <summary>
''' This class is not a PruebaConArchivos, so it sets cultureSetFormat itself and makes only the
''' configuration file.
''' </summary>
Public Class PruebasDefaults

    <Fact>
    Public Sub guardaYReestableceLosDefaults()
        Dim Culture As New Culture.Culture
        Culture.cultureSetFormat()
        Dim configuracion As String = creaArchivo("configuracion.sql")
        Dim Defaults As New ClaseDefaults.Defaults

        ' guardaDefaults writes the given values over the defaults, and the reads below check a
        ' few of them.
        Assert.True(Defaults.guardaDefaults(configuracion, "1", 0.2, 4, 1, 8, 25, 0.09, 5, "3", 220, 35, 50, 60, 2, 70, 30, 10, 300, 0.08))
        Dim fila As DataRow = Defaults.muestraDefaults(configuracion).Tables("Predeterminados").Rows(0)
        Assert.Equal(0.2, fila("precioEnergia"))
        Assert.Equal(35.0, fila("seccionNominal"))
        Assert.Equal(0.08, fila("costoCable"))

        ' The literals "0,1" and ",081" are read under cultureSetFormat.
        Assert.True(Defaults.reestableceDefaults(configuracion))
        fila = Defaults.muestraDefaults(configuracion).Tables("Predeterminados").Rows(0)
        Assert.Equal(0.1, fila("precioEnergia"))
        Assert.Equal(0.081, fila("emisionCO2K1"))
        Assert.Equal(95.0, fila("seccionNominal"))
        ' After reestableceDefaults the saved values are replaced. The circuit type reads back
        ' from SQLite as a Long.
        Assert.Equal(4L, fila("idTipoCircuito"))
    End Sub

End Class
