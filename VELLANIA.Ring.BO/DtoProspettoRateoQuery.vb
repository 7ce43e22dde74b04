' Collects filter criteria: a competence date, a date range, a filter on processed documents, an
' adjustment kind, a document type, an optional series and a currency code. The Includi methods
' turn TipoDocumento into one yes/no answer per document family, and None includes every family.
' Several enums have alias members that share a value with a main member, so no comparison can
' tell an alias apart from its main name.
Imports System.Xml.Serialization
Imports System

Public Class DtoProspettoRateoQuery

    Public DataCompetenza As DateTime
    Public DataDa As DateTime
    Public DataA As DateTime
    Public DocumentiElaborati As EnDocumentiElaborati = EnDocumentiElaborati.VisualizzaTutti
    Public TipoRettifica As EnTipoRettifica = EnTipoRettifica.Risconto
    Public IncludiDataCompetenzaNelFiltro As Boolean
    Public TipoDocumento As EnTipoDocumento = EnTipoDocumento.None
    Public IdSerie As Nullable(Of Integer)
    Public CodiceDivisa As String = ""
    Public TipoData As EnTipoData = EnTipoData.DataRegistrazione

#Region " Metodi "

    ''' <summary>
    ''' Or evaluates both comparisons, which does no harm here. Example: with TipoDocumento =
    ''' FatturaVendita this returns False and only IncludiFattureVendita returns True; with None,
    ''' all five methods return True.
    ''' </summary>
    Public Function IncludiFattureFornitore() As Boolean
        Return Me.TipoDocumento = EnTipoDocumento.None Or TipoDocumento = EnTipoDocumento.FatturaFornitore
    End Function


    Public Function IncludiNoteCreditoFornitore() As Boolean
        Return Me.TipoDocumento = EnTipoDocumento.None Or TipoDocumento = EnTipoDocumento.NotaCreditoFornitore
    End Function

    Public Function IncludiFattureVendita() As Boolean
        Return Me.TipoDocumento = EnTipoDocumento.None Or TipoDocumento = EnTipoDocumento.FatturaVendita
    End Function

    Public Function IncludiNoteCreditoVendita() As Boolean
        Return Me.TipoDocumento = EnTipoDocumento.None Or TipoDocumento = EnTipoDocumento.NotaCreditoVendita
    End Function

    Public Function IncludiPrimaNota() As Boolean
        Return Me.TipoDocumento = EnTipoDocumento.None Or TipoDocumento = EnTipoDocumento.PrimaNota
    End Function

#End Region

#Region " Enums "

    Public Enum EnDocumentiElaborati
        VisualizzaTutti = 0
        SoloNonElaborati = 1
        SoloElaborati = 2

        NonFiltrare = VisualizzaTutti
        Tutti = VisualizzaTutti
        EscludiDocumentiElaborati = SoloNonElaborati
        NonElaborati = SoloNonElaborati
        IncludiSoloDocumentiElaborati = SoloElaborati
        Elaborati = SoloElaborati
    End Enum

    Public Enum EnTipoData
        DataRegistrazione = 0
        DataDocumento = 1

        TipoData_DataRegistrazione = DataRegistrazione
        TipoData_DataDocumento = DataDocumento
    End Enum

    ''' <summary>
    ''' Each member other than None takes its value from SAPbobsCOM.BoObjectTypes, so a value casts
    ''' straight to that type; None and its alias [Nothing] are 0.
    ''' </summary>
    Public Enum EnTipoDocumento
        None = 0
        FatturaFornitore = SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
        NotaCreditoFornitore = SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
        FatturaVendita = SAPbobsCOM.BoObjectTypes.oInvoices
        NotaCreditoVendita = SAPbobsCOM.BoObjectTypes.oCreditNotes
        PrimaNota = SAPbobsCOM.BoObjectTypes.oJournalEntries

        [Nothing] = None
    End Enum

    ''' <summary>
    ''' With no explicit values, Rateo is 0 and Risconto is 1; the TipoRettifica field defaults to
    ''' Risconto.
    ''' </summary>
    Public Enum EnTipoRettifica
        Rateo
        Risconto

        TipoRettifica_RateoAttivo = Rateo
        TipoRettifica_RiscontoPassivo = Risconto
    End Enum

#End Region

End Class
