' Renders electronic invoice XML, either plain or inside a .p7m signed envelope, by applying an
' XSLT stylesheet taken from embedded resources or from a custom file. Valida checks that the
' input files and any custom stylesheet exist, and leaves its reason in a shared field read
' through MessaggioValidazione. GetXmlFormattato loads the document, picks the stylesheet from the
' document type and the stylesheet choice, and returns the transformed result as a stream. The
' other shared helpers list the document types and their stylesheet options so callers can offer
' them as choices.
Namespace Servizi

    Public Class ServiziVisualizzatoreDocumentiElettronici


        ''' <summary>
        ''' The backing field is Shared, so its value is common to all callers and reflects the
        ''' latest Valida run anywhere in the process.
        ''' </summary>
        Public Shared ReadOnly Property MessaggioValidazione As String
            Get
                Return _MessaggioValidazione
            End Get
        End Property

        ''' <summary>
        ''' Valida alcuni dati prima di visualizzarli con <see cref="ServiziVisualizzatoreDocumentiElettronici.GetXmlFormattato"/>
        ''' </summary>
        ''' <param name="filesDaCaricare"></param>
        ''' <returns></returns>
        Public Shared Function Valida(filesDaCaricare As IList(Of String), tipoDocumento As EnTipoDocumento, percorsoFoglioDiStile As String) As Boolean

            ' Stops at the first missing file, so only that file is named in the message; an empty
            ' list passes this loop.
            _MessaggioValidazione = String.Empty
            For Each file In filesDaCaricare
                If Not IO.File.Exists(file) Then
                    _MessaggioValidazione = "Il file '" & file & "' non esiste"
                    Return False
                End If
            Next

            ' The custom stylesheet path is checked only for this document type.
            If tipoDocumento = EnTipoDocumento.Usa_foglio_di_stile_personalizzato Then

                'Devo verificare la validità del file per il foglio di stile
                If String.IsNullOrWhiteSpace(percorsoFoglioDiStile) OrElse Not IO.File.Exists(percorsoFoglioDiStile) Then
                    _MessaggioValidazione = "Indicare un percorso valido per il foglio di stile personalizzato"
                    Return False
                End If

            End If

            Return True

        End Function

        ''' <summary>
        ''' Permette di mostrare il file xml di una fattura/nota di credito convertendolo tramite un'opportuno foglio di stile.
        ''' </summary>
        ''' <param name="file"></param>
        ''' <param name="tipoDocumento"></param>
        ''' <param name="fileFoglioDiStilePersonalizzato">In caso di tiDoc = EnTipoDocumento.Usa_foglio_di_stile, indicare il percorso del file con il foglio di stile</param>
        ''' <returns></returns>
        Public Shared Function GetXmlFormattato(file As String, tipoDocumento As EnTipoDocumento, foglioDiStile As EnFoglioDiStile, fileFoglioDiStilePersonalizzato As String) As IO.Stream

            'Carica il file in un XmlDocument
            Dim doc As New Xml.XmlDocument

            ' The extension test ignores case; for .P7M the unwrapped content returned by
            ' ServiziFirmaDigitale is loaded from memory instead of from the file.
            If System.IO.Path.GetExtension(file).ToUpperInvariant = ".P7M" Then

                Dim ms As New IO.MemoryStream(ComunicazioniElettroniche.ServiziFirmaDigitale.GetContenutoSbustatoCAdESsha256(file).ToArray)
                ms.Flush()
                ms.Position = 0
                doc.Load(ms)
                ms.Close()

            Else
                doc.Load(file)
            End If


            'Carica il foglio di stile
            Dim xmldocFdS As New Xml.XmlDocument
            ' Any document type other than the two handled here throws. The built-in stylesheets
            ' are loaded from the project resources as XML text, and the custom one is loaded from
            ' the given path.
            Select Case tipoDocumento
                Case EnTipoDocumento.Usa_foglio_di_stile_personalizzato
                    xmldocFdS.Load(fileFoglioDiStilePersonalizzato)

                Case EnTipoDocumento.Fattura_Elettronica

                    Select Case foglioDiStile

                        Case EnFoglioDiStile.Semplificato

                            xmldocFdS.LoadXml(My.Resources.FoglioStileAssoSoftware)

                        Case EnFoglioDiStile.Ministeriale_B2B

                            xmldocFdS.LoadXml(My.Resources.Foglio_di_stile_fattura_ordinaria_ver1_2_3)

                        Case EnFoglioDiStile.Ministeriale_PA

                            xmldocFdS.LoadXml(My.Resources.Foglio_di_stile_fatturaPA_v1_2_3)

                        Case EnFoglioDiStile.Personalizzato
                            xmldocFdS.Load(fileFoglioDiStilePersonalizzato)

                    End Select

                Case Else
                    Throw New ApplicationException("Tipo documento non gestito")

            End Select

            'Fa la trasformazione
            Dim trans As New System.Xml.Xsl.XslCompiledTransform()
            trans.Load(xmldocFdS)
            ' The result is written to a memory stream and rewound so the caller can read it from
            ' the start; the caller owns the returned stream.
            Dim ms2 As New System.IO.MemoryStream()
            trans.Transform(doc, Nothing, ms2)

            ms2.Position = 0

            Return ms2

        End Function

        Protected Shared _MessaggioValidazione As String

        ''' <summary>
        ''' Returns every EnTipoDocumento value in ascending numeric order, 0 then 5.
        ''' </summary>
        Public Shared Function GetTipoDocumento() As EnTipoDocumento()
            Return (From Item As EnTipoDocumento In [Enum].GetValues(GetType(EnTipoDocumento))
 Select Item).ToArray
        End Function

        ''' <summary>
        ''' Maps a stored integer back to the enum: 0 and 5 are accepted, and any other value, such
        ''' as 3, throws.
        ''' </summary>
        Public Shared Function GetTipoDocumentoByInt(int As Integer) As EnTipoDocumento

            Select Case int
                Case EnTipoDocumento.Usa_foglio_di_stile_personalizzato
                    Return EnTipoDocumento.Usa_foglio_di_stile_personalizzato
                Case EnTipoDocumento.Fattura_Elettronica
                    Return EnTipoDocumento.Fattura_Elettronica
                Case Else
                    Throw New ApplicationException("Tipo documento '" & int & "' non gestito")
            End Select

        End Function

        ''' <summary>
        ''' Invoices offer the three built-in stylesheets, the custom type offers only
        ''' Personalizzato, and an unhandled type gives an empty list.
        ''' </summary>
        Public Shared Function GetFoglioDiStile(tipoDoc As EnTipoDocumento) As Generic.List(Of EnFoglioDiStile)

            Dim lst As New Generic.List(Of EnFoglioDiStile)
            Select Case tipoDoc

                Case EnTipoDocumento.Usa_foglio_di_stile_personalizzato
                    lst.Add(EnFoglioDiStile.Personalizzato)

                Case EnTipoDocumento.Fattura_Elettronica
                    lst.Add(EnFoglioDiStile.Semplificato)
                    lst.Add(EnFoglioDiStile.Ministeriale_B2B)
                    lst.Add(EnFoglioDiStile.Ministeriale_PA)
            End Select
            Return lst

        End Function

        ''' <summary>
        ''' Every type other than Fattura_Elettronica defaults to Personalizzato.
        ''' </summary>
        Public Shared Function GetFoglioDiStilePredefinito(tipDoc As EnTipoDocumento) As EnFoglioDiStile
            Select Case tipDoc
                Case EnTipoDocumento.Fattura_Elettronica
                    Return EnFoglioDiStile.Semplificato
                Case Else
                    Return EnFoglioDiStile.Personalizzato
            End Select
        End Function


        ''' <summary>
        ''' The explicit values 0 and 5 are the ones GetTipoDocumentoByInt accepts, so the two must
        ''' stay in step.
        ''' </summary>
        Public Enum EnTipoDocumento
            Usa_foglio_di_stile_personalizzato = 0
            Fattura_Elettronica = 5
        End Enum

        Public Enum EnFoglioDiStile
            Semplificato
            Ministeriale_B2B
            Ministeriale_PA
            Personalizzato
        End Enum

    End Class


End Namespace
