''' <summary>
''' Holds a fixed, shared table of VAT periods (twelve months, four quarters and the whole year),
''' each with a code, a mode and a start and end month, and answers calendar questions about it.
''' Lookups by code or by month feed the date helpers, which turn a period code and a year into its
''' first or last day. The comparison, sequence and previous-period methods build on those dates.
''' Other helpers list declaration years from the accounting period categories, check whether a
''' period opens the financial year, choose the date types offered for the client version, and
''' validate a period against the configured VAT mode.
''' </summary>
Public Class ServiziStampeFiscali

    Public Const MESE_INIZIO_DICHIARAZIONE_IVA As Integer = 1
    ''' <summary>
    ''' Filled by the shared constructor and only read afterwards; every lookup below assumes each
    ''' code appears once and that months run from 1 to 12.
    ''' </summary>
    Private Shared ElencoPeriodi As New List(Of BO.PeriodoIva)

    Shared Sub New()
        LoadPeriodi()
    End Sub

    Private Shared Sub LoadPeriodi()
        ' Clearing first stops a repeated call from duplicating entries, which would double the
        ' results of GetPeriodi.
        ElencoPeriodi.Clear()
        ElencoPeriodi.Add(New BO.PeriodoIva("M01", "Gennaio", BO.EnumModalitaIVA.Mensile, 1, 1))
        ElencoPeriodi.Add(New BO.PeriodoIva("M02", "Febbraio", BO.EnumModalitaIVA.Mensile, 2, 2))
        ElencoPeriodi.Add(New BO.PeriodoIva("M03", "Marzo", BO.EnumModalitaIVA.Mensile, 3, 3))
        ElencoPeriodi.Add(New BO.PeriodoIva("M04", "Aprile", BO.EnumModalitaIVA.Mensile, 4, 4))
        ElencoPeriodi.Add(New BO.PeriodoIva("M05", "Maggio", BO.EnumModalitaIVA.Mensile, 5, 5))
        ElencoPeriodi.Add(New BO.PeriodoIva("M06", "Giugno", BO.EnumModalitaIVA.Mensile, 6, 6))
        ElencoPeriodi.Add(New BO.PeriodoIva("M07", "Luglio", BO.EnumModalitaIVA.Mensile, 7, 7))
        ElencoPeriodi.Add(New BO.PeriodoIva("M08", "Agosto", BO.EnumModalitaIVA.Mensile, 8, 8))
        ElencoPeriodi.Add(New BO.PeriodoIva("M09", "Settembre", BO.EnumModalitaIVA.Mensile, 9, 9))
        ElencoPeriodi.Add(New BO.PeriodoIva("M10", "Ottobre", BO.EnumModalitaIVA.Mensile, 10, 10))
        ElencoPeriodi.Add(New BO.PeriodoIva("M11", "Novembre", BO.EnumModalitaIVA.Mensile, 11, 11))
        ElencoPeriodi.Add(New BO.PeriodoIva("M12", "Dicembre", BO.EnumModalitaIVA.Mensile, 12, 12))
        ' Quarters carry start and end months three apart, e.g. T02 spans April (4) to June (6);
        ' the date helpers read these two numbers.
        ElencoPeriodi.Add(New BO.PeriodoIva("T01", "1° Trimestre", BO.EnumModalitaIVA.Trimestrale, 1, 3))
        ElencoPeriodi.Add(New BO.PeriodoIva("T02", "2° Trimestre", BO.EnumModalitaIVA.Trimestrale, 4, 6))
        ElencoPeriodi.Add(New BO.PeriodoIva("T03", "3° Trimestre", BO.EnumModalitaIVA.Trimestrale, 7, 9))
        ElencoPeriodi.Add(New BO.PeriodoIva("T04", "4° Trimestre", BO.EnumModalitaIVA.Trimestrale, 10, 12))
        ' The year entry spans 1 to 12, so its start date is 1 January and its end date is 31
        ' December.
        ElencoPeriodi.Add(New BO.PeriodoIva("AAA", "Anno", BO.EnumModalitaIVA.Annuale, 1, 12))
    End Sub

    Public Shared Function GetPeriodi(ParamArray modalita() As BO.EnumModalitaIVA) As IEnumerable(Of BO.PeriodoIva)
        ' Filters the shared list lazily by mode; calling it with no arguments yields an empty
        ' sequence, and passing Mensile and Trimestrale yields sixteen entries.
        Return ElencoPeriodi.Where(Function(Lst) modalita.Contains(Lst.TipoPeriodo))
    End Function

    Public Shared Function GetPeriodo(codPeriodo As String) As BO.PeriodoIva
        ' First() throws InvalidOperationException when no entry has the code, so every helper
        ' below raises that exception for an unknown code.
        Return ElencoPeriodi.Where(Function(Lst) Lst.CodPeriodo = codPeriodo).First()
    End Function

    Public Shared Function GetPeriodoByMese(mese As Integer) As BO.PeriodoIva
        ' Only monthly entries are searched, so a month outside 1 to 12 makes First() throw; e.g.
        ' mese 3 gives M03.
        Return GetPeriodi(BO.EnumModalitaIVA.Mensile).Where(Function(Periodo) Periodo.MeseInizio = mese).Select(Function(Periodo) Periodo).First()
    End Function


    Public Shared Function GetDataInizialePeriodoByAnno(periodo As String, anno As Integer) As Date
        Dim p As BO.PeriodoIva = GetPeriodo(periodo)
        ' Always the first day of the start month, e.g. T03 with 2024 gives 01/07/2024.
        Return New Date(anno, p.MeseInizio, 1)
    End Function
    Public Shared Function GetDataFinalePeriodoByAnno(periodo As String, anno As Integer) As Date
        Dim p As BO.PeriodoIva = GetPeriodo(periodo)
        ' DaysInMonth handles leap years: M02 with 2024 gives 29/02/2024, and T01 with 2023 gives
        ' 31/03/2023.
        Return New Date(anno, p.MeseFine, Date.DaysInMonth(anno, p.MeseFine))
    End Function


    Public Shared Function IsMinoreUguale(periodo1 As String, anno1 As Integer, periodo2 As String, anno2 As Integer) As Boolean
        Dim data1 As Date
        Dim data2 As Date

        ' A year is compared by its last day and other periods by their first; e.g. AAA 2023
        ' (31/12/2023) is not less than or equal to M12 2023 (01/12/2023), while M12 2023 does
        ' come before AAA 2023.
        If GetPeriodo(periodo1).TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            data1 = GetDataFinalePeriodoByAnno(periodo1, anno1)
        Else
            data1 = GetDataInizialePeriodoByAnno(periodo1, anno1)
        End If

        If GetPeriodo(periodo2).TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            data2 = GetDataFinalePeriodoByAnno(periodo2, anno2)
        Else
            data2 = GetDataInizialePeriodoByAnno(periodo2, anno2)
        End If

        Return data1 <= data2
    End Function

    Public Shared Function IsPeriodiSequenziali(periodo1 As String, anno1 As Integer, periodo2 As String, anno2 As Integer) As Boolean
        Dim data1 As Date
        Dim data2 As Date
        Dim p1 As BO.PeriodoIva = GetPeriodo(periodo1)
        ' A year as first period is placed at its last day, so the period that follows it starts
        ' one month later.
        If p1.TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            data1 = GetDataFinalePeriodoByAnno(periodo1, anno1)
        Else
            data1 = GetDataInizialePeriodoByAnno(periodo1, anno1)
        End If
        Dim p2 As BO.PeriodoIva = GetPeriodo(periodo2)
        If p2.TipoPeriodo = BO.EnumModalitaIVA.Annuale AndAlso p1.TipoPeriodo <> BO.EnumModalitaIVA.Annuale Then
            ' A year as second period after a non-yearly one counts from the day after it ends,
            ' for example AAA 2023 gives 01/01/2024.
            data2 = GetDataFinalePeriodoByAnno(periodo2, anno2).AddDays(1)
        Else
            ' Otherwise the second period is taken from its first day, even when both periods are
            ' years; e.g. AAA 2023 then AAA 2024 gives 31/12/2023 and 01/01/2024.
            data2 = GetDataInizialePeriodoByAnno(periodo2, anno2)
        End If
        Return _IsPeriodiSequenziali(data1, data2, p1, p2)
    End Function
    Private Shared Function _IsPeriodiSequenziali(data1 As Date, data2 As Date, p1 As BO.PeriodoIva, p2 As BO.PeriodoIva) As Boolean
        ' A second period on or before the first is never sequential.
        If data2 <= data1 Then Return False
        ' Whole-month distance between the two dates, ignoring days; e.g. 01/10/2023 to 01/01/2024
        ' gives 12*1 + 1 - 10 = 3.
        Dim m As Integer = 12 * (data2.Year - data1.Year) + data2.Month - data1.Month
        If p1.TipoPeriodo = BO.EnumModalitaIVA.Trimestrale Then
            ' When the first period is a quarter, the gap is turned into quarters and must be
            ' whole: T04 2023 to T01 2024 is 3 months, which is one quarter, while T01 2024 to M05
            ' 2024 is 4 months and fails here.
            If m Mod 3 <> 0 Then Return False
            m = m \ 3
        End If
        If p1.TipoPeriodo = BO.EnumModalitaIVA.Annuale Or p2.TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            'Se un periodo è un anno non dovrebbero esserci altri periodi intermedi tra di essi
            '29/02/2016 successivo a 01/01/2016 è due mesi dopo e un'anno è 12 mesi
            Return m <= 1
        Else
            ' Between months, or from a month to a quarter, the gap must be exactly one step: M03
            ' to M04 of the same year gives 1.
            Return (m = 1)
        End If
    End Function

    Public Shared Function GetPeriodoPrecedente(periodo As String, anno As Integer, meseInizioPeriodoContabile As Integer) As String
        Dim data1 As Date
        Dim tipoPeriodo As BO.EnumModalitaIVA
        Dim p1 As BO.PeriodoIva = GetPeriodo(periodo)
        ' A year has no single predecessor in the table, so the configured liquidation mode
        ' decides whether a month or a quarter is returned, counting back from the first month of
        ' the accounting period in that year.
        If p1.TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            'Qua non sappiamo se la LIQ è trimestrale o mesile, dobbiamo prelevare i parametri....
            Dim p As BO.Parametri = DAL.ParametriDM.CaricaParametri()
            tipoPeriodo = p.LiquidazioneIVA.Modalita
            data1 = New Date(anno, meseInizioPeriodoContabile, 1)
        Else
            tipoPeriodo = p1.TipoPeriodo
            data1 = GetDataInizialePeriodoByAnno(periodo, anno)
            ' The first period of the accounting year has no predecessor, so it raises
            ' ApplicationException instead of moving into the previous year.
            If data1.Month = meseInizioPeriodoContabile Then
                Throw New ApplicationException("Non esiste periodo precedente a quello indicato")
            End If
        End If

        ' Stepping back one month lands on the end month of the wanted period; e.g. T02 2024
        ' starts on 01/04/2024, which becomes 01/03/2024, and the quarterly entry ending in March
        ' is T01. For AAA with start month 1 and monthly mode it lands on December, giving M12.
        data1 = data1.AddMonths(-1)

        ' Only the code is returned, without its year; FirstOrDefault yields Nothing when no entry
        ' of that mode ends in that month.
        Return ElencoPeriodi.Where(Function(e) e.MeseFine = data1.Month And e.TipoPeriodo = tipoPeriodo).Select(Function(e) e.CodPeriodo).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Ritorna la lista degli anni presenti nella categorie periodi
    ''' </summary>
    Public Shared Function GetAnniDichiarazione() As IList(Of Integer)
        Dim lstB1PeriodCategory As IList(Of Common.BO.PeriodCategory) = Common.DAL.PeriodsCategoryDM.GetAll()
        Dim AnnoMin As Integer
        Dim AnnoMax As Integer
        Dim lstAnni As New List(Of Integer)
        ' With no period categories the list stays empty.
        If (lstB1PeriodCategory.Any()) Then
            AnnoMin = lstB1PeriodCategory.Min(Function(p) p.FromPostingDate.Year)
            AnnoMax = lstB1PeriodCategory.Max(Function(p) p.ToPostingDate.Year)
            ' When the lowest posting-date year is 1899 it is dropped and only the categories'
            ' Year values count; otherwise the smaller of the two is kept. The maximum below
            ' follows the same rule.
            If (AnnoMin = 1899) Then
                AnnoMin = lstB1PeriodCategory.Min(Function(p) p.Year)
            Else
                AnnoMin = Math.Min(AnnoMin, lstB1PeriodCategory.Min(Function(p) p.Year))
            End If
            If (AnnoMax = 1899) Then
                AnnoMax = lstB1PeriodCategory.Max(Function(p) p.Year)
            Else
                AnnoMax = Math.Max(AnnoMax, lstB1PeriodCategory.Max(Function(p) p.Year))
            End If
            ' Years are listed newest first with both ends included; e.g. bounds 2021 and 2024
            ' give 2024, 2023, 2022, 2021.
            For i As Integer = AnnoMax To AnnoMin Step -1
                lstAnni.Add(i)
            Next

        End If

        Return lstAnni

    End Function

    Public Shared Function PeriodoIsInizioEsercizio(periodo As String, anno As Integer) As Boolean
        Dim service As SAPbobsCOM.CompanyService
        Dim dataInizio As Date
        Dim param As SAPbobsCOM.PeriodCategoryParamsCollection
        Dim p As SAPbobsCOM.PeriodCategory

        ' Reads the period categories through the SAPbobsCOM company service of the current
        ' company.
        service = Context.Company.GetCompanyService()
        dataInizio = GetDataInizialePeriodoByAnno(periodo, anno)
        p = service.GetDataInterface(SAPbobsCOM.CompanyServiceDataInterfaces.csdiPeriodCategory)
        param = service.GetPeriods()

        For i = 0 To param.Count - 1
            p = service.GetPeriod(param.Item(i))
            ' The first category whose range holds the period's first day decides the result, with
            ' the end date excluded: it is True only when that category's financial year begins in
            ' the same month. If no category matches, the result is False.
            If dataInizio >= p.FromPostingDate And dataInizio < p.ToPostingDate Then
                If p.BeginningofFinancialYear.Month = dataInizio.Month Then Return True
                Return False
            End If
        Next
        Return False
    End Function


    Public Shared Function GetTipiData() As IEnumerable(Of BO.EnumTipoDataIVA)
        Dim lst As New List(Of BO.EnumTipoDataIVA)
        lst.Add(BO.EnumTipoDataIVA.DataRegistrazione)
        ' The registration date is always offered, and the allocation date only when
        ' SupportaDataAllocazioneIVA is true.
        If SupportaDataAllocazioneIVA() Then lst.Add(BO.EnumTipoDataIVA.DataAllocazioneIVA)
        Return lst
    End Function

    Public Shared Function SupportaDataAllocazioneIVA() As Boolean
        ' Compares the client application version number from the shared parameters with a fixed
        ' threshold.
        Return Common.Context.B1Params.B1AppVersion >= 930200
    End Function

    Public Shared Function GetPrimoPeriodo(modalitaIVA As BO.EnumModalitaIVA) As BO.PeriodoIva
        Dim periodi As IEnumerable(Of BO.PeriodoIva)
        periodi = GetPeriodi(modalitaIVA)
        ' The entry with the smallest start month wins, e.g. Trimestrale gives T01 and Annuale
        ' gives AAA; First() throws if the mode has no entries.
        Return (periodi.OrderBy(Function(p) p.MeseInizio).First())
    End Function

    ''' <summary>
    ''' A period must be of the VAT mode the settings give (monthly or quarterly); the year is always
    ''' allowed. On failure messaggioValidazione says why.
    ''' </summary>
    Public Shared Function ValidaTipoPeriodoConTipoPeriodoParametrizzazione(periodo As BO.PeriodoIva, ByRef messaggioValidazione As String) As Boolean
        Dim modalita As BO.EnumModalitaIVA = Context.RingParams.LiquidazioneIVA.Modalita
        ' The mode comes from the shared ring parameters, whereas GetPeriodoPrecedente loads the
        ' parameters itself.
        If periodo.TipoPeriodo = BO.EnumModalitaIVA.Annuale OrElse periodo.TipoPeriodo = modalita Then Return True
        ' messaggioValidazione is written only here, so on success the caller's value is left
        ' unchanged.
        messaggioValidazione = String.Format("Il periodo {0} non corrisponde alla modalità IVA impostata nella parametrizzazione ({1}).", periodo.DesPeriodo, modalita)
        Return False
    End Function

    ''' <summary>
    ''' Test di debug
    ''' </summary>
    Public Shared Sub Test()

    End Sub


End Class
