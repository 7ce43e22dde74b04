''' <summary>
''' Converts the two base values of EnumTipoDataIVA to and from their one-letter stored code, and
''' gives each its description. The aliases share those two values, so they convert the same way.
''' Sconosciuto, and any code other than "P" or "V", throws NotSupportedException.
''' </summary>
Public Module EnumTipoDataIVAExtensions
    <Runtime.CompilerServices.Extension>
    Public Function GetCodice(value As EnumTipoDataIVA) As String
        Select Case value
            Case EnumTipoDataIVA.DataRegistrazione : Return "P"
            Case EnumTipoDataIVA.DataAllocazioneIVA : Return "V"
            Case Else : Throw New NotSupportedException(String.Format("{0} non supportato.", value))
        End Select
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetDescrizione(value As EnumTipoDataIVA) As String
        Select Case value
            Case EnumTipoDataIVA.DataRegistrazione : Return "Data di registrazione"
            Case EnumTipoDataIVA.DataAllocazioneIVA : Return "Data di allocazione IVA"
            Case Else : Throw New NotSupportedException(String.Format("{0} non supportato.", value))
        End Select
    End Function

    ''' <summary>
    ''' The value it is called on only lets this be used as an extension method, and it appears in
    ''' the error message. The result depends on codice alone.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function CodiceToEnum(value As EnumTipoDataIVA, codice As String) As EnumTipoDataIVA
        Select Case codice
            Case "P" : Return EnumTipoDataIVA.DataRegistrazione
            Case "V" : Return EnumTipoDataIVA.DataAllocazioneIVA
            Case Else : Throw New NotSupportedException(String.Format("{0} non supportato.", value))
        End Select
    End Function
End Module
