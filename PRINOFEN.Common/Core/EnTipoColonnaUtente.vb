' Friend enum of five value kinds, usable only inside this assembly.
Namespace Core
Friend Enum EnTipoColonnaUtente

    Booleano

    Data

    Decimale

    Intero

    Testo

End Enum
End Namespace
