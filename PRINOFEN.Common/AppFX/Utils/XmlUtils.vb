' Validates XML files against XSD schemas and converts XML to HTML with XSLT. Every schema set
' built here also holds the XML digital signature schema from the resources, added under its
' namespace, so signed documents can be validated. The public ValidaXmlConSchemaXsd streams the
' file through a validating XmlReader whose shared handler fills a shared list of warnings and
' errors. The private overloads validate an XDocument instead, using a compiled set cached per
' EnCommonSchema value or an XSD given as bytes or a path. The XmlToHtml overloads check paths,
' deal with an existing output file and run a compiled transform.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Xsl
Imports System.Xml.Linq
Imports System.IO
Imports PRINOFEN.Common.Core
Imports System.Runtime.Remoting.Contexts
Imports System.Runtime.Remoting
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports PRINOFEN.Common.AppFX

Namespace AppFX.Utils
Public Class XmlUtils

    ''' <summary>
    ''' Filled lazily by GetCommonSchemaSet with one compiled set per EnCommonSchema value, kept for
    ''' the life of the process and reused by every later call.
    ''' </summary>
    Dim Shared _ChachedCommonSchemas As Dictionary(Of EnCommonSchema, System.Xml.Schema.XmlSchemaSet) = New Dictionary(Of EnCommonSchema, System.Xml.Schema.XmlSchemaSet)

    Enum EnCommonSchema
        FatturaPaOneDotTwo
        FatturaPaOneDotTwoDotOne
        FatturaPaOneDotTwoDotTwo
    End Enum


    Public Shared Function ValidaXmlConSchemaXsd(ByVal xmlFilePath As String,
                                        ByVal xsdData As Byte()) As IList(Of ErroreValidazioneXml)

        ' A fresh list for each call; ReaderSettingsValidationEventHandler appends to this shared
        ' field, so it must exist before the reader starts, and the reference returned is the one
        ' filled during this call.
        _Errori = New List(Of ErroreValidazioneXml)

        Dim settings As New XmlReaderSettings
        ' Ignore lets a file with a DOCTYPE be read without failing and without processing its
        ' DTD.
        settings.DtdProcessing = DtdProcessing.Ignore

        Try

            Dim schemaSet As New System.Xml.Schema.XmlSchemaSet

            Using streamXmlDsig = New MemoryStream(My.Resources.xmldsig_core_schema())
                Dim settingsXmlDsig As New XmlReaderSettings
                settingsXmlDsig.DtdProcessing = DtdProcessing.Ignore
                Using xmlReaderXmlDsig As XmlReader = XmlReader.Create(streamXmlDsig, settingsXmlDsig)

                    Using streamXsd = New MemoryStream(xsdData)
                        Dim settingsXsd As New XmlReaderSettings
                        settingsXsd.DtdProcessing = DtdProcessing.Ignore
                        Using xmlReaderXsd As XmlReader = XmlReader.Create(streamXsd, settingsXsd)

                            'Necessario per le firme digitali
                            'XMLDSIG_SCHEMA tratto da http://www.w3.org/2000/09/xmldsig#
                            schemaSet.Add("http://www.w3.org/2000/09/xmldsig#", xmlReaderXmlDsig)
                            schemaSet.Add(Nothing, xmlReaderXsd)

                            settings.Schemas = schemaSet
                            settings.ValidationType = ValidationType.Schema
                            ' Without this flag warnings are not raised at all, and no Avviso
                            ' entries would reach the list.
                            settings.ValidationFlags = settings.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings
                            ' Disabling the Unique Particle Attribution check lets schemas with
                            ' ambiguous content models compile instead of failing.
                            settings.Schemas.CompilationSettings.EnableUpaCheck = False

                            AddHandler settings.ValidationEventHandler, AddressOf ReaderSettingsValidationEventHandler

                            ' Validation runs as the reader advances, so reading to the end is
                            ' what checks the whole file; because a handler is attached, problems
                            ' go to it instead of throwing.
                            Using reader As XmlReader = XmlReader.Create(xmlFilePath, settings)

                                'L' xml reader effettua la validazione
                                Do While reader.Read()
                                Loop
                            End Using

                        End Using
                    End Using

                End Using
            End Using

        Catch ex As Exception
            Throw

        Finally
            ' Detached in Finally so the handler is removed even when reading throws; the
            ' exception itself reaches the caller unchanged.
            RemoveHandler settings.ValidationEventHandler, AddressOf ReaderSettingsValidationEventHandler

        End Try

        Return _Errori

    End Function

    Private Shared _Errori As IList(Of ErroreValidazioneXml)
    ''' <summary>
    ''' ValidationEventArgs.Exception is an XmlSchemaException, whose line and position are copied
    ''' into the entry.
    ''' </summary>
    Private Shared Sub ReaderSettingsValidationEventHandler(sender As Object, e As ValidationEventArgs)

        'Errori o warning in fase di validazione XSD dell' XML

        Dim errore As New ErroreValidazioneXml
        errore.Riga = e.Exception.LineNumber
        errore.Posizione = e.Exception.LinePosition
        errore.Messaggio = e.Exception.Message

        ' XmlSeverityType has only Warning and Error, so every event ends up in _Errori with its
        ' Gravita set.
        If e.Severity = XmlSeverityType.Warning Then

            errore.Gravita = ErroreValidazioneXml.EnGravita.Avviso
            _Errori.Add(errore)

        ElseIf e.Severity = XmlSeverityType.Error Then

            errore.Gravita = ErroreValidazioneXml.EnGravita.Errore
            _Errori.Add(errore)

        End If

    End Sub

    ''' <summary>
    ''' On a cache miss builds a new XmlSchemaSet from the signature schema and the resource XSD for
    ''' the value, compiles it and stores it; later calls return that same compiled instance.
    ''' </summary>
    Private Shared Function GetCommonSchemaSet(ByVal commonSchema As EnCommonSchema) As System.Xml.Schema.XmlSchemaSet

        If Not _ChachedCommonSchemas.ContainsKey(commonSchema) Then
            ' Non in memory, carico e and cache (non menu che versione)

            Using streamXmlDsig = New MemoryStream(My.Resources.xmldsig_core_schema())
                'file utilizzato da tutti gli schemi, entità 
                Dim settingsXmlDsig As New XmlReaderSettings
                settingsXmlDsig.DtdProcessing = DtdProcessing.Ignore

                Using xmlReaderXmlDsig As XmlReader = XmlReader.Create(streamXmlDsig, settingsXmlDsig)

                    ' Each case reads a different embedded XSD; compiling here surfaces schema
                    ' errors on first use, and since Compile throws before Add, a failed build
                    ' leaves the key absent and the next call tries again.
                    Select Case commonSchema

                        'FatturaPA 1.2 DevendoImportare sia http://www.w3.org/2000/09/xmldsig# che Nothiong aggiungo qu$ gli xmlReader
                        Case EnCommonSchema.FatturaPaOneDotTwo

                            Using streamXsd = New MemoryStream(My.Resources.Schema_del_file_xml_FatturaPA_versione_1_2_1())
                                Dim settingsXsd As New XmlReaderSettings
                                settingsXsd.DtdProcessing = DtdProcessing.Ignore
                                Using xmlReaderXsd As XmlReader = XmlReader.Create(streamXsd, settingsXsd)
                                    Dim xschema = New XmlSchemaSet
                                    'questi get quì, non prima, altrimenti all' esterno 
                                    xschema.Add("http://www.w3.org/2000/09/xmldsig#", xmlReaderXmlDsig)
                                    xschema.Add(Nothing, xmlReaderXsd)
                                    xschema.Compile()

                                    'metto subito in cache
                                    _ChachedCommonSchemas.Add(commonSchema, xschema)


                                End Using
                            End Using

                        Case EnCommonSchema.FatturaPaOneDotTwoDotOne

                            'primo component set
                            Using streamXsd = New MemoryStream(My.Resources.Schema_del_file_xml_FatturaPA_versione_1_2_1a())
                                Dim settingsXsd As New XmlReaderSettings
                                settingsXsd.DtdProcessing = DtdProcessing.Ignore
                                Using xmlReaderXsd As XmlReader = XmlReader.Create(streamXsd, settingsXsd)

                                    Dim xschema = New XmlSchemaSet

                                    xschema.Add("http://www.w3.org/2000/09/xmldsig#", xmlReaderXmlDsig)
                                    xschema.Add(Nothing, xmlReaderXsd)
                                    xschema.Compile()

                                    'metto subito in cache
                                    _ChachedCommonSchemas.Add(commonSchema, xschema)

                                End Using
                            End Using


                        Case EnCommonSchema.FatturaPaOneDotTwoDotTwo

                            'schema principale
                            Using streamXsd = New MemoryStream(My.Resources.Schema_del_file_xml_FatturaPA_v1_2_2())
                                Dim settingsXsd As New XmlReaderSettings
                                settingsXsd.DtdProcessing = DtdProcessing.Ignore
                                Using xmlReaderXsd As XmlReader = XmlReader.Create(streamXsd, settingsXsd)

                                    Dim xschema = New XmlSchemaSet
                                    xschema.Add("http://www.w3.org/2000/09/xmldsig#", xmlReaderXmlDsig)
                                    xschema.Add(Nothing, xmlReaderXsd)
                                    xschema.Compile()

                                    'metto subito in cache
                                    _ChachedCommonSchemas.Add(commonSchema, xschema)

                                End Using
                            End Using

                        Case Else
                            ' Unknown values throw before anything is cached.
                            Throw New ApplicationException("CommonSchemaSet non gestito")

                    End Select


                End Using
            End Using
        End If

        '' Adesso sicuro c'č in cache, come previsto: se eccezione č causa motivi particolari

        Return _ChachedCommonSchemas(commonSchema)

    End Function

    ''' <summary>
    ''' Validazione di file XML mediante uno dei CommonSet di PAL
    ''' </summary>
    ''' <param name="xmlFilePath">Path completo del file da validare</param>
    ''' <param name="commonSchema">Common schema da utilizzare, completo di dipendenze</param>
    ''' <returns></returns>
    Private Shared Function ValidaXmlConSchemaXsd(ByVal xmlFilePath As String,
                                        ByVal commonSchema As EnCommonSchema) As IList(Of ErroreValidazioneXml)

        ' XDocument.Load reads the whole file into memory before validating, unlike the streaming
        ' reader of the public overload.
        Dim document As XDocument = XDocument.Load(xmlFilePath)

        Dim schemaSet As System.Xml.Schema.XmlSchemaSet = GetCommonSchemaSet(commonSchema)

        Dim validationHandler = New XmlValidationErrorBuilder()

        Dim eventHandler = New ValidationEventHandler(
          AddressOf validationHandler.ValidationEventHandler)

        ' With a handler passed, Validate reports problems to it instead of throwing, and the list
        ' the builder exposes as Errori is returned.
        document.Validate(schemaSet, eventHandler)

        Return validationHandler.Errori

    End Function

    Private Shared Function ValidaXmlConSchemaXsdTramiteMetodoXDocument(ByVal xmlFilePath As String,
                                                     ByVal xsdFile As Byte()) As IList(Of ErroreValidazioneXml)
        Dim XsdFilePath As String
        ' The schema bytes are placed in a file because the overload taking a path loads the
        ' schema from a file location.
        XsdFilePath = FileSystemUtils.CreaFileInCartellaTemporanea(xsdFile, "xsd")
        Dim errori As IList(Of ErroreValidazioneXml)
        errori = ValidaXmlConSchemaXsdTramiteMetodoXDocument(xmlFilePath, XsdFilePath)
        'pulizia file
        Try
            ' Deletion errors are swallowed so that a leftover temporary file does not replace the
            ' validation result with an exception.
            File.Delete(XsdFilePath)
        Catch ex As Exception

        End Try
        Return errori
    End Function

    Private Shared Function ValidaXmlConSchemaXsdTramiteMetodoXDocument(ByVal xmlFilePath As String,
                                        ByVal xsdFilePath As String) As IList(Of ErroreValidazioneXml)

        Using streamXmlDsig = New MemoryStream(My.Resources.xmldsig_core_schema())
            Dim settingsXmlDsig As New XmlReaderSettings
            settingsXmlDsig.DtdProcessing = DtdProcessing.Ignore
            Using xmlReaderXmlDsig As XmlReader = XmlReader.Create(streamXmlDsig, settingsXmlDsig)

                Dim document As XDocument = XDocument.Load(xmlFilePath)

                Dim schemaSet As New XmlSchemaSet()
                schemaSet.Add("http://www.w3.org/2000/09/xmldsig#", xmlReaderXmlDsig)
                ' Adding by path gives the schema a base location, so relative includes and
                ' imports in the XSD resolve against its own folder.
                schemaSet.Add(Nothing, xsdFilePath)

                Dim validationHandler As New XmlValidationErrorBuilder()

                Dim eventHandler As New ValidationEventHandler(
                        AddressOf validationHandler.ValidationEventHandler)

                document.Validate(schemaSet, eventHandler)

                Return validationHandler.Errori

            End Using
        End Using

    End Function

    Public Shared Sub XmlToHtml(ByVal xmlPath As String, ByVal xslPath As String, ByVal outputPath As String, ByVal sovrascriviSeEsisteFileOutput As Boolean)
        Dim xsl As XslCompiledTransform
        ' CompilaXsl throws ApplicationException for a blank or missing path before any transform
        ' starts.
        xsl = XmlUtils.CompilaXsl(xslPath)
        XmlToHtml(xmlPath, xsl, outputPath, sovrascriviSeEsisteFileOutput)
    End Sub

    Public Shared Function CompilaXsl(ByVal xslPath As String) As XslCompiledTransform
        If String.IsNullOrWhiteSpace(xslPath) OrElse Not File.Exists(xslPath) Then
            Throw New ApplicationException("Percorso file xsl non valido")
        Else
            Dim xslCompilato = New XslCompiledTransform()
            ' Load compiles the stylesheet once; the result can be reused across many files
            ' through the overloads that take an XslCompiledTransform.
            xslCompilato.Load(xslPath)
            Return xslCompilato
        End If
    End Function

    Public Shared Sub XmlToHtml(ByVal xmlData As Byte(), ByVal xslCompilato As XslCompiledTransform, ByVal outputPath As String, ByVal sovrascriviSeEsisteFileOutput As Boolean)
        ' The in-memory XML goes through a temporary file, deleted after the transform returns.
        Dim xmlPath = FileSystemUtils.CreaFileInCartellaTemporanea(xmlData, "xml")
        XmlToHtml(xmlPath, xslCompilato, outputPath, sovrascriviSeEsisteFileOutput)
        File.Delete(xmlPath)
    End Sub


    Public Shared Sub XmlToHtml(ByVal xmlPath As String, ByVal xslCompilato As XslCompiledTransform, ByVal outputPath As String, ByVal sovrascriviSeEsisteFileOutput As Boolean)
        If xslCompilato Is Nothing Then
            Throw New ApplicationException("Compilazione foglio di stile fallita")
        Else
            If String.IsNullOrWhiteSpace(xmlPath) OrElse Not File.Exists(xmlPath) Then
                Throw New ApplicationException("Percorso file xml non valido")
            ElseIf String.IsNullOrWhiteSpace(outputPath) Then
                Throw New ApplicationException("Percorso di output non valido")
            Else
                ' With sovrascriviSeEsisteFileOutput True an existing output is deleted first;
                ' with False the call fails and leaves the file untouched.
                If File.Exists(outputPath) Then
                    If sovrascriviSeEsisteFileOutput Then
                        File.Delete(outputPath)
                    Else
                        Throw New ApplicationException("File di output già esistente")
                    End If
                End If
                ' Transform reads the input by path and writes the result to outputPath, creating
                ' the file.
                xslCompilato.Transform(xmlPath, outputPath)
            End If
        End If
    End Sub

End Class
End Namespace
