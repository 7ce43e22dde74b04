Namespace AppFX.Utils
Public Class EnumUtils
  ''' <summary>
  ''' Permette di tornare una lista di valori enumerati per un Enum generico in input
  ''' </summary>
  ''' <typeparam name="T">Tipo Enum generico</typeparam>
  ''' <returns>Ritorna un IEnumerable su cui è possibile iterare i valori dell'Enum generico T</returns>
  Public Shared Function GetEnumsValuesAsEnumerable(Of T As Structure)() As IEnumerable(Of T)
    ' Values come in Enum.GetValues order, sorted by magnitude; aliases sharing a value appear
    ' more than once.
    Return From Item As T In [Enum].GetValues(GetType(T))
  End Function

  ''' <summary>
  ''' Permette di scorporare gli eventuali flag associati ad un enum
  ''' </summary>
  ''' <param name="values">valuore dell'enumeration su cui estrarre i singoli membri nel caso siano flag</param>
  ''' <returns>Lista dei valori che sono flaggati nella in input  </returns>
  Public Shared Iterator Function GetFlags(values As [Enum]) As IEnumerable(Of [Enum])
    For Each value As [Enum] In [Enum].[GetValues](values.[GetType]()).Cast(Of [Enum])()
      ' Zero is skipped because HasFlag(0) is always true. Combined members are yielded too when
      ' all their bits are set. With members 1, 2 and 4, the value 5 yields 1 and 4.
      If Convert.ToInt32(value) <> 0 AndAlso values.HasFlag(value) Then
        Yield value
      End If
    Next
  End Function
End Class
End Namespace
