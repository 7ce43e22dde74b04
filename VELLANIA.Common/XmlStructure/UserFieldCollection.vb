Namespace XmlStructure

    ''' <summary>Una collezione di campi utente</summary>
    Public Class UserFieldCollection
        Implements IEnumerable(Of UserFieldCollection.UserField)

        '''<summary>Una collezione di coppie.</summary>
        Private Fields As Dictionary(Of String, UserField)

        ''' <summary>Inizializza la collezione.</summary>
        Public Sub New()
            ' Field IDs are matched case-insensitively, so IDs differing only in case refer to the
            ' same field.
            Fields = New Dictionary(Of String, UserField)(StringComparer.InvariantCultureIgnoreCase)
        End Sub

        ''' <summary>Enumeratore.</summary>
        Friend Function GetEnumerator() As IEnumerator(Of UserField) Implements IEnumerable(Of UserField).GetEnumerator
            ' Yields the values only. Enumeration order follows the Dictionary and is not
            ' guaranteed. Changing the collection while enumerating throws.
            Return (From Field In Fields Select Field.Value).GetEnumerator
        End Function

        ''' <inheritdoc/>
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>Immette un valore in un campo utente.</summary>
        ''' <typeparam name="T">Tipo di dato del campo utente.</typeparam>
        ''' <param name="fieldID">C_IB1_IBCDERV5_NOMECAMPOUTENTE.</param>
        ''' <param name="value">Il valore del campo.</param>
        Public Sub SetValue(Of T)(ByVal fieldID As String, ByVal value As T)
            ' The first call fixes the field's type. Later calls must use exactly the same T,
            ' otherwise they throw and the stored value is unchanged. An existing field keeps the
            ' ID casing of its first call.
            Dim field As UserField = Nothing
            If Fields.TryGetValue(fieldID, field) Then
                If field.DataType IsNot GetType(T) Then
                    Throw New ApplicationException(String.Format("Campo utente {0}, valore {1}: tipo errato.", fieldID, value))
                End If
                field.Value = value
            Else
                Fields.Add(fieldID, New UserField(fieldID, GetType(T), value))
            End If
        End Sub

        ''' <summary>Ottiene il valore di un campo utente.</summary>
        ''' <typeparam name="T">Tipo di dato del campo utente.</typeparam>
        ''' <param name="fieldID">C_IB1_IBCDERV5_NOMECAMPOUTENTE.</param>
        ''' <returns>Il valore del campo utente.</returns>
        Public Function GetValue(Of T)(ByVal fieldID As String) As T
            ' An unknown field throws instead of returning a default.
            Dim field As UserField = Nothing
            If Fields.TryGetValue(fieldID, field) Then
                Return CType(field.Value, T)
            Else
                Throw New ApplicationException(String.Format("Campo utente {0}: campo non trovato.", fieldID))
            End If
        End Function

        ''' <summary>Può contenere qualunque campo utente.</summary>
        Friend Class UserField
            ''' <summary>
            ''' An empty or whitespace ID or a missing type is rejected. The value may be Nothing.
            ''' </summary>
            Friend Sub New(ByVal fieldID As String, ByVal dataType As Type, ByVal value As Object)
                If String.IsNullOrWhiteSpace(fieldID) Then Throw New ArgumentNullException("fieldID")
                If dataType Is Nothing Then Throw New ArgumentNullException("dataType")
                _FieldID = fieldID
                _DataType = dataType
                Me.Value = value
            End Sub

            ''' <summary>ID del campo utente.</summary>
            Friend ReadOnly Property FieldID As String

            ''' <summary>Tipo di dato del campo utente.</summary>
            Friend ReadOnly Property DataType As Type

            ''' <summary>Valore contenuto nel campo utente.</summary>
            Friend Property Value As Object
        End Class

    End Class

End Namespace
