' Abstract base for services that manage note templates tied to an object type TOggetto.
' Subclasses supply creation, update, deletion and lookup, while Valida holds the shared checks
' and leaves the reason for a rejection in MessaggioValidazione.
Namespace Servizi.Note

    ''' <summary>
    ''' Gestione note modello.
    ''' </summary>
    ''' <typeparam name="TOggetto"></typeparam>
    Public MustInherit Class ServiziModelloNotaBase(Of TOggetto As Structure)

#Region "Membri"

        ''' <summary>
        ''' Written by Valida and read through MessaggioValidazione; it reflects only the most
        ''' recent validation.
        ''' </summary>
        Protected _MessaggioValidazione As String

#End Region

#Region "Costruttore"

        Protected Sub New()
        End Sub

#End Region

#Region "Proprieta"

        Public ReadOnly Property MessaggioValidazione As String
            Get
                Return _MessaggioValidazione
            End Get
        End Property

#End Region

#Region "Metodi Pubblici"

        Public MustOverride Sub Crea(e As Core.Note.ModelloNota(Of TOggetto))

        Public MustOverride Sub Aggiorna(e As Core.Note.ModelloNota(Of TOggetto))

        Public MustOverride Sub Elimina(e As Core.Note.ModelloNota(Of TOggetto))

        Public MustOverride Function GetAll() As IList(Of Core.Note.ModelloNota(Of TOggetto))

        Public MustOverride Function GetByTipoOggetto(tipo As TOggetto) As IList(Of Core.Note.ModelloNota(Of TOggetto))

        Public MustOverride Function GetByTastoSceltaRapida(tipo As TOggetto, tastoSceltaRapida As String) As IList(Of Core.Note.ModelloNota(Of TOggetto))

        Public MustOverride Function GetTipiOggetto() As TOggetto()

        Public Overridable Function Valida(e As Core.Note.ModelloNota(Of TOggetto)) As Boolean
            ' Cleared first so a successful check never reports the message of an earlier failure.
            _MessaggioValidazione = ""
            If String.IsNullOrWhiteSpace(e.Testo.ValoreStandard) Then
                _MessaggioValidazione = "Inserire il testo della nota."
                Return False
            ElseIf (Not String.IsNullOrWhiteSpace(e.TastoSceltaRapida) AndAlso Not IsNumeric(e.TastoSceltaRapida)) Then
                _MessaggioValidazione = "Tasto scelta rapida accetta solo valori numerici."
                Return False
            End If

            Return True
        End Function

#End Region


#Region "Metodi Protetti"

        Protected Function ValidaEsiste(e As Core.Note.ModelloNota(Of TOggetto)) As Boolean
            Return True
        End Function

#End Region

    End Class

End Namespace
