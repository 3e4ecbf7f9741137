Imports ClaseCadenaConexion
Imports System.Data.OleDb

''' <summary>
''' Reads, saves and resets the default calculation inputs kept in the Predeterminados table of the
''' configuration database.
''' </summary>
Public Class Defaults : Inherits CadenaConexion

    ''' <summary>
    ''' Shared by the two write methods. Each calls cultureCurrent before turning numbers into text
    ''' and cultureSetFormat once the update has run or failed.
    ''' </summary>
    Private Culture As New Culture.Culture

    ''' <summary>
    ''' Returns every column of every Predeterminados row in a DataSet table of the same name, so
    ''' callers must look the table up as "Predeterminados".
    ''' </summary>
    Function muestraDefaults(ByVal rutaArchivoConf As String) As DataSet
        ' The connection string comes from the inherited CadenaConexion member, built from the
        ' configuration file path that all three methods take.
        Dim conn As New OleDbConnection(CadenaConexion(rutaArchivoConf))
        Dim daDefaults As New OleDbDataAdapter("SELECT * FROM Predeterminados", conn)
        Dim dsDefaults As New DataSet

        ' Fill opens and closes the connection itself when it is closed. The returned DataSet
        ' stays usable after the connection closes.
        daDefaults.Fill(dsDefaults, "Predeterminados")

        ' Fill already closed the connection it opened, so this extra Close has no further effect.
        conn.Close()

        Return dsDefaults
    End Function

    ''' <summary>
    ''' Writes all nineteen values in one UPDATE and reports the outcome as a Boolean instead of
    ''' throwing. Numeric inputs are stored as text produced by CStr.
    ''' </summary>
    Function guardaDefaults(ByVal rutaArchivoConf As String, ByVal idTipoCable As String, ByVal precioEnergia As Double, ByVal aumentoAnualCostoEnergia As Double, ByVal precioVariacionAnualDemanda As Double, ByVal tasaInteres As Double, ByVal vidaInstalacion As Double, ByVal emisionCO2K1 As Double, ByVal emisionCO2K2 As Double, ByVal idTipoCircuito As String, ByVal tensionNominal As Double, ByVal seccionNominal As Double, ByVal longitud As Double, ByVal corrienteMaxima As Double, ByVal tasaAumentoAnualCarga As Double, ByVal temperaturaMaxima As Double, ByVal temperaturaAmbienteMedia As Double, ByVal horasDiarias As Double, ByVal diasAnuales As Double, ByVal costoCable As Double) As Boolean
        ' This must run before the CStr calls below, because CStr formats each Double with the
        ' thread culture in effect at that moment.
        Culture.cultureCurrent()
        Dim conn As New OleDbConnection(CadenaConexion(rutaArchivoConf))
        ' OLE DB binds "?" markers by position and ignores parameter names, so the AddWithValue
        ' calls must stay in the same order as the SET columns. There is no WHERE clause, so every
        ' row of Predeterminados is overwritten.
        Dim cmd As OleDbCommand = New OleDbCommand("UPDATE Predeterminados SET idTipoCable=?,precioEnergia=?,aumentoAnualCostoEnergia=?,precioVariacionAnualDemanda=?,tasaInteres=?,vidaInstalacion=?,emisionCO2K1=?,emisionCO2K2=?,idTipoCircuito=?,tensionNominal=?,seccionNominal=?,longitud=?,corrienteMaxima=?,tasaAumentoAnualCarga=?,temperaturaMaxima=?,temperaturaAmbienteMedia=?,horasDiarias=?,diasAnuales=?,costoCable=?", conn)
        ' Nothing becomes an empty string so the parameter always carries a value.
        cmd.Parameters.AddWithValue("idTipoCable", If(idTipoCable, ""))
        ' CStr follows the current culture's decimal separator. For example, 0.1 becomes "0,1"
        ' under a comma-decimal culture and "0.1" under a dot-decimal one, and that text is what
        ' the column receives.
        cmd.Parameters.AddWithValue("precioEnergia", CStr(precioEnergia))
        cmd.Parameters.AddWithValue("aumentoAnualCostoEnergia", CStr(aumentoAnualCostoEnergia))
        cmd.Parameters.AddWithValue("precioVariacionAnualDemanda", CStr(precioVariacionAnualDemanda))
        cmd.Parameters.AddWithValue("tasaInteres", CStr(tasaInteres))
        cmd.Parameters.AddWithValue("vidaInstalacion", CStr(vidaInstalacion))
        cmd.Parameters.AddWithValue("emisionCO2K1", CStr(emisionCO2K1))
        cmd.Parameters.AddWithValue("emisionCO2K2", CStr(emisionCO2K2))
        cmd.Parameters.AddWithValue("idTipoCircuito", If(idTipoCircuito, ""))
        cmd.Parameters.AddWithValue("tensionNominal", CStr(tensionNominal))
        cmd.Parameters.AddWithValue("seccionNominal", CStr(seccionNominal))
        cmd.Parameters.AddWithValue("longitud", CStr(longitud))
        cmd.Parameters.AddWithValue("corrienteMaxima", CStr(corrienteMaxima))
        cmd.Parameters.AddWithValue("tasaAumentoAnualCarga", CStr(tasaAumentoAnualCarga))
        cmd.Parameters.AddWithValue("temperaturaMaxima", CStr(temperaturaMaxima))
        cmd.Parameters.AddWithValue("temperaturaAmbienteMedia", CStr(temperaturaAmbienteMedia))
        cmd.Parameters.AddWithValue("horasDiarias", CStr(horasDiarias))
        cmd.Parameters.AddWithValue("diasAnuales", CStr(diasAnuales))
        cmd.Parameters.AddWithValue("costoCable", CStr(costoCable))

        Try
            ' Opening inside the Try sends connection failures to the same Catch path as query
            ' failures.
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
            ' The culture is restored on both the success and failure paths.
            Culture.cultureSetFormat()
            Return True
        Catch ex As Exception
            ' Errors are shown to the user and reported as False, never rethrown.
            MsgBox(ex.Message)
            conn.Close()
            Culture.cultureSetFormat()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Overwrites Predeterminados with a fixed set of values built in this method, using the same
    ''' columns and order as guardaDefaults. Returns True on success or False after showing the
    ''' error.
    ''' </summary>
    Function reestableceDefaults(ByVal rutaArchivoConf As String) As Boolean
        Dim conn As New OleDbConnection(CadenaConexion(rutaArchivoConf))

        ' Both identifiers are kept as strings and embedded unchanged in the SQL text.
        Dim idTipoCable As String = "4"
        Dim precioEnergia As Double
        Dim aumentoAnualCostoEnergia As Double
        Dim precioVariacionAnualDemanda As Double
        Dim tasaInteres As Double
        Dim vidaInstalacion As Double
        Dim emisionCO2K1 As Double
        Dim emisionCO2K2 As Double

        Dim idTipoCircuito As String = "4"
        Dim tensionNominal As Double
        ' Unlike the Double parameter of the same name in guardaDefaults, this is a String and is
        ' concatenated as written.
        Dim seccionNominal As String = "95"
        Dim longitud As Double
        Dim corrienteMaxima As Double
        Dim tasaAumentoAnualCarga As Double
        Dim temperaturaMaxima As Double
        Dim temperaturaAmbienteMedia As Double
        Dim horasDiarias As Double
        Dim diasAnuales As Double
        Dim costoCable As Double

        ' Each string literal is converted to Double here with the thread culture active now,
        ' before cultureCurrent runs. Under a comma-decimal culture, "0,1" gives 0.1 and ",081"
        ' gives 0.081.
        precioEnergia = "0,1"
        aumentoAnualCostoEnergia = "3"
        precioVariacionAnualDemanda = "0"
        tasaInteres = "6"
        vidaInstalacion = "20"
        emisionCO2K1 = ",081"
        emisionCO2K2 = "4,09"

        tensionNominal = "380"
        longitud = "100"
        corrienteMaxima = "150"
        tasaAumentoAnualCarga = "1"
        temperaturaMaxima = "90"
        temperaturaAmbienteMedia = "40"
        horasDiarias = "20"
        diasAnuales = "200"
        costoCable = "0,074"

        ' Concatenating a Double with & formats it with the current culture, so this call must
        ' come before the command text is built.
        Culture.cultureCurrent()
        ' Every value is placed inside single quotes in the SQL text rather than passed as a
        ' parameter. With no WHERE clause, every row of Predeterminados receives these values.
        Dim cmd As OleDbCommand = New OleDbCommand("UPDATE Predeterminados SET idTipoCable='" & idTipoCable & "',precioEnergia='" & precioEnergia & "',aumentoAnualCostoEnergia='" & aumentoAnualCostoEnergia & "',precioVariacionAnualDemanda='" & precioVariacionAnualDemanda & "',tasaInteres='" & tasaInteres & "',vidaInstalacion='" & vidaInstalacion & "',emisionCO2K1='" & emisionCO2K1 & "',emisionCO2K2='" & emisionCO2K2 & "',idTipoCircuito='" & idTipoCircuito & "',tensionNominal='" & tensionNominal & "',seccionNominal='" & seccionNominal & "',longitud='" & longitud & "',corrienteMaxima='" & corrienteMaxima & "',tasaAumentoAnualCarga='" & tasaAumentoAnualCarga & "',temperaturaMaxima='" & temperaturaMaxima & "',temperaturaAmbienteMedia='" & temperaturaAmbienteMedia & "',horasDiarias='" & horasDiarias & "',diasAnuales='" & diasAnuales & "',costoCable='" & costoCable & "'", conn)

        ' Error handling matches guardaDefaults. The connection is closed and cultureSetFormat
        ' runs on both paths.
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
            Culture.cultureSetFormat()
            Return True
        Catch ex As Exception
            ' A failure is shown in a message box and reported as False, so the caller only learns
            ' whether the reset worked.
            MsgBox(ex.Message)
            conn.Close()
            Culture.cultureSetFormat()
            Return False
        End Try

    End Function

End Class
