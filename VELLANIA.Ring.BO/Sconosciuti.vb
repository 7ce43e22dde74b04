''' <summary>
''' What a lookup returns when nothing is stored, in place of Nothing; callers tell it apart with
''' TypeOf ... Is. Unlike the shared instances of SconosciuteGestite.vb, the callers create these
''' with New, so each is a fresh object with the defaults of its base class.
''' </summary>
Public Class LiquidazioneIvaSconosciuta
    Inherits LiquidazioneIVA
End Class

Public Class RegistroIvaProgressivoSconosciuto
    Inherits RegistroIvaProgressivo
End Class

Public Class RegistroIvaDefinizioneSconosciuto
    Inherits RegistroIvaDefinizione
End Class

Public Class DistintaPagamentoMassivoSconosciuta
    Inherits DistintaPagamentoMassivo
End Class

Public Class GiornaleBollatoProgressivoSconosciuto
    Inherits GiornaleBollatoProgressivo
End Class

Public Class ContrattoLeasingSconosciuto
    Inherits ContrattoLeasing
End Class
