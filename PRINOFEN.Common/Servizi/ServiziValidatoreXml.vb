' Validates an XML file against one or more XSD files plus the embedded XML digital signature core
' schema and returns every warning and error found. ValidaXml resets _Errori and checks the paths
' through Valida, throwing an ApplicationException with its message when they are bad. It then
' reads the whole document with a validating XmlReader. ReaderSettingsValidationEventHandler turns
' each validation event into an ErroreValidazioneXml appended to _Errori, instance state shared by
' both methods during one call.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports PRINOFEN.Common.Core

Namespace Servizi
    Public Class ServiziValidatoreXml

#Region "Membri"

        Protected _Errori As IList(Of ErroreValidazioneXml)
        Protected _MessaggioValidazione As String

#End Region

#Region "Proprieta"

        Public ReadOnly Property MessaggioValidazione As String
            Get
                Return _MessaggioValidazione
            End Get
        End Property

#End Region

#Region "Metodi privati"

        ''' <summary>
        ''' Rejects a blank or missing XML path and any blank or missing XSD path; an empty XSD list
        ''' passes, leaving only the embedded signature schema.
        ''' </summary>
        Private Function Valida(ByVal xmlFilePath As String, ByVal xsdFilePaths As IList(Of String)) As Boolean
            _MessaggioValidazione = String.Empty
            If (String.IsNullOrWhiteSpace(xmlFilePath) OrElse Not File.Exists(xmlFilePath)) Then
                _MessaggioValidazione = "Percorso file XML non valido"
                Return False
            ElseIf (xsdFilePaths.Where(Function(filePath) String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath)).Any) Then
                _MessaggioValidazione = "Percorso file schema XSD inserito non valido"
                Return False
            Else
                Return True
            End If
        End Function

#End Region

#Region "Metodi pubblici"

        Public Function ValidaXml(ByVal xmlFilePath As String, ByVal xsdFilePaths As IList(Of String)) As IList(Of ErroreValidazioneXml)
            _Errori = New List(Of ErroreValidazioneXml)
            If Valida(xmlFilePath, xsdFilePaths) Then
                Dim readerSettings As XmlReaderSettings = New XmlReaderSettings()
                readerSettings.DtdProcessing = DtdProcessing.Ignore
                Dim handler As ValidationEventHandler = New ValidationEventHandler(AddressOf ReaderSettingsValidationEventHandler)
                Try
                    'Ricava lo schema da validare.
                    Dim schemas As XmlSchemaSet = New XmlSchemaSet()
                    For Each xsdFilePath As String In xsdFilePaths
                        ' A Nothing namespace makes the schema set use each file's own
                        ' targetNamespace.
                        schemas.Add(Nothing, xsdFilePath)
                    Next
                    Using xmldsigcoreschema As System.IO.MemoryStream = New System.IO.MemoryStream(My.Resources.xmldsig_core_schema)
                        Using xr As XmlReader = XmlReader.Create(xmldsigcoreschema, New XmlReaderSettings() With {.DtdProcessing = DtdProcessing.Ignore})
                            ' Adding the signature core schema under its namespace lets input
                            ' schemas that reference xmldsig elements resolve them from the set.
                            schemas.Add("http://www.w3.org/2000/09/xmldsig#", xr)

                            'Valida lo schema.
                            readerSettings.Schemas = schemas
                            readerSettings.ValidationType = ValidationType.Schema
                            readerSettings.ValidationFlags = readerSettings.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings
                            ' Turning off the Unique Particle Attribution check lets schemas with
                            ' ambiguous content models compile instead of failing.
                            readerSettings.Schemas.CompilationSettings.EnableUpaCheck = False
                            AddHandler readerSettings.ValidationEventHandler, handler
                            Using schemaReader As XmlReader = XmlReader.Create(xmlFilePath, readerSettings)
                                ' Reading to the end drives validation; with a handler attached,
                                ' schema violations arrive as events rather than exceptions, while
                                ' malformed XML still throws.
                                While (schemaReader.Read())
                                End While
                            End Using
                        End Using
                    End Using

                Catch ex As Exception
                    Throw
                Finally
                    RemoveHandler readerSettings.ValidationEventHandler, handler
                End Try

            Else
                Throw New ApplicationException(_MessaggioValidazione)
            End If
            Return _Errori
        End Function

        Private Sub ReaderSettingsValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
            Dim err As New ErroreValidazioneXml
            err.Riga = e.Exception.LineNumber
            err.Posizione = e.Exception.LinePosition
            err.Messaggio = e.Exception.Message
            ' Warnings arrive only because ReportValidationWarnings was set above; each event
            ' becomes one entry with line, column and message.
            If e.Severity = XmlSeverityType.Warning Then
                err.Gravita = ErroreValidazioneXml.EnGravita.Avviso
                _Errori.Add(err)
            ElseIf e.Severity = XmlSeverityType.Error Then
                err.Gravita = ErroreValidazioneXml.EnGravita.Errore
                _Errori.Add(err)
            End If
        End Sub

#End Region

    End Class
End Namespace
