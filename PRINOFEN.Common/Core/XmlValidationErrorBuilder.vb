' Gathers XML schema validation messages. ValidationEventHandler has the shape of the validation
' event delegate, so it can be hooked to validation, and each warning or error it receives is
' stored for reading through Errori.
Namespace Core
    Public Class XmlValidationErrorBuilder
        Private _Errori As List(Of ErroreValidazioneXml) = New List(Of ErroreValidazioneXml)
        Public ReadOnly Property Errori As List(Of ErroreValidazioneXml)
            Get
                Return _Errori
            End Get
        End Property

        Public Sub ValidationEventHandler(sender As Object, e As Schema.ValidationEventArgs)
            ' Only warnings and errors are kept, so the Select always sets a severity, mapping
            ' Error to Errore and Warning to Avviso.
            If e.Severity = Schema.XmlSeverityType.Warning OrElse e.Severity = Schema.XmlSeverityType.Error Then
                Dim err As New ErroreValidazioneXml()
                err.Riga = e.Exception.LineNumber
                err.Posizione = e.Exception.LinePosition
                err.Messaggio = e.Exception.Message
                Select Case e.Severity
                    Case Schema.XmlSeverityType.Error
                        err.Gravita = ErroreValidazioneXml.EnGravita.Errore
                    Case Schema.XmlSeverityType.Warning
                        err.Gravita = ErroreValidazioneXml.EnGravita.Avviso
                End Select

                _Errori.Add(err)
            End If
        End Sub
    End Class
End Namespace
