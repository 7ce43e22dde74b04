' Loads VAT register definitions from the @BRABENEX_REGIVADEF user table and their series from
' @BRABENEX_REGIVASERIE. DataReaderToClass maps each definition row and calls GetSeries, which
' runs one more query per register, so reading N registers issues N+1 queries. Single-letter codes
' in the table are translated to enum values, and unknown codes fall back to Nessuno or Nessuna.
' String values placed in SQL pass through SqlText, and query failures are rethrown as
' LastSqlException with the SQL text.
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO
Imports SAPbobsCOM

Public Class RegistroIvaDefinizioneDM

    Const SELECT_STRING As String = "SELECT * FROM ""@BRABENEX_REGIVADEF"" "
    ''' <summary>
    ''' A register counts as not obsolete when U_Obsoleto is null or holds any value other than 'Y',
    ''' which matches the 'Y' test used when Obsoleto is mapped.
    ''' </summary>
    Const WHERE_NON_OBSOLETO As String = "(""U_Obsoleto"" IS NULL OR ""U_Obsoleto"" <> 'Y') "

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, and turns Nothing
    ''' into an empty string. Example: O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the non-obsolete registers ordered by name, each with its series already loaded.
    ''' </summary>
    Public Shared Function GetAllNonObsoleti() As IList(Of RegistroIvaDefinizione)
        Dim sql As String
        Dim resultList As IList(Of RegistroIvaDefinizione) = New List(Of RegistroIvaDefinizione)
        Dim row As SAPbobsCOM.Recordset
        Dim temp As RegistroIvaDefinizione
        sql = SELECT_STRING & " WHERE " & WHERE_NON_OBSOLETO & "ORDER BY ""Name"""
        Try
            row = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
        ' Mapping runs outside the Try, so an error raised while converting a row's fields is not
        ' wrapped by this method.
        Do While Not row.EoF
            temp = DataReaderToClass(row)
            resultList.Add(temp)
            row.MoveNext()
        Loop

        Return resultList
    End Function

    ' Estrae i codici delle serie associate a registri non obsoleti.
    Friend Shared Function GetIdSerieRegistriNonObsoleti() As IEnumerable(Of Integer)
        ' Flattens the series lists of all non-obsolete registers into their Serie values.
        ' Distinct removes a series that several registers share.
        Dim registri = GetAllNonObsoleti()
        Return registri.SelectMany(Function(RegDef) RegDef.Series,
                                   Function(RegDef, Series) Series.Serie).Distinct
    End Function

    ''' <summary>
    ''' When no row matches, returns a RegistroIvaDefinizioneSconosciuto rather than Nothing, so
    ''' callers never receive a null register from here.
    ''' </summary>
    Public Shared Function GetByKey(codRegistro As String) As RegistroIvaDefinizione
        Dim sql = SELECT_STRING & " WHERE ""Code"" = '" & SqlText(codRegistro) & "'"
        Dim row As SAPbobsCOM.Recordset
        Try
            row = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
        If row.EoF Then
            Return New RegistroIvaDefinizioneSconosciuto()
        End If
        Return DataReaderToClass(row)
    End Function

    ''' <summary>
    ''' Maps the current recordset row without advancing it; the caller calls MoveNext.
    ''' </summary>
    Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As RegistroIvaDefinizione
        Dim registro As New RegistroIvaDefinizione, res As Object
        With rec.Fields
            registro.Codice = .Item("Code").Value.ToString
            registro.Descrizione = .Item("Name").Value.ToString
            registro.Report = .Item("U_Report").Value.ToString
            registro.UltimaPaginaPrecedente = CInt(.Item("U_UltPagPrec").Value)
            ' Runs a separate query for this register's series while the outer recordset is still
            ' being read.
            registro.Series = GetSeries(registro.Codice)
            registro.Tipo = StringToTipo(.Item("U_Tipo").Value)
            registro.CategoriaReverseChargeLiquidazioneIva = StringToCategoriaReverseChargeLiquidazioneIva(.Item("U_CatRevChargeLiqIva").Value)
            registro.TestoAggiuntivoStampa = .Item("U_TestoAggStampa").Value.ToString
            registro.Obsoleto = (CStr(.Item("U_Obsoleto").Value) = "Y")
            res = .Item("U_DataAttivaz").Value
            ' DataAttivazione is assigned only when the field is not null; otherwise it keeps its
            ' value from the new RegistroIvaDefinizione.
            If .Item("U_DataAttivaz").IsNull() = SAPbobsCOM.BoYesNoEnum.tNO Then
                registro.DataAttivazione = CDate(res)
            End If
        End With
        Return registro
    End Function

    ''' <summary>
    ''' Maps the one-letter U_Tipo code. Example: "A" gives Acquisti, while an empty or unlisted
    ''' code gives Nessuno.
    ''' </summary>
    Private Shared Function StringToTipo(value As String) As RegistroIvaDefinizione.EnumTipo
        Select Case value
            Case "V"
                Return RegistroIvaDefinizione.EnumTipo.Vendite
            Case "A"
                Return RegistroIvaDefinizione.EnumTipo.Acquisti
            Case "I"
                Return RegistroIvaDefinizione.EnumTipo.Incassi
            Case "Y"
                Return RegistroIvaDefinizione.EnumTipo.Autofattura
            Case "Z"
                Return RegistroIvaDefinizione.EnumTipo.AutofatturaGestitaInRegistroInBase2
            Case Else
                Return Ring.BO.RegistroIvaDefinizione.EnumTipo.Nessuno
        End Select
    End Function

    ''' <summary>
    ''' Maps U_CatRevChargeLiqIva the same way: "7" gives Art17_7, and anything unlisted gives
    ''' Nessuna.
    ''' </summary>
    Private Shared Function StringToCategoriaReverseChargeLiquidazioneIva(value As String) As RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva
        Select Case value
            Case "U"
                Return RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.UE
            Case "A"
                Return RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Art17_6a_bis
            Case "7"
                Return RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Art17_7
            Case "R"
                Return RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Refacture
            Case Else
                Return Ring.BO.RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Nessuna
        End Select
    End Function

    ''' <summary>
    ''' Series rows are keyed by the register's Code and come back in LineId order, so the returned
    ''' list keeps that order.
    ''' </summary>
    Private Shared Function GetSeries(codRegistro As String) As IList(Of RegistroIvaSerie)
        Dim sql As String
        Dim lista As IList(Of RegistroIvaSerie) = New List(Of RegistroIvaSerie)
        Dim row As SAPbobsCOM.Recordset
        Dim riga As RegistroIvaSerie
        sql = "SELECT * FROM ""@BRABENEX_REGIVASERIE"" WHERE ""Code"" = '" & SqlText(codRegistro) & "' ORDER BY ""LineId"""
        Try
            row = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
        Do While Not row.EoF
            riga = DataReaderToClassSerie(row)
            lista.Add(riga)
            row.MoveNext()
        Loop

        Return lista
    End Function

    Private Shared Function DataReaderToClassSerie(rec As SAPbobsCOM.Recordset) As RegistroIvaSerie
        Dim serie As New RegistroIvaSerie, res As String

        With rec.Fields
            serie.Serie = .Item("U_Serie").Value
            res = .Item("U_SelRevCharge").Value
            ' Only "S" selects MostraSelezione; any other value, including empty, gives
            ' NessunaSelezione.
            If res = "S" Then
                serie.ModoSelezioneReverseCharge = RegistroIvaSerie.EnumModoSelezioneReverseCharge.MostraSelezione
            Else
                serie.ModoSelezioneReverseCharge = RegistroIvaSerie.EnumModoSelezioneReverseCharge.NessunaSelezione
            End If
        End With

        Return serie
    End Function

End Class
