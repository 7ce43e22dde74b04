' Reads the group VAT settlement parameters: one header record in the BRABENEX_PALIIVAGR user
' table plus its controlled-company lines in @BRABENEX_PALIIVAGRS. GetParametri first counts the
' header rows and goes on only when exactly one exists. It then reads that row by the fixed KEY
' through the SDK UserTable object, converts the company-type code into the enum, and attaches the
' child lines queried with the same key. CreaRecordTestata adds the header row with that key
' through the GeneralService API.
Imports VELLANIA.Ring.BO.ParametriLiquidazioneIvaDiGruppo
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM
Imports VELLANIA.Common.XmlStructure.B1RecordsetStructure
Imports System.Reflection

Public Class ParametriLiquidazioneIvaDiGruppoDM

    ''' <summary>
    ''' Fixed Code of the header row; the same value is used as the Code filter for the child lines.
    ''' </summary>
    Public Const KEY As String = "00000001" ' Parametri liquidazione Iva di gruppo

    ''' <summary>
    ''' Torna i dati della liquidazione Iva di gruppo salvati a database (UDT)
    ''' </summary>
    Public Shared Function GetParametri() As BO.ParametriLiquidazioneIvaDiGruppo
        ' Zero rows and more than one row both throw, so a second header can never be silently
        ' ignored.
        Select Case ContaRecordTestata()
            Case 0
                Throw New ApplicationException("Anomalia: non sono stati trovati i parametri della liquidazione IVA di gruppo.")
            Case 1
                Return _GetParametri()
            Case Else
                Throw New ApplicationException("Anomalia: sono stati trovati più record di testata per i parametri della liquidazione IVA di gruppo.")
        End Select
    End Function

    ''' <summary>
    ''' If the count is one but that row's Code is not KEY, GetByKey fails and the
    ''' unknown-parameters instance is returned instead.
    ''' </summary>
    Private Shared Function _GetParametri() As BO.ParametriLiquidazioneIvaDiGruppo
        Dim oUserTable As UserTable = DataContextBase.Company.UserTables.Item("BRABENEX_PALIIVAGR")
        Try
            If Not oUserTable.GetByKey(KEY) Then
                Return BO.ParametriLiquidazioneIvaDiGruppoSconosciuti.GetInstance
            End If

            Return UserTableRecordToClass(oUserTable)
        Catch ex As Exception
            ' Rethrows unchanged; the Finally block releases the COM UserTable on both the success
            ' path and the failure path.
            Throw
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oUserTable)
        End Try
    End Function

    ''' <summary>
    ''' Id is set to KEY rather than read from the record. The child lines are queried while the
    ''' UserTable object is still held, before the caller's Finally releases it.
    ''' </summary>
    Private Shared Function UserTableRecordToClass(ByVal oUserTable As UserTable) As BO.ParametriLiquidazioneIvaDiGruppo
        Dim res As New BO.ParametriLiquidazioneIvaDiGruppo
        Dim oFields As Fields = oUserTable.UserFields.Fields
        res.Id = KEY
        res.TipoSocieta = StringToTipoSocieta(oFields.Item("U_TipoSoc").Value)
        res.CreditoPrecedente = oFields.Item("U_CreditoPrec").Value
        res.UltimaPaginaPrecedente = oFields.Item("U_UltPagPrec").Value
        res.SocietaControllate = GetSocietaControllate(KEY)
        Return res
    End Function


    ''' <summary>
    ''' Maps the stored single-letter code N, C or T to the enum. Any other value, including an
    ''' empty one, throws, so a blank U_TipoSoc makes the whole parameter load fail.
    ''' </summary>
    Public Shared Function StringToTipoSocieta(ByVal value As String) As BO.ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta

        Select Case value
            Case "N"
                Return EnTipoSocieta.NonPartecipante
            Case "C"
                Return EnTipoSocieta.Controllata
            Case "T"
                Return EnTipoSocieta.Controllante
            Case Else
                Throw New ApplicationException($"Tipo società '{value}' non supportato.")
        End Select

    End Function

    ''' <summary>
    ''' Returns one entry per child row with the given Code, or an empty list when there are none.
    ''' </summary>
    Private Shared Function GetSocietaControllate(ByVal code As String) As IList(Of BO.ParametriLiquidazioneIvaDiGruppo.SocietaControllata)
        Dim sqlStatement As String = ""
        Dim res As New List(Of BO.ParametriLiquidazioneIvaDiGruppo.SocietaControllata)

        Try
            sqlStatement = "SELECT A.* FROM ""@BRABENEX_PALIIVAGRS"" A " _
                & $"WHERE ""Code"" = '{If(code, "").Replace("'", "''")}'"

            For Each row In B1Helper.ExecuteQueryAsNetRecordset(sqlStatement).Rows
                Dim liqCreditoAltrePosizioni = DataReaderToClassSocieta(row)
                res.Add(liqCreditoAltrePosizioni)
            Next

            Return res
        Catch ex As Exception
            Throw New LastSqlException($"Errore In {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function

    ''' <summary>
    ''' Unlike DataPagamento in the settlement mapping, both dates are unwrapped with .Value, so
    ''' each child row is expected to have a start date and an end date.
    ''' </summary>
    Private Shared Function DataReaderToClassSocieta(ByVal row As RecordsetRow) As BO.ParametriLiquidazioneIvaDiGruppo.SocietaControllata
        Dim val = New BO.ParametriLiquidazioneIvaDiGruppo.SocietaControllata With {
            .NomeDatabase = row.GetField("U_NomeDB").Value,
            .CodiceUtenteB1 = row.GetField("U_CodUtenteB1").Value,
            .PasswordB1 = row.GetField("U_PasswordB1").Value,
            .DataInizioAdesione = row.GetField("U_DataInizio").GetDateValue.Value,
            .DataFineAdesione = row.GetField("U_DataFine").GetDateValue.Value
        }
        Return val
    End Function

    ''' <summary>
    ''' Returns the single COUNT(*) value read from the first column of the first row.
    ''' </summary>
    Private Shared Function ContaRecordTestata() As Integer
        Dim sqlStatement As String = ""
        Try
            sqlStatement = "SELECT COUNT(*) FROM ""@BRABENEX_PALIIVAGR"""
            Return B1Helper.ExecuteQueryAsNetRecordset(sqlStatement).Rows(0).Fields(0).GetIntValue
        Catch ex As Exception
            Throw New LastSqlException($"Errore In {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function

    ''' <summary>
    ''' Sets only Code to KEY before adding, so the other header fields are left to the service's
    ''' own defaults.
    ''' </summary>
    Friend Shared Sub CreaRecordTestata()
        Dim oGeneralService As GeneralService
        Dim oGeneralData As GeneralData

        ' The service is looked up by the name "BRABENEX_PaLiIvaGr", not by the @-prefixed table
        ' name used in the queries.
        oGeneralService = DataContextBase.Company.GetCompanyService.GetGeneralService("BRABENEX_PaLiIvaGr")
        oGeneralData = oGeneralService.GetDataInterface(GeneralServiceDataInterfaces.gsGeneralData)
        oGeneralData.SetProperty("Code", KEY)
        oGeneralService.Add(oGeneralData)
    End Sub

End Class
