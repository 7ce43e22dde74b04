' Gives access to the VAT register definitions and decides which of them can be printed for a
' given year and period. GetStampabiliPerPeriodo filters the non-obsolete definitions through
' IsStampabile. IsDataAttivazioneModificabile looks at the progressivo records to lock the
' activation date after the first final print.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Public Class ServiziRegistroIvaDefinizione

    Public Shared Function GetAllNonObsoleti() As IList(Of RegistroIvaDefinizione)
        Return RegistroIvaDefinizioneDM.GetAllNonObsoleti()
    End Function


    ''' <summary>
    ''' Each non-obsolete definition is checked with IsStampabile and kept if it passes; the reason
    ''' for a rejection is discarded.
    ''' </summary>
    Public Shared Function GetStampabiliPerPeriodo(anno As Integer, periodo As PeriodoIva) As IList(Of RegistroIvaDefinizione)

        Dim result As New List(Of RegistroIvaDefinizione)

        Dim tuttiRegistri = GetAllNonObsoleti()
        For Each RI In tuttiRegistri
            Dim messaggioValidazione As String = ""
            If IsStampabile(RI, anno, periodo, messaggioValidazione) Then
                result.Add(RI)
            End If
        Next
        Return result

    End Function

    Public Shared Function GetByKey(codRegistro As String) As RegistroIvaDefinizione
        Return RegistroIvaDefinizioneDM.GetByKey(codRegistro)
    End Function

    Friend Shared Function IsStampabile(def As RegistroIvaDefinizione, anno As Integer, periodo As PeriodoIva, ByRef motivo As String) As Boolean

        motivo = ""

        ' This value is the first day of the period's start month in the given year. For example,
        ' a period starting in April 2024 gives 1 April 2024, and that date is compared with the
        ' activation date.
        Dim dataFinePeriodoInStampa = New Date(anno, periodo.MeseInizio, 1)

        If def.Obsoleto Then
            motivo = String.Format("Il registro {0} è obsoleto.", def.Descrizione)
            Return False
        End If

        ' A definition with no activation date can be printed for any period, unless it is
        ' obsolete.
        If def.DataAttivazione.HasValue Then

            If def.DataAttivazione.Value <= dataFinePeriodoInStampa Then
                Return True
            Else
                motivo = String.Format("Registro {0}: la data di attivazione ({1}) è successiva rispetto al periodo in stampa.", def.Descrizione, def.DataAttivazione.Value.ToShortDateString)
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' The activation date can change only while the register has no progressivo, that is, before
    ''' its first final print.
    ''' </summary>
    Public Shared Function IsDataAttivazioneModificabile(codiceRegistro As String) As Boolean

        Dim lastProgressivoDef = ServiziRegistroIvaProgressivo.GetLast(codiceRegistro)

        If TypeOf (lastProgressivoDef) Is RegistroIvaProgressivoSconosciuto Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
