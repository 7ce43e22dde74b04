' Validates and produces VAT register prints, and records the pages used by each final print so
' the next one continues the numbering. GetReportRegistro runs ValidaStampa, picks which document
' kinds to show, loads the report template and sets its data and parameters, and returns the
' starting page through its ByRef argument. StampaInPdf exports that report to PDF bytes. For a
' final print it then stores a progressivo record with the page range. The progressivo records are
' shared state: ValidaProgressivoStampa, GetPaginaIniziale, TuttiRegistriStampati and
' IsStampatoInDefinitivo all read them to decide order, numbering and completeness.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Common.Servizi
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Public Class ServiziRegistriIva

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, so messaggioValidazione holds
    ''' only that first reason; on success it stays empty.
    ''' </summary>
    Private Shared Function ValidaStampa(defReg As RegistroIvaDefinizione, anno As Integer, periodo As PeriodoIva, definitivo As Boolean, tipoData As EnumTipoDataIVA, ByRef messaggioValidazione As String) As Boolean

        messaggioValidazione = ""

        If TypeOf defReg Is RegistroIvaDefinizioneSconosciuto Then
            messaggioValidazione = "Definizione registro non trovata."
            Return False
        End If

        If definitivo AndAlso tipoData = EnumTipoDataIVA.DATA_ALLOCAZIONE_IVA Then
            messaggioValidazione = "Non è possibile effettuare una stampa definitiva per data di allocazione IVA."
            Return False
        End If

        ' Periods of type FE are rejected for any print, final or provisional.
        If periodo.TipoPeriodo = EnumModalitaIVA.FE Then
            messaggioValidazione = "Non è possibile effettuare una stampa annuale di un registro IVA."
            Return False
        End If

        If Not ServiziStampeFiscali.ValidaTipoPeriodoConTipoPeriodoParametrizzazione(periodo, messaggioValidazione) Then
            Return False
        End If

        If Not ServiziRegistroIvaDefinizione.IsStampabile(defReg, anno, periodo, messaggioValidazione) Then
            Return False
        End If

        ' The sequence check runs last and only acts on final prints; provisional prints pass it
        ' unchanged.
        If Not ValidaProgressivoStampa(defReg, periodo.CodPeriodo, anno, definitivo, messaggioValidazione) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Provisional prints always pass. For a final print with no earlier progressivo, the period
    ''' must be the first one allowed: the activation month and year if an activation date is set,
    ''' otherwise the start year and period from the parameters. When an earlier progressivo exists,
    ''' the requested period must come strictly after it and directly follow it.
    ''' </summary>
    Public Shared Function ValidaProgressivoStampa(defReg As RegistroIvaDefinizione, codicePeriodoInStampa As String, annoInStampa As Integer, definitivo As Boolean, ByRef messaggioValidazione As String) As Boolean

        If definitivo Then

            Dim descrizioneRegistro = defReg.Descrizione

            Dim progressivo = ServiziRegistroIvaProgressivo.GetLast(defReg.Codice)

            If TypeOf (progressivo) Is RegistroIvaProgressivoSconosciuto Then

                ' Only the year and the start month of the period are compared with the activation
                ' date. For example, an activation date in April 2024 accepts only a 2024 period
                ' that starts in April.
                If defReg.DataAttivazione.HasValue Then
                    Dim dataAttivazione = defReg.DataAttivazione.Value
                    Dim periodo = ServiziStampeFiscali.GetPeriodo(codicePeriodoInStampa)

                    If (annoInStampa <> dataAttivazione.Year OrElse periodo.MeseInizio <> dataAttivazione.Month) Then
                        messaggioValidazione = descrizioneRegistro + ": il periodo in stampa deve coincidere con la data di attivazione del registro."
                        Return False
                    End If

                ElseIf (annoInStampa <> Context.RingParams.StampeFiscali.AnnoInizio OrElse codicePeriodoInStampa <> Context.RingParams.StampeFiscali.PeriodoInizio) Then
                    messaggioValidazione = descrizioneRegistro + ": il periodo d'inizio impostato nei parametri non coincide col periodo in stampa."
                    Return False
                End If

            Else

                ' Blocks reprinting the last period or any earlier one. IsPeriodiSequenziali then
                ' blocks gaps, so periods must be printed one after another.
                If ServiziStampeFiscali.IsMinoreUguale(codicePeriodoInStampa, annoInStampa, progressivo.Periodo, progressivo.Anno) Then
                    messaggioValidazione = descrizioneRegistro + ": il periodo selezionato è già stato stampato o è precedente all'ultimo periodo stampato."
                    Return False
                End If

                If Not ServiziStampeFiscali.IsPeriodiSequenziali(progressivo.Periodo, progressivo.Anno, codicePeriodoInStampa, annoInStampa) Then
                    messaggioValidazione = descrizioneRegistro + ": non sono stati stampati i periodi precedenti."
                    Return False
                End If

            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Throws ValidationException with the first failing reason before any report is built, so an
    ''' invalid request never loads a template.
    ''' </summary>
    Public Shared Function GetReportRegistro(r As RegistroIvaDefinizione, adminInfo As SAPbobsCOM.AdminInfo, anno As Integer, periodo As PeriodoIva, definitivo As Boolean, tipoData As EnumTipoDataIVA, ByRef paginaIniziale As Integer) As ReportDocument

        Dim messaggio As String = ""
        If Not ValidaStampa(r, anno, periodo, definitivo, tipoData, messaggio) Then
            Throw New ValidationException(messaggio)
        End If

        ' nome del report
        Dim reportDoc As ReportDocument
        ' The D or P flag goes to the ProvDef parameter so the report can mark the print as final
        ' or provisional.
        Dim provDef As String = If(definitivo, "D", "P")

        ' IND_STAMPA_ACQ_DIFFERITI shows only deferred purchases. The two "complete" types show
        ' both normal and deferred documents. Every other type shows only normal documents.
        Dim showNormali, showAcquistiDifferiti As Boolean
        Select Case r.Tipo
            Case RegistroIvaDefinizione.EnumTipo.IND_STAMPA_ACQ_DIFFERITI
                showNormali = False
                showAcquistiDifferiti = True
            Case RegistroIvaDefinizione.EnumTipo.IND_STAMPA_VEN_COMPLETI, RegistroIvaDefinizione.EnumTipo.IND_STAMPA_COR_VEN_COMPLETI
                showNormali = True
                showAcquistiDifferiti = True
            Case Else
                showNormali = True
                showAcquistiDifferiti = False
        End Select

        ' A configured path replaces the built-in rptRegistroIVA template. That file is loaded
        ' with the database connection settings and the company's server and database.
        Dim pathReportLocale As String = Context.RingParams.RegistriIVA.Report

        If String.IsNullOrWhiteSpace(pathReportLocale) Then
            reportDoc = New rptRegistroIVA
        Else

            reportDoc = ServiziCrystalReport.LoadReportFromFile(pathReportLocale, Context.RingParams.ConnessioneDb, Context.Company.Server, Context.Company.CompanyDB)

        End If

        ' Both range limits come from the period code and the year. The same range selects the
        ' dataset rows and gives the year shown in the heading.
        Dim daData As Date = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo.CodPeriodo, anno)
        Dim finoAData As Date = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo.CodPeriodo, anno)

        reportDoc.SetDataSource(RegistroIvaDM.GetDataSetRegistroIva(r, showNormali, showAcquistiDifferiti, daData, finoAData, tipoData))

        reportDoc.SetParameterValue("CompanyName", adminInfo.CompanyName)
        reportDoc.SetParameterValue("CompanyAddress", adminInfo.Address)
        reportDoc.SetParameterValue("PartitaIVA", adminInfo.FederalTaxID)
        reportDoc.SetParameterValue("CodiceFiscale", adminInfo.FederalTaxID2)

        reportDoc.SetParameterValue("Anno", daData.ToString("yyyy"))
        reportDoc.SetParameterValue("NomePeriodo", periodo.DesPeriodo)
        reportDoc.SetParameterValue("ProvDef", provDef)
        reportDoc.SetParameterValue("Titolo", r.Descrizione)

        ' Provisional prints append the date basis to the register's extra text, with " - " only
        ' when text already exists. For example, an empty text becomes "Basato su " followed by
        ' the basis description.
        Dim testoAggiuntivo As String = r.TestoAggiuntivoStampa
        If Not definitivo Then
            If Not String.IsNullOrEmpty(testoAggiuntivo) Then
                testoAggiuntivo += " - "
            End If
            testoAggiuntivo += "Basato su " + tipoData.GetDescrizione()
        End If

        reportDoc.SetParameterValue("TestoAggiuntivo", testoAggiuntivo)

        ' The two summary labels are set for the two complete types and left empty for every other
        ' type.
        Select Case r.Tipo
            Case RegistroIvaDefinizione.EnumTipo.IND_STAMPA_VEN_COMPLETI
                reportDoc.SetParameterValue("lblRiepilogoStd", "Vendite")
                reportDoc.SetParameterValue("lblRiepilogoIsAcq", "Vendite reverse charge")
            Case RegistroIvaDefinizione.EnumTipo.IND_STAMPA_COR_VEN_COMPLETI
                reportDoc.SetParameterValue("lblRiepilogoStd", "Acquisti")
                reportDoc.SetParameterValue("lblRiepilogoIsAcq", "Vendite")
            Case Else
                reportDoc.SetParameterValue("lblRiepilogoStd", "")
                reportDoc.SetParameterValue("lblRiepilogoIsAcq", "")
        End Select

        'Se ho la data da cui devo partire me la devo calcolare in base ai progressivi, 
        'se non modificabile lo posso prendere direttamente dal report
        paginaIniziale = GetPaginaIniziale(definitivo, r, daData)
        reportDoc.SetParameterValue("PaginaIniziale", paginaIniziale)

        Return reportDoc

    End Function

    ''' <summary>
    ''' The final page is derived from the start page and the page count. For example, start 43 with
    ''' 10 pages gives final page 52.
    ''' </summary>
    Public Shared Sub CreaProgressivoDefinitivo(codRegistro As String, periodo As String, anno As Integer, paginaIniziale As Integer, totalePagine As Integer)

        Dim progressivoDefinitivo As New RegistroIvaProgressivo
        progressivoDefinitivo.CodiceRegistroIva = codRegistro
        progressivoDefinitivo.Periodo = periodo
        progressivoDefinitivo.Anno = anno
        progressivoDefinitivo.PaginaIniziale = paginaIniziale
        progressivoDefinitivo.PaginaFinale = totalePagine + paginaIniziale - 1
        ServiziRegistroIvaProgressivo.Crea(progressivoDefinitivo)

    End Sub

    ''' <summary>
    ''' Provisional prints always start at page 1. Final prints whose range starts in January
    ''' restart at 1. Other final prints continue from the last progressivo's final page plus one,
    ''' or from the register's UltimaPaginaPrecedente plus one when none exists. For example, a last
    ''' final page of 42 gives 43.
    ''' </summary>
    Public Shared Function GetPaginaIniziale(definitivo As Boolean, defReg As RegistroIvaDefinizione, daData As DateTime) As Integer

        If definitivo Then
            If daData.Month = 1 Then
                Return 1
            Else
                Dim lastProgressivoDef = ServiziRegistroIvaProgressivo.GetLast(defReg.Codice)

                If TypeOf (lastProgressivoDef) Is RegistroIvaProgressivoSconosciuto Then
                    Return defReg.UltimaPaginaPrecedente + 1
                Else
                    Return lastProgressivoDef.PaginaFinale + 1
                End If
            End If

        Else
            'la modalià provvisoria prevede la stampa per tutto l'anno
            Return 1
        End If

    End Function

    ''' <summary>
    ''' An FE period is first replaced by the previous period. The result is True only when every
    ''' register printable for that period has a progressivo for the same year and period, so an
    ''' empty register list gives True.
    ''' </summary>
    Public Shared Function TuttiRegistriStampati(anno As Integer, periodo As String, meseInizioPeriodoContabile As Integer) As Boolean

        If ServiziStampeFiscali.GetPeriodo(periodo).TipoPeriodo = EnumModalitaIVA.FE Then
            periodo = ServiziStampeFiscali.GetPeriodoPrecedente(periodo, anno, meseInizioPeriodoContabile)
        End If

        Dim registrii = ServiziRegistroIvaDefinizione.GetStampabiliPerPeriodo(anno, ServiziStampeFiscali.GetPeriodo(periodo))
        ' Matching is done by register code, so each register is checked on its own even when
        ' several registers share the same period.
        Dim registriStampati = ServiziRegistroIvaProgressivo.GetByPeriodo(anno, periodo).Select(Function(p) p.CodiceRegistroIva)
        If registrii.Where(Function(RI) Not registriStampati.Contains(RI.Codice)).Any Then 'in questo modo se ci sono 2 registri con lo stesso periodo
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' A register counts as printed in final form as soon as any progressivo exists for its code.
    ''' </summary>
    Public Shared Function IsStampatoInDefinitivo(codiceRegistro As String) As Boolean

        Dim lastProgressivoDef = ServiziRegistroIvaProgressivo.GetLast(codiceRegistro)

        If TypeOf (lastProgressivoDef) Is RegistroIvaProgressivoSconosciuto Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the PDF bytes of the register print. For a final print it also records the
    ''' progressivo after the export succeeds.
    ''' </summary>
    Public Shared Function StampaInPdf(defRegistro As RegistroIvaDefinizione, adminInfo As SAPbobsCOM.AdminInfo, anno As Integer, periodo As PeriodoIva, definitivo As Boolean, tipoData As EnumTipoDataIVA) As Byte()

        Dim paginaIniziale As Integer
        Dim totalePagine As Integer

        Dim streamDiStampa As IO.Stream

        ' The export and the page count must both be taken inside this Using block, before the
        ' report document is disposed. GetReportRegistro fills paginaIniziale here through its
        ' ByRef argument.
        Using reportDoc = GetReportRegistro(defRegistro, adminInfo, anno, periodo, definitivo, tipoData, paginaIniziale)
            streamDiStampa = reportDoc.ExportToStream(ExportFormatType.PortableDocFormat)
            totalePagine = VELLANIA.Common.Servizi.ServiziCrystalReport.GetLastPageNumber(reportDoc)
        End Using

        Dim pdfBytes As Byte()

        Using streamDiStampa
            Using memoryStream As New MemoryStream()
                streamDiStampa.CopyTo(memoryStream)
                pdfBytes = memoryStream.ToArray()
            End Using
        End Using

        ' The progressivo is written only after a successful export. An exception during
        ' validation or export therefore leaves no record and does not move the numbering.
        If definitivo Then
            CreaProgressivoDefinitivo(defRegistro.Codice, periodo.CodPeriodo, anno, paginaIniziale, totalePagine)
        End If

        Return pdfBytes

    End Function

End Class
