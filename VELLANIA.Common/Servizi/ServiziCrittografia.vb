Imports System.Security.Cryptography
Imports System.IO

Namespace Servizi
    Public Class ServiziCrittografia

        Private TripleDes As New TripleDESCryptoServiceProvider

        Sub New(ByVal key As String)
            ' On initialise l'objet de chiffrement avec la clé 
            TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
            TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
        End Sub

        Public Function EncryptData(ByVal plaintext As String) As String

            ' On convertit la chaine en tableau de byte
            Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)

            ' On prépare un stream pour réaliser le cryptage
            Dim ms As New MemoryStream
            Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)

            ' On écrit le stream (et donc on le chiffre)
            encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
            encStream.FlushFinalBlock()

            ' On renvoie le résultat, converti en Base64
            Return Convert.ToBase64String(ms.ToArray)
        End Function

        Public Function DecryptData(ByVal encryptedtext As String) As String
            Dim ms As Stream
            Try
                ' On convertit la chaine base64 en array de byte
                Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)

                ' On prépare un stream pour le décryptage
                ms = New MemoryStream
                Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)

                ' On écrit le stream (et on réalise donc le décryptage)
                decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
                decStream.FlushFinalBlock()

                ' On retourne le résultat sous forme de String
                Return System.Text.Encoding.Unicode.GetString(CType(ms, MemoryStream).ToArray)
            Catch ex As Exception
                Return ""
            End Try

        End Function

        Public Shared Function EncryptDate(ByVal data As Date, ByVal key As String) As String
            Dim c As ServiziCrittografia = New ServiziCrittografia(key)
            Return c.EncryptData(data.ToString("yyyyMMdd"))
        End Function

        Public Shared Function DecryptDate(ByVal data As String, ByVal key As String) As Date
            Dim c As ServiziCrittografia = New ServiziCrittografia(key)
            Dim s As String = c.DecryptData(data)
            Return New Date(CInt(s.Substring(0, 4)), CInt(s.Substring(4, 2)), CInt(s.Substring(6, 2)))
        End Function

        Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()

            Dim sha1 As New SHA1CryptoServiceProvider

            ' On hash la clé
            Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
            Dim hash() As Byte = sha1.ComputeHash(plaintextBytes)

            ' On redimensionne le résultat
            ReDim Preserve hash(length - 1)
            Return hash
        End Function

    End Class
End Namespace
