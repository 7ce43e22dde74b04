Namespace Servizi

    Public MustInherit Class ServiziLinguaBase

        ''' <summary>
        ''' Set by Valida, and holds the message of the first failed check.
        ''' </summary>
        Protected _MessaggioValidazione As String

#Region "Getters"

        Public MustOverride Function GetAll() As IList(Of Core.Lingua)

        Public MustOverride Function GetByKey(codice As String) As Core.Lingua

        Public Function Valida(e As Core.Lingua) As Boolean

            _MessaggioValidazione = ""

            ' The code is checked before the description, so only the first missing one is
            ' reported.
            If String.IsNullOrWhiteSpace(e.Codice) Then
                _MessaggioValidazione = "Inserire il codice lingua."
                Return False
            End If

            If String.IsNullOrWhiteSpace(e.Descrizione) Then
                _MessaggioValidazione = "Inserire la descrizione della lingua."
                Return False
            End If

            Return True

        End Function

#End Region

        Public ReadOnly Property MessaggioValidazione As String
            Get
                Return _MessaggioValidazione
            End Get
        End Property

        ''' <summary>
        ''' Ritorna un elenco con i codici delle lingue riconosciute in Italia, rappresentati come da standard ISO 639_3
        ''' <para>
        ''' Ex: USA -> ENG, GERMANIA -> DEU, ITALIA -> ITA, FRANCIA -> FRA
        ''' </para>
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCodiciIso639_3() As IList(Of String)
            ' A new list is built on each call, so callers may change it. The codes are in upper
            ' case.
            Return New List(Of String) From {"DEU", "ENG", "FRA", "HUN", "ITA", "NLD", "NOR", "POL", "POR", "RUS", "SPA"}
        End Function

        ''' <summary>
        ''' Protected so that only subclasses can create instances.
        ''' </summary>
        Protected Sub New()

        End Sub

    End Class


End Namespace
