' Signs files as CAdES attached signatures and extracts the content back out of such envelopes.
' FirmaFileCAdESsha256ConSelezioneCertificato lets the user pick a certificate from the current
' user's personal store and checks every input up front. It then signs each file in sorted order
' through FirmaFileCAdESsha256 and writes the result beside it with a .p7m suffix.
' SbustaFileCAdESsha256 runs the reverse path, passing each .p7m to
' GetContenutoSbustatoCAdESsha256, which parses the CMS structure through GetSignedContent. Both
' batch methods rethrow any failure as an ApplicationException whose message is the full text of
' the original exception.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Pkcs
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Cms
Imports Org.BouncyCastle.X509.Store
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Asn1.Ess
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Asn1.Pkcs
Imports Org.BouncyCastle.Utilities.IO

Namespace Servizi.ComunicazioniElettroniche

    Public Class ServiziFirmaDigitale

#Region "Public methods"

        Public Shared Sub FirmaFileCAdESsha256ConSelezioneCertificato(
            filePaths As IList(Of String),
            sovrascrivi As Boolean)

            Try
                Dim store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
                store.Open(OpenFlags.ReadOnly)
                Dim storeCollection = store.Certificates
                Dim certificatoPerLaFirma As X509Certificate2 = Nothing
                ' With single selection at most one certificate comes back; cancelling yields an
                ' empty collection, which leaves certificatoPerLaFirma as Nothing and ends in the
                ' exception below.
                Dim certificato = X509Certificate2UI.SelectFromCollection(storeCollection, "Certificati", "Selezionare un certificato per la firma", X509SelectionFlag.SingleSelection)
                If certificato.Count > 0 Then
                    Dim enumerator = certificato.GetEnumerator()
                    enumerator.MoveNext()
                    certificatoPerLaFirma = enumerator.Current
                End If
                store.Close()

                If (certificatoPerLaFirma IsNot Nothing) Then

                    ' All inputs are checked before any output is written, so a missing file fails
                    ' the whole batch without creating any .p7m file.
                    If (filePaths.Any(Function(f) Not IO.File.Exists(f))) Then Throw New ApplicationException("Uno o più file di input non esistono. Impossibile procedere.")
                    If Not sovrascrivi Then
                        ' The target appends .p7m to the full name, so report.pdf becomes
                        ' report.pdf.p7m; when sovrascrivi is True this check is skipped and
                        ' WriteAllBytes replaces existing files.
                        If (filePaths.Any(Function(f) IO.File.Exists(f & ".p7m"))) Then Throw New ApplicationException("E' presente almeno un file firmato nel percorso di destinazione. Impossibile procedere.")
                    End If

                    Try
                        ' Files are signed one at a time in sorted order; if one fails, the .p7m
                        ' files already written for earlier paths stay on disk.
                        For Each filePath In filePaths.OrderBy(Function(f) f)
                            If IO.File.Exists(filePath) Then
                                Dim firmaFileByteArray = FirmaFileCAdESsha256(filePath, certificatoPerLaFirma)
                                IO.File.WriteAllBytes(filePath & ".p7m", firmaFileByteArray)
                            Else
                                Throw New ApplicationException("Il file '" & filePath & "' non esiste. Impossibile procedere")
                            End If
                        Next
                    Finally

                    End Try
                Else
                    Throw New ApplicationException("Selezionare un certificato valido per procedere con la firma")
                End If
            Catch ex As Exception
                ' The new exception carries ex.ToString() as its message, so callers get the inner
                ' type, message and stack trace as text but cannot catch the original exception
                ' type.
                Throw New ApplicationException(ex.ToString())
            End Try

        End Sub

        Public Shared Sub SbustaFileCAdESsha256(
            filePaths As IList(Of String),
            sovrascrivi As Boolean)

            Try

                If (filePaths.Any(Function(f) Not IO.File.Exists(f))) Then Throw New ApplicationException("Uno o più file di input non esistono. Impossibile procedere.")
                If (filePaths.Any(Function(f) IO.Path.GetExtension(f).ToUpperInvariant() <> ".P7M")) Then Throw New ApplicationException("Uno o più file di input non hanno estensione P7M. Impossibile procedere.")

                If Not sovrascrivi Then
                    ' ChangeExtension with Nothing strips only the last extension, so
                    ' report.pdf.p7m unwraps to report.pdf in the same folder.
                    If (filePaths.Any(Function(f) IO.File.Exists(IO.Path.ChangeExtension(f, Nothing)))) Then Throw New ApplicationException("E' presente almeno un file con lo stesso nome già sbustato nel percorso di destinazione. Impossibile procedere.")
                End If

                Try
                    For Each filePath In filePaths.OrderBy(Function(f) f)
                        If IO.File.Exists(filePath) Then
                            Dim contenutoBytes = GetContenutoSbustatoCAdESsha256(filePath)
                            IO.File.WriteAllBytes(IO.Path.ChangeExtension(filePath, Nothing), contenutoBytes)
                        Else
                            Throw New ApplicationException("Il file '" & filePath & "' non esiste. Impossibile procedere")
                        End If
                    Next
                Finally

                End Try

            Catch ex As Exception
                Throw New ApplicationException(ex.ToString())
            End Try

        End Sub

#End Region

#Region "Public functions"

        ''' <summary>
        ''' The Catch only rethrows, so here exceptions keep their original type.
        ''' </summary>
        Public Shared Function GetContenutoSbustatoCAdESsha256(
            filePath As String
        ) As Byte()
            Try
                If Not IO.File.Exists(filePath) Then Throw New ApplicationException("File di input inesistente. Impossibile procedere.")
                If (IO.Path.GetExtension(filePath).ToUpperInvariant() <> ".P7M") Then Throw New ApplicationException("Il file di input non ha estensione P7M. Impossibile procedere.")

                Return GetContenutoSbustatoCAdESsha256(IO.File.ReadAllBytes(filePath))
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Accepts either binary CMS data or the same data as Base64 text: the raw bytes are parsed
        ''' first, and only if that throws are they read as UTF-8, Base64-decoded and parsed again.
        ''' A failure in the second attempt reaches the caller.
        ''' </summary>
        Public Shared Function GetContenutoSbustatoCAdESsha256(
            fileData() As Byte
        ) As Byte()
            Dim ds As CmsProcessable = Nothing
            Dim b64 As Boolean = False

            Try
                Try
                    ds = GetSignedContent(fileData)
                Catch ex As Exception
                    b64 = True
                End Try

                If (b64) Then
                    ds = GetSignedContent(Convert.FromBase64String(System.Text.Encoding.UTF8.GetString(fileData)))
                End If

                Dim ms As New System.IO.MemoryStream()
                ds.Write(ms)
                Return ms.ToArray()

            Catch ex As Exception
                Throw
            End Try

        End Function

#End Region

#Region "Private methods"

        ''' <summary>
        ''' The signed attributes carry a signing-certificate-v2 attribute holding the SHA-256 hash
        ''' of the signer's DER-encoded certificate, which binds that certificate to the signature
        ''' as CAdES requires.
        ''' </summary>
        Private Shared Function FirmaFileCAdESsha256(filePath As String, cert As X509Certificate2) As Byte()

            Try
                Dim sha256 = New System.Security.Cryptography.SHA256Managed()
                Dim hashValue() As Byte = sha256.ComputeHash(cert.RawData)
                Dim ecid As Ess.EssCertIDv2 = New Ess.EssCertIDv2(New Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier("2.16.840.1.101.3.4.2.1"), hashValue)
                Dim sc As Ess.SigningCertificateV2 = New Ess.SigningCertificateV2(New Ess.EssCertIDv2() {ecid})

                Dim signingCertificateV2 As Attribute = New Attribute(PkcsObjectIdentifiers.IdAASigningCertificateV2, New DerSet(sc))
                Dim v As Asn1EncodableVector = New Asn1EncodableVector()
                v.Add(New Asn1Encodable() {signingCertificateV2})
                Dim signedAttributes As Org.BouncyCastle.Asn1.Cms.AttributeTable = New Org.BouncyCastle.Asn1.Cms.AttributeTable(v)

                Dim generator As CryptoUpgNet.NonExportablePK.CmsSignedDataGenWithRsaCsp = New CryptoUpgNet.NonExportablePK.CmsSignedDataGenWithRsaCsp()

                ' The implicit conversion requires the private key to be an
                ' RSACryptoServiceProvider; any other key type fails here and surfaces as the
                ' wrapped ApplicationException.
                Dim rsaCert As System.Security.Cryptography.RSACryptoServiceProvider = cert.PrivateKey

                Dim BCcert As Org.BouncyCastle.X509.X509Certificate = Org.BouncyCastle.Security.DotNetUtilities.FromX509Certificate(cert)
                generator.MyAddSigner(rsaCert, BCcert, "1.2.840.113549.1.1.1", "2.16.840.1.101.3.4.2.1", signedAttributes, Nothing)
                Dim list As ArrayList = New ArrayList()
                list.Add(BCcert)
                ' Only the signing certificate goes into the store, so the envelope carries that
                ' certificate alone and no issuer chain.
                Dim PkCerts As IX509Store = X509StoreFactory.Create("CERTIFICATE/COLLECTION", New X509CollectionStoreParameters(list))
                generator.AddCertificates(PkCerts)
                Dim FI As IO.FileInfo = New IO.FileInfo(filePath)
                Dim cf As CmsProcessableFile = New CmsProcessableFile(FI)
                ' Passing True embeds the file content in the SignedData, which is what lets
                ' GetSignedContent read it back later.
                Dim signed As CmsSignedData = generator.Generate(cf, True)
                Return signed.GetEncoded()

            Catch ex As Exception
                Throw New ApplicationException(ex.ToString())
            End Try

        End Function

        Private Shared Function GetSignedContent(data() As Byte) As CmsProcessable
            Return New CmsSignedData(data).SignedContent
        End Function

#End Region

    End Class

End Namespace
