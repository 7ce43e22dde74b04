' Converts EnumTipoDataIVA to and from the one-letter codes "P" and "V". The two functions are
' inverses of each other, and any other value, in either direction, throws an
' ApplicationException.
Imports VELLANIA.Ring.BO

Friend Class MapHelper

    Friend Shared Function TipoDataIvaToString(value As EnumTipoDataIVA) As String
        Select Case value
            Case EnumTipoDataIVA.PerFattura
                Return "P"
            Case EnumTipoDataIVA.OrdineDiVendita
                Return "V"
            Case Else
                Throw New ApplicationException($"tipoDataIVA {value.ToString()} non supportato.")
        End Select
    End Function

    Friend Shared Function StringToTipoDataIva(value As String) As EnumTipoDataIVA
        ' The match is case-sensitive, so "p" or an empty string falls to the error branch.
        Select Case value
            Case "P"
                Return EnumTipoDataIVA.PerFattura
            Case "V"
                Return EnumTipoDataIVA.OrdineDiVendita
            Case Else
                Throw New ApplicationException($"tipoDataIVA '{value}' non supportato.")
        End Select
    End Function

End Class
