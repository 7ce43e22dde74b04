' Public enum of four states; NonProcessata is zero and so the default.
Namespace Core

    Public Enum EnumStatoTransazione

        NonProcessata

        Processata

        Errore

        Annullata

    End Enum

End Namespace
