''' <summary>
''' Empty class with no members, state or behaviour.
''' </summary>
Friend Class ServiziComunicazioneOperazioniIva

End Class
