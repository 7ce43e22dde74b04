Imports VELLANIA.Ring.BO

''' <summary>
''' The defaults the F24 file screen starts from and saves back.
''' </summary>
Public Class ServiziValoriDefaultF24Telematico

    Public Shared Function GetValori() As ValoriDefaultF24Telematico
        Return DAL.ValoriDefaultF24TelematicoDM.GetValori()
    End Function

    Public Shared Sub SalvaValori(valori As ValoriDefaultF24Telematico)
        DAL.ValoriDefaultF24TelematicoDM.SalvaValori(valori)
    End Sub

End Class
