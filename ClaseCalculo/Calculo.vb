' Sizes every circuit of a project for the most economical cable section and stores one result row
' per circuit in the Calculo table of the database at rutaArchivo. realizaCalculo first empties
' Calculo, then reads one row each of project-wide and internal reference data, and then loops
' over the circuits. For each circuit it computes an optimal section, compares it with two
' catalogue sections and the circuit's own section, and writes the winner through insertaCalculo.
' The Culture object is switched between formats around catalogue queries, formula work and the
' insert, and each exit path restores cultureSetFormat. muestraCalculo reads the stored results
' back joined with circuit descriptions.
Imports System.Data.OleDb

Public Class Calculo
    Inherits ClaseCadenaConexion.CadenaConexion

    Private Culture As New Culture.Culture
    Dim Formulas As New ClaseFormulas.Formulas
    Dim DatosGenerales As New ClaseDatosGenerales.DatosGenerales
    Dim DatosReferencia As New ClaseDatosReferencia.DatosReferencia
    Dim Circuito As New ClaseCircuito.Circuito

    ''' <summary>
    ''' Returns False at the first circuit that cannot be sized or stored and skips the rest. Rows
    ''' already inserted for earlier circuits stay in the table.
    ''' </summary>
    Public Function realizaCalculo(ByVal rutaArchivo As String) As Boolean

        ' Every earlier result is deleted before any circuit is computed. If the delete fails, the
        ' message is shown and the run still goes on.
        EliminaRegistrosCalculo(rutaArchivo)

        Dim vidaInstalacion, numeroCables, temperaturaMaxima, tasaInteres, emisionCO2K1, emisionCO2K2, numeroConductores, tensionNominal, numeroCircuitos, cantAux, resistividad20C, coefTemp As Double

        Dim idCircuito, descripcionProyecto, idTipoCircuito, descripcion, idTipoCable, tipoCable, fecha, tipoCircuito As String

        Dim seccNominal, longitud, corrienteMaxima, precioEnergia, aumentoAnualEnergia, aumentoAnualCarga, pesoCable, horasDiarias, diasAnuales, seccOptima, costoCalculo As Double

        Dim horasAnuales, temperaturaMedia, coefQ, coefF, CI1, CI2, CI3, CJ1, CJ2, CJ3, CT1, CT2, CT3 As Double

        Dim coefR, RElegido, tiempoRetorno, reducCO2 As Double

        Dim temperaturaAmbienteMedia, precioVariacionAnualDemanda As Double

        Dim seccElegida, pesoElegido, CIElegido, CJElegido, CTElegido As Double

        Dim dsDG As New System.Data.DataSet
        dsDG = DatosGenerales.muestraDatosGenerales(rutaArchivo)
        ' Only the first DatosGenerales row is used. Appending "" turns a DBNull into an empty
        ' string, and numeric fields are then converted from that text implicitly, which follows
        ' the number format of the culture active at that moment.
        idTipoCable = dsDG.Tables("DatosGenerales").Rows(0).Item("idTipoCable") & ""
        tipoCable = dsDG.Tables("DatosGenerales").Rows(0).Item("TipoCable") & ""
        fecha = dsDG.Tables("DatosGenerales").Rows(0).Item("fecha") & ""
        descripcionProyecto = dsDG.Tables("DatosGenerales").Rows(0).Item("descripcion") & ""
        precioEnergia = dsDG.Tables("DatosGenerales").Rows(0).Item("precioEnergia") & ""
        aumentoAnualEnergia = dsDG.Tables("DatosGenerales").Rows(0).Item("aumentoAnualCostoEnergia") & ""
        precioVariacionAnualDemanda = dsDG.Tables("DatosGenerales").Rows(0).Item("precioVariacionAnualDemanda") & ""
        tasaInteres = dsDG.Tables("DatosGenerales").Rows(0).Item("tasaInteres") & ""
        vidaInstalacion = dsDG.Tables("DatosGenerales").Rows(0).Item("vidaInstalacion") & ""
        emisionCO2K1 = dsDG.Tables("DatosGenerales").Rows(0).Item("emisionCO2K1") & ""
        emisionCO2K2 = dsDG.Tables("DatosGenerales").Rows(0).Item("emisionCO2K2") & ""

        Dim dsDI As New DataSet
        dsDI = DatosReferencia.muestraDatosInternos(rutaArchivo)
        ' numeroCircuitos, the resistivity and the temperature coefficient are project-wide and
        ' are reused unchanged for every circuit in the loop.
        numeroCircuitos = dsDI.Tables("DatosInternos").Rows(0).Item("numeroCircuitos") & ""
        resistividad20C = dsDI.Tables("DatosInternos").Rows(0).Item("resistividadElectrica20C") & ""
        coefTemp = dsDI.Tables("DatosInternos").Rows(0).Item("coeficienteTemperatura20C") & ""
        cantAux = dsDI.Tables("DatosInternos").Rows(0).Item("cantidadAuxiliar") & ""

        Culture.cultureSetFormat()

        Dim dtCto As New DataTable
        dtCto = Circuito.consultaCircuitos(rutaArchivo).Tables("Circuito")

        For Each drw As DataRow In dtCto.Rows

            ' Columns are read by position, so the circuit query must return these fifteen columns
            ' in exactly this order.
            idCircuito = drw.Item(0)
            idTipoCircuito = drw.Item(1)
            descripcion = drw.Item(2)
            tipoCircuito = drw.Item(3)
            numeroConductores = drw.Item(4)
            tensionNominal = drw.Item(5)
            seccNominal = drw.Item(6)
            longitud = drw.Item(7)
            corrienteMaxima = drw.Item(8)
            aumentoAnualCarga = drw.Item(9)
            temperaturaMaxima = drw.Item(10)
            temperaturaAmbienteMedia = drw.Item(11)
            horasDiarias = drw.Item(12)
            diasAnuales = drw.Item(13)
            costoCalculo = drw.Item(14)


            '''''' Datos Tecnicos ''''''

            pesoCable = DatosReferencia.muestraPesoCable(rutaArchivo, seccNominal)
            ' The cable count depends on both the project's cable type and the circuit's type. A
            ' zero count stops the whole run, because CI multiplies by it for every candidate.
            numeroCables = DatosReferencia.muestraNumeroCables(rutaArchivo, idTipoCable, idTipoCircuito)

            If numeroCables = 0 Then MsgBox("Verifique o tipo de cabo do circuitos", MsgBoxStyle.OkOnly, "DEAC") : Return False

            ' Each result feeds the next: coefR feeds coefQ, coefQ and horasAnuales feed coefF, and
            ' coefF and temperaturaMedia feed seccOptima. Keep this order.
            coefR = Formulas.r(aumentoAnualCarga, aumentoAnualEnergia, tasaInteres)
            coefQ = Formulas.Q(coefR, vidaInstalacion)
            horasAnuales = Formulas.T(horasDiarias, diasAnuales)
            coefF = Formulas.F(numeroConductores, numeroCircuitos, horasAnuales, precioEnergia, precioVariacionAnualDemanda, coefQ, tasaInteres)
            temperaturaMedia = Formulas.teta_m(temperaturaMaxima, temperaturaAmbienteMedia)
            seccOptima = Formulas.Sec(corrienteMaxima, coefF, resistividad20C, cantAux, coefTemp, temperaturaMedia, costoCalculo)

            ' A computed section above 400 aborts the run with a message. For example, 400 is
            ' still sized, but 400.5 stops the loop.
            If seccOptima <= 400 Then

                Culture.cultureSetFormat2()

                Dim dsSec1 As New DataSet
                ' Each catalogue query's first row is used, so each must return at least one cable
                ' for the given seccOptima. The queries run under cultureSetFormat2, and
                ' cultureSetFormat is restored before the formulas.
                dsSec1 = DatosReferencia.seleccionaSec1(rutaArchivo, seccOptima)

                Dim seccNominal1 As Double = dsSec1.Tables("Cable").Rows(0).Item("seccionNominal") & ""
                Dim peso1 As Double = dsSec1.Tables("Cable").Rows(0).Item("peso") & ""

                Dim dsSec2 As New DataSet
                dsSec2 = DatosReferencia.seleccionaSec2(rutaArchivo, seccOptima)

                Dim seccNominal2 As Double = dsSec2.Tables("Cable").Rows(0).Item("seccionNominal") & ""
                Dim peso2 As Double = dsSec2.Tables("Cable").Rows(0).Item("peso") & ""

                Culture.cultureSetFormat()

                ' Three candidates are compared: the two catalogue sections found from seccOptima
                ' and the circuit's own technical section, which gives R3.
                Dim R1 As Double = Formulas.R_Sec(resistividad20C, cantAux, coefTemp, temperaturaMedia, seccNominal1)
                Dim R2 As Double = Formulas.R_Sec(resistividad20C, cantAux, coefTemp, temperaturaMedia, seccNominal2)
                Dim R3 As Double = Formulas.R_Sec(resistividad20C, cantAux, coefTemp, temperaturaMedia, seccNominal)

                CJ1 = Formulas.CJ(corrienteMaxima, R1, longitud, coefF)
                CJ2 = Formulas.CJ(corrienteMaxima, R2, longitud, coefF)
                CJ3 = Formulas.CJ(corrienteMaxima, R3, longitud, coefF)

                CI1 = Formulas.CI(costoCalculo, longitud, seccNominal1, numeroCables)
                CI2 = Formulas.CI(costoCalculo, longitud, seccNominal2, numeroCables)
                CI3 = Formulas.CI(costoCalculo, longitud, seccNominal, numeroCables)

                CT1 = Formulas.CT(CI1, CJ1)
                CT2 = Formulas.CT(CI2, CJ2)
                CT3 = Formulas.CT(CI3, CJ3)

                ' A catalogue section is chosen only when it is strictly cheaper than both of the
                ' others. Otherwise the technical section is kept.
                If CT1 < CT2 And CT1 < CT3 Then

                    seccElegida = seccNominal1
                    pesoElegido = peso1
                    CJElegido = CJ1
                    CIElegido = CI1
                    CTElegido = CT1
                    RElegido = R1

                ElseIf CT2 < CT1 And CT2 < CT3 Then

                    seccElegida = seccNominal2
                    pesoElegido = peso2
                    CJElegido = CJ2
                    CIElegido = CI2
                    CTElegido = CT2
                    RElegido = R2

                Else

                    seccElegida = seccNominal
                    ' pesoCable was looked up from seccNominal, so it matches the technical
                    ' section.
                    pesoElegido = pesoCable
                    CJElegido = CJ3
                    CIElegido = CI3
                    CTElegido = CT3
                    RElegido = R3
                End If

                ' Payback is measured against the technical section's costs, CI3 and CJ3. When the
                ' technical section wins, both cost pairs are the same values.
                tiempoRetorno = Formulas.TRI(CIElegido, CI3, CJElegido, CJ3, vidaInstalacion)
                Dim Z1 As Double = Formulas.Z1(vidaInstalacion, numeroConductores, numeroCircuitos, corrienteMaxima, R3, RElegido, horasAnuales, longitud, emisionCO2K1)
                ' The weight term compares the technical cable weight with the chosen one.
                Dim Z2 As Double = Formulas.Z2(numeroConductores, pesoCable, pesoElegido, longitud, emisionCO2K2)
                reducCO2 = Formulas.Z(Z1, Z2)

                ' The insert turns each Double into text with CStr under the culture set here, so
                ' the stored numbers follow this culture's format.
                Culture.cultureCurrent()

                ' Both branches restore cultureSetFormat, so the next circuit, or the caller after
                ' a failed insert, sees the same format the loop started with.
                If insertaCalculo(rutaArchivo, idCircuito, CStr(seccNominal), CI3, CJ3, CT3, CStr(seccElegida), CIElegido, CJElegido, CTElegido, tiempoRetorno, reducCO2) Then
                    Culture.cultureSetFormat()
                Else
                    Culture.cultureSetFormat()
                    Return False
                End If
            Else
                Culture.cultureSetFormat()
                MsgBox("Seção econômica calculada resultou em valor muito elevado. Por favor, reconsidere os dados de entrada.", MsgBoxStyle.OkOnly, "DEAC")
                Return False
            End If
        Next
        ' Reached only when every circuit was inserted. An empty circuit table also returns True
        ' and leaves Calculo empty.
        Return True
    End Function

    ''' <summary>
    ''' Errors are only shown, not rethrown, so realizaCalculo cannot tell whether the delete
    ''' succeeded.
    ''' </summary>
    Private Sub EliminaRegistrosCalculo(ByVal rutaArchivo As String)

        Dim conn As New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim cmd As New OleDbCommand("DELETE FROM Calculo", conn)

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As Exception
            conn.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after one row is written. Any exception while opening or executing is shown and
    ''' yields False, which makes realizaCalculo stop.
    ''' </summary>
    Private Function insertaCalculo(ByVal rutaArchivo As String, ByVal idCircuito As String, _
    ByVal seccionNominal_Tecnico As String, ByVal CI_Tecnico As Double, ByVal CJ_Tecnico As Double, _
    ByVal CT_Tecnico As Double, ByVal seccionNominal_Optimo As String, ByVal CI_Optimo As Double, _
    ByVal CJ_Optimo As Double, ByVal CT_Optimo As Double, ByVal tiempoRetornoInversion As Double, _
    ByVal reduccionCO2 As Double) As Boolean

        Dim conn As New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim cmd As New OleDbCommand("INSERT INTO Calculo(idCircuito,seccionNominal_Tecnico," & _
        "CI_Tecnico,CJ_Tecnico,CT_Tecnico,seccionNominal_Optimo,CI_Optimo,CJ_Optimo,CT_Optimo," & _
        "TiempoRetornoInversion,ReduccionCO2)VALUES(?,?,?,?,?,?,?,?,?,?,?)", conn)
        ' OleDb binds "?" placeholders by position and ignores these names, so the order of the
        ' AddWithValue calls must match the column list in the INSERT.
        cmd.Parameters.AddWithValue("@idCircuito", idCircuito & "")
        cmd.Parameters.AddWithValue("@seccionNominal_Tecnico", seccionNominal_Tecnico & "")
        ' Costs are passed as text produced by CStr, so they are formatted with the current
        ' culture rather than sent as numbers.
        cmd.Parameters.AddWithValue("@CI_Tecnico", CStr(CI_Tecnico))
        cmd.Parameters.AddWithValue("@CJ_Tecnico", CStr(CJ_Tecnico))
        cmd.Parameters.AddWithValue("@CT_Tecnico", CStr(CT_Tecnico))
        cmd.Parameters.AddWithValue("@seccionNominal_Optimo", seccionNominal_Optimo & "")
        cmd.Parameters.AddWithValue("@CI_Optimo", CStr(CI_Optimo))
        cmd.Parameters.AddWithValue("@CJ_Optimo", CStr(CJ_Optimo))
        cmd.Parameters.AddWithValue("@CT_Optimo", CStr(CT_Optimo))
        cmd.Parameters.AddWithValue("@TiempoRetornoInversion", CStr(tiempoRetornoInversion))
        cmd.Parameters.AddWithValue("@ReduccionCO2", CStr(reduccionCO2))

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
            Return True
        Catch ex As Exception
            conn.Close()
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only results whose idCircuito also exists in Circuito are returned, because of the inner
    ''' join. The adapter's Fill opens and closes the connection itself.
    ''' </summary>
    Public Function muestraCalculo(ByVal rutaArchivo As String) As DataSet

        Dim dadosCON As New OleDbConnection(CadenaConexion(rutaArchivo))

        Dim dadosBDS As New OleDbDataAdapter("SELECT circuito.descripcion, seccionNominal_Tecnico, CI_Tecnico, CJ_Tecnico, CT_Tecnico, seccionNominal_Optimo, CI_Optimo, CJ_Optimo, CT_Optimo, TiempoRetornoInversion,ReduccionCO2 FROM Calculo INNER JOIN Circuito ON Circuito.IdCircuito = Calculo.IdCircuito", dadosCON)

        Dim calculoBDS As New DataSet
        ' The table is named "Calculo" in the returned DataSet, and callers look it up by that
        ' name.
        dadosBDS.Fill(calculoBDS, "Calculo")
        dadosCON.Close()
        Return (calculoBDS)

    End Function
End Class
