Imports System.Xml.Serialization

Namespace Servizi
''' <summary>
''' Keeps the image viewer's settings for the current user, in an XML file under the local application data folder.
''' </summary>
Public Class ServiziParametriVisualizzatoreImmagini

    Private Shared ReadOnly Property PercorsoFile As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PRINOFEN", "ParametriVisualizzatoreImmagini.xml")
        End Get
    End Property

    ''' <summary>
    ''' The saved settings, or a ParametriVisualizzatoreImmaginiSconosciuti when none were saved.
    ''' </summary>
    Public Shared Function Carica() As Core.ParametriVisualizzatoreImmagini
        If Not IO.File.Exists(PercorsoFile) Then
            Return New Core.ParametriVisualizzatoreImmaginiSconosciuti
        End If
        Using s As IO.Stream = IO.File.OpenRead(PercorsoFile)
            Return CType(New XmlSerializer(GetType(Core.ParametriVisualizzatoreImmagini)).Deserialize(s), Core.ParametriVisualizzatoreImmagini)
        End Using
    End Function

    Public Shared Sub Salva(parametri As Core.ParametriVisualizzatoreImmagini)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(PercorsoFile))
        Dim daSalvare As New Core.ParametriVisualizzatoreImmagini With {.PercorsoEditorEsterno = parametri.PercorsoEditorEsterno}
        Using s As IO.Stream = IO.File.Create(PercorsoFile)
            Call New XmlSerializer(GetType(Core.ParametriVisualizzatoreImmagini)).Serialize(s, daSalvare)
        End Using
    End Sub

End Class
End Namespace
