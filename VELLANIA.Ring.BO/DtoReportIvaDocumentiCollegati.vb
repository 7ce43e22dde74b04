''' <summary>
''' A row of the VAT report with the documents linked to it. The first fields come as the report
''' shows them; the DocumentoCollegato fields describe one linked document.
''' </summary>
Public Class DtoReportIvaDocumentiCollegati
    Public Property TipoOggetto As String = ""
    Public Property IdOggetto As Integer
    Public Property DataRegistrazione As String = ""
    Public Property TipoNumeroDocumento As String = ""
    Public Property RiferimentoDocumento As String = ""
    Public Property DataDocumento As String = ""
    Public Property RagioneSociale As String = ""
    Public Property CodiceDivisa As String = ""
    Public Property Imponibile As Decimal
    Public Property Imposta As Decimal
    Public Property AliquotaIVA As Decimal
    Public Property DescrizioneImpostaIva As String = ""
    Public Property DocumentoCollegatoTipoOggetto As String = ""
    Public Property DocumentoCollegatoIdOggetto As Integer
    Public Property DocumentoCollegatoTipoNumero As String = ""
    Public Property DocumentoCollegatoData As Date
    Public Property DocumentoCollegatoRagioneSociale As String = ""
End Class
