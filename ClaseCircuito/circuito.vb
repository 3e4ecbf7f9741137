' Reads, inserts, updates and deletes rows of the Circuito table in an OleDb database, and keeps
' the per-circuit cable cost table Costo_Cables_Circuito in step with it. The connection string
' comes from the inherited CadenaConexion for the file path each method receives. A new circuit's
' cable costs are staged first: insertaTablaCostosNuevoCircuito copies the default costs into rows
' with IdCircuito 0, then insertaCircuito moves those rows to the new circuit's id, and
' eliminaTablaCostosNuevoCircuito discards staged rows. The methods that change data report errors
' with a message box and a False result instead of throwing.
Imports System.Data.OleDb
Imports ClaseCadenaConexion
Imports ClaseCostos

Public Class Circuito
    Inherits CadenaConexion

    ''' <summary>
    ''' Each data-changing method calls cultureCurrent before building its command and
    ''' cultureSetFormat afterwards, on both the success path and the error path, so the two calls
    ''' always come as a pair.
    ''' </summary>
    Dim Culture As New Culture.Culture
    ''' <summary>
    ''' Used to read the default cable costs and to remove a circuit's cost rows when the circuit is
    ''' deleted.
    ''' </summary>
    Dim Costos As New Costos

    ''' <summary>
    ''' Returns every circuit joined with its type name in a table named Circuito whose column names
    ''' are the Portuguese aliases, so callers must index by those aliases. A circuit whose
    ''' IdTipoCircuito has no match in Tipo_Circuito is dropped by the inner join. Fill opens and
    ''' closes the connection itself.
    ''' </summary>
    Public Function muestraCircuitos(ByVal rutaArchivo As String) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter("SELECT IdCircuito as Id, descripcion as [Descrição],Tipo_Circuito.nombreTipoCircuito as [Tipo de Circuito], tensionNominal as [Tensão nominal] FROM Circuito INNER JOIN Tipo_Circuito ON Tipo_Circuito.IdTipoCircuito = Circuito.IdTipoCircuito", dbcon)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "Circuito")
        dbcon.Close()
        Return dbdat
    End Function

    ''' <summary>
    ''' Returns one circuit under its database column names. The table is empty when no row has that
    ''' id.
    ''' </summary>
    Public Function muestraCircuito(ByVal rutaArchivo As String, ByVal idCircuito As String) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter("SELECT circuito.idTipoCircuito, descripcion, Tipo_Circuito.nombreTipoCircuito, tensionNominal, seccionNominal, longitud, corrienteMaxima, tasaAumentoAnualCarga, temperaturaMaxima, TemperaturaAmbienteMedia, horasDiarias, diasAnuales, costoCable, costoCableChecked FROM circuito INNER JOIN Tipo_Circuito ON Tipo_Circuito.IdTipoCircuito = Circuito.IdTipoCircuito WHERE IdCircuito=?", dbcon)
        ' OleDb binds ? markers by position, not by parameter name, so the order of the
        ' AddWithValue calls must match the order of the markers.
        dbadc.SelectCommand.Parameters.AddWithValue("IdCircuito", idCircuito)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "Circuito")
        dbcon.Close()
        Return dbdat
    End Function

    ''' <summary>
    ''' Lists every circuit with all its stored values and the conductor count of its type, under
    ''' the Portuguese aliases. The stored calculated cost, costoCalculo, appears as Custo Cabo.
    ''' </summary>
    Public Function consultaCircuitos(ByVal rutaArchivo As String) As DataSet
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbadc As OleDbDataAdapter = New OleDbDataAdapter("SELECT IdCircuito as Id, Circuito.IdTipoCircuito, descripcion as [Descrição],Tipo_Circuito.nombreTipoCircuito as [Tipo de Circuito], Tipo_Circuito.numeroConductores as [Numero de Conductores], tensionNominal as [Tensão nominal], seccionNominal as [Seção Técnica], longitud as [Comprimento], corrienteMaxima as [Corrente Máxima], tasaAumentoAnualCarga as [Taxa de Aumento Anual], temperaturaMaxima as [Temperatura Máxima], TemperaturaAmbienteMedia as [Temperatura Ambiente Média], horasDiarias as [Horas por Dia], diasAnuales as [Dias por Ano], costoCalculo as [Custo Cabo] FROM Circuito INNER JOIN Tipo_Circuito ON Tipo_Circuito.IdTipoCircuito = Circuito.IdTipoCircuito", dbcon)
        Dim dbdat As DataSet = New DataSet()

        dbadc.Fill(dbdat, "Circuito")
        dbcon.Close()
        Return dbdat
    End Function

    ''' <summary>
    ''' Inserts the circuit, then looks up its new id and moves the staged cost rows to it. True
    ''' means both steps succeeded. If the move fails, the circuit row has already been inserted.
    ''' </summary>
    Public Function insertaCircuito(ByVal rutaArchivoConf As String, ByVal rutaArchivo As String, ByVal idTipoCircuito As String, ByVal descripcion As String, ByVal tensionNominal As Double, ByVal seccionNominal As Double, ByVal longitud As Double, ByVal corrienteMaxima As Double, ByVal tasaAumentoAnualCarga As Double, ByVal temperaturaMaxima As Double, ByVal TemperaturaAmbienteMedia As Double, ByVal horasDiarias As Double, ByVal diasAnuales As Double, ByVal costoCable As Double, ByVal costoCalculo As Double, ByVal costoCableChecked As Boolean) As Boolean
        Culture.cultureCurrent()
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))

        ' The fourteen markers are filled in the order of the parameters added below, so any new
        ' column must be added at the same position in both lists.
        Dim dbcmd As OleDbCommand = New OleDbCommand("INSERT INTO Circuito(idTipoCircuito, descripcion, tensionNominal, seccionNominal, longitud, corrienteMaxima, tasaAumentoAnualCarga, temperaturaMaxima, TemperaturaAmbienteMedia, horasDiarias, diasAnuales, costoCable, costoCalculo, costoCableChecked) " & _
                                                      "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?)", dbcon)
        ' A Nothing string is replaced by an empty string so that the parameter still carries a
        ' value.
        dbcmd.Parameters.AddWithValue("idTipoCircuito", If(idTipoCircuito, String.Empty))
        dbcmd.Parameters.AddWithValue("descripcion", If(descripcion, String.Empty))
        dbcmd.Parameters.AddWithValue("tensionNominal", tensionNominal)
        dbcmd.Parameters.AddWithValue("seccionNominal", seccionNominal)
        dbcmd.Parameters.AddWithValue("longitud", longitud)
        dbcmd.Parameters.AddWithValue("corrienteMaxima", corrienteMaxima)
        dbcmd.Parameters.AddWithValue("tasaAumentoAnualCarga", tasaAumentoAnualCarga)
        dbcmd.Parameters.AddWithValue("temperaturaMaxima", temperaturaMaxima)
        dbcmd.Parameters.AddWithValue("TemperaturaAmbienteMedia", TemperaturaAmbienteMedia)
        dbcmd.Parameters.AddWithValue("horasDiarias", horasDiarias)
        dbcmd.Parameters.AddWithValue("diasAnuales", diasAnuales)
        dbcmd.Parameters.AddWithValue("costoCable", costoCable)
        dbcmd.Parameters.AddWithValue("costoCalculo", costoCalculo)
        dbcmd.Parameters.AddWithValue("costoCableChecked", costoCableChecked)

        Try
            dbcon.Open()
            dbcmd.ExecuteNonQuery()
            dbcon.Close()
            Culture.cultureSetFormat()

            ' The new circuit is taken to be the row with the largest IdCircuito, so this lookup
            ' must run after the insert and before any other circuit is added.
            Dim idCircuito As String = consultaUltimoCircuito(rutaArchivo)

            ' Every row in Costo_Cables_Circuito that still has IdCircuito 0 now gets the new id.
            ' The method's result is the result of this step.
            If asignaTablaCostosCircuito(rutaArchivo, idCircuito) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            dbcon.Close()
            Culture.cultureSetFormat()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every stored field of the circuit whose id matches. Updating an id that matches
    ''' no row still returns True, because the number of affected rows is not checked.
    ''' </summary>
    Public Function actualizaCircuito(ByVal rutaArchivo As String, ByVal idCircuito As String, ByVal idTipoCircuito As String, ByVal descripcion As String, ByVal tensionNominal As Double, ByVal seccionNominal As Double, ByVal longitud As Double, ByVal corrienteMaxima As Double, ByVal tasaAumentoAnualCarga As Double, ByVal temperaturaMaxima As Double, ByVal TemperaturaAmbienteMedia As Double, ByVal horasDiarias As Double, ByVal diasAnuales As Double, ByVal costoCable As Double, ByVal costoCalculo As Double, ByVal costoCableChecked As Boolean) As Boolean

        Culture.cultureCurrent()
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))

        Dim dbcmd As OleDbCommand = New OleDbCommand("UPDATE Circuito SET " & _
                                                      "idTipoCircuito=?," & _
                                                      "descripcion=?," & _
                                                      "tensionNominal=?," & _
                                                      "seccionNominal=?," & _
                                                      "longitud=?," & _
                                                      "corrienteMaxima=?," & _
                                                      "tasaAumentoAnualCarga=?," & _
                                                      "temperaturaMaxima=?," & _
                                                      "TemperaturaAmbienteMedia=?," & _
                                                      "horasDiarias=?," & _
                                                      "diasAnuales=?," & _
                                                      "costoCable=?," & _
                                                      "costoCalculo=?," & _
                                                      "costoCableChecked=?" & _
                                                      " WHERE idCircuito=?", dbcon)
        dbcmd.Parameters.AddWithValue("idTipoCircuito", If(idTipoCircuito, String.Empty))
        dbcmd.Parameters.AddWithValue("descripcion", If(descripcion, String.Empty))
        dbcmd.Parameters.AddWithValue("tensionNominal", tensionNominal)
        dbcmd.Parameters.AddWithValue("seccionNominal", seccionNominal)
        dbcmd.Parameters.AddWithValue("longitud", longitud)
        dbcmd.Parameters.AddWithValue("corrienteMaxima", corrienteMaxima)
        dbcmd.Parameters.AddWithValue("tasaAumentoAnualCarga", tasaAumentoAnualCarga)
        dbcmd.Parameters.AddWithValue("temperaturaMaxima", temperaturaMaxima)
        dbcmd.Parameters.AddWithValue("TemperaturaAmbienteMedia", TemperaturaAmbienteMedia)
        dbcmd.Parameters.AddWithValue("horasDiarias", horasDiarias)
        dbcmd.Parameters.AddWithValue("diasAnuales", diasAnuales)
        dbcmd.Parameters.AddWithValue("costoCable", costoCable)
        dbcmd.Parameters.AddWithValue("costoCalculo", costoCalculo)
        dbcmd.Parameters.AddWithValue("costoCableChecked", costoCableChecked)
        ' Added last because the WHERE marker is the fifteenth ? in the statement.
        dbcmd.Parameters.AddWithValue("idCircuito", idCircuito)

        Try
            dbcon.Open()
            dbcmd.ExecuteNonQuery()
            dbcon.Close()
            Culture.cultureSetFormat()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            dbcon.Close()
            Culture.cultureSetFormat()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the circuit row and then its cost rows through Costos. If the second step reports
    ''' failure, the method returns False even though the circuit row is already gone.
    ''' </summary>
    Public Function eliminaCircuito(ByVal rutaArchivo As String, ByVal idCircuito As String) As Boolean
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbcmd As OleDbCommand = New OleDbCommand("DELETE FROM Circuito WHERE IdCircuito=?", dbcon)
        dbcmd.Parameters.AddWithValue("IdCircuito", idCircuito)

        Try
            dbcon.Open()
            dbcmd.ExecuteNonQuery()
            dbcon.Close()

            ' The cost rows are removed only after the circuit delete has succeeded. An exception
            ' in the delete skips this step.
            If Costos.eliminaCostosCircuito(rutaArchivo, idCircuito) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            dbcon.Close()
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest IdCircuito as a string. It stays "0" if the query throws, and the error
    ''' is not shown to the user.
    ''' </summary>
    Public Function consultaUltimoCircuito(ByVal rutaArchivo As String) As String
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbcmd As OleDbCommand = New OleDbCommand("SELECT TOP 1 IdCircuito FROM Circuito ORDER BY IdCircuito DESC", dbcon)
        Dim idCircuito As String = "0"
        Try
            dbcon.Open()
            idCircuito = CStr(dbcmd.ExecuteScalar)
            dbcon.Close()
        Catch ex As Exception
            dbcon.Close()
        End Try

        Return idCircuito
    End Function

    ''' <summary>
    ''' Removes staged cost rows that were never moved to a circuit, for example when creating a new
    ''' circuit is abandoned.
    ''' </summary>
    Public Function eliminaTablaCostosNuevoCircuito(ByVal rutaArchivo As String) As Boolean
        Culture.cultureCurrent()
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbcmd As OleDbCommand = New OleDbCommand("DELETE FROM Costo_Cables_Circuito WHERE IdCircuito=0", dbcon)

        Try
            dbcon.Open()
            dbcmd.ExecuteNonQuery()
            dbcon.Close()
            Culture.cultureSetFormat()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            dbcon.Close()
            Culture.cultureSetFormat()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies each default cable cost read from the configuration file at rutaArchivoConf into the
    ''' circuit file as a staged row with IdCircuito 0.
    ''' </summary>
    Public Function insertaTablaCostosNuevoCircuito(ByVal rutaArchivoConf As String, ByVal rutaArchivo As String) As Boolean
        Culture.cultureCurrent()
        Dim dbconLocal As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbconDefault As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivoConf))

        Dim resultado As New DataSet

        resultado = Costos.muestraCostosCableDefault(rutaArchivoConf)

        Dim dbcmd As OleDbCommand
        Dim row As DataRow

        Dim IdCable As String
        Dim costoCable As Double
        Dim costoInstalacion As Double

        Try
            ' Columns are read by ordinal, so the column order of the Costo_Cables table returned
            ' by muestraCostosCableDefault must put IdCable at 1, cable cost at 3 and installation
            ' cost at 4.
            For Each row In resultado.Tables("Costo_Cables").Rows
                IdCable = CStr(row.Item(1))
                costoCable = CDbl(row.Item(3))
                costoInstalacion = CDbl(row.Item(4))

                ' The literal '0' marks the row as staged for a circuit that has not been saved
                ' yet.
                dbcmd = New OleDbCommand("INSERT INTO Costo_Cables_Circuito(IdCircuito, IdCable, costoCable, costoInstalacion) " & _
                                                          "VALUES('0',?,?,?)", dbconLocal)
                dbcmd.Parameters.AddWithValue("IdCable", If(IdCable, String.Empty))
                dbcmd.Parameters.AddWithValue("costoCable", costoCable)
                dbcmd.Parameters.AddWithValue("costoInstalacion", costoInstalacion)

                ' The connection is opened and closed for each row, so rows inserted before a
                ' failure remain. For example, if the third of five default cables fails, two
                ' staged rows stay until they are moved to a circuit or deleted.
                dbconLocal.Open()
                dbcmd.ExecuteNonQuery()
                dbconLocal.Close()
            Next

            Culture.cultureSetFormat()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            dbconLocal.Close()
            Culture.cultureSetFormat()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves all staged rows (IdCircuito 0) to the given circuit, including any left over from
    ''' earlier staging. Only insertaCircuito calls it, after the new id is known.
    ''' </summary>
    Private Function asignaTablaCostosCircuito(ByVal rutaArchivo As String, ByVal idCircuito As String) As Boolean
        Culture.cultureCurrent()
        Dim dbcon As OleDbConnection = New OleDbConnection(CadenaConexion(rutaArchivo))
        Dim dbcmd As OleDbCommand = New OleDbCommand("UPDATE Costo_Cables_Circuito SET " & _
                                                      "IdCircuito=?" & _
                                                      " WHERE IdCircuito=0", dbcon)
        dbcmd.Parameters.AddWithValue("IdCircuito", idCircuito)

        Try
            dbcon.Open()
            dbcmd.ExecuteNonQuery()
            dbcon.Close()
            Culture.cultureSetFormat()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            dbcon.Close()
            Culture.cultureSetFormat()

            Return False
        End Try
    End Function

End Class
