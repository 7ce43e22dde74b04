' Text with a default value and translations keyed by language code. Reads resolve through the
' system language held by Context, and writes add or replace one translation.
Namespace Core
    <Serializable()>
    Public Class CampoTraducibile
        Private _Traduzioni As Dictionary(Of String, String)

        Public Property ValoreStandard As String = ""

        Public Overridable Property Traduzioni As Dictionary(Of String, String)
            Get
                ' Created on first access, so the getter never returns Nothing.
                If _Traduzioni Is Nothing Then
                    _Traduzioni = New Dictionary(Of String, String)
                End If
                Return _Traduzioni
            End Get
            Set(value As Dictionary(Of String, String))
                _Traduzioni = value
            End Set
        End Property


        Public Function GetValore(codiceLingua As String, usaValoreStandardSeTraduzioneNonPresente As Boolean) As String
            ' For the system language the default wins even if a translation exists. A missing
            ' translation yields the default only when the flag is set, and otherwise an empty
            ' string.
            If codiceLingua = Context.CodiceLinguaSistema Then
                Return ValoreStandard
            ElseIf Traduzioni.ContainsKey(codiceLingua) Then
                Return Traduzioni(codiceLingua)
            Else
                If usaValoreStandardSeTraduzioneNonPresente Then
                    Return ValoreStandard
                End If
            End If
            Return String.Empty
        End Function

        Public Overrides Function ToString() As String
            Return ValoreStandard
        End Function

        Public Sub SetValore(codLingua As String, valore As String)
            If Traduzioni.ContainsKey(codLingua) Then
                Traduzioni(codLingua) = valore
            Else
                Traduzioni.Add(codLingua, valore)
            End If
        End Sub

    End Class
End Namespace
