' Creates an unlock-per-user record through SblocchiPerUtenteDM. Nothing is created when the data
' layer reports the record as already present.
Imports VELLANIA.Ring.DAL

Friend Class ServiziSblocchiPerUtente

    Public Shared Sub Crea(ByVal o As BO.SblocchiPerUtente)
        If SblocchiPerUtenteDM.SbloccoGiaPresente(o) Then Return
        Call SblocchiPerUtenteDM.Crea(o)
    End Sub

End Class
