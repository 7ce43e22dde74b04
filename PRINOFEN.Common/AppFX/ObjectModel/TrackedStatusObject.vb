' Adds a persistence state to tracked objects so callers know whether an object must be inserted,
' updated or left alone. A new instance starts as Nuovo. Each change notification from
' TrackedObject calls OnPropertyChanged, which moves NonCambiato to Modificato. The state only
' returns to NonCambiato through ImpostaStatoPersistenzaANonCambiato, after loading or saving.
Namespace AppFX.ObjectModel
    Public MustInherit Class TrackedStatusObject
        Inherits TrackedObject

#Region "Membri privati di appoggio"

        Private _StatoPersistenza As EnStatoPersistenza

#End Region

#Region "Costructor"
        Protected Sub New()
            MyBase.New()

            ' Writing the field through the property raises no notification, so this does not
            ' count as a change.
            StatoPersistenza = EnStatoPersistenza.Nuovo
        End Sub

#End Region

#Region "Metodi e Proprietà pubbliche della classe"

        ''' <summary>
        ''' Stato di persistenza dell'oggetto rispetto al DB
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property StatoPersistenza() As EnStatoPersistenza
            Get
                Return _StatoPersistenza
            End Get
            Set(ByVal value As EnStatoPersistenza)
                _StatoPersistenza = value
            End Set
        End Property

#End Region

#Region "Metodi protetti della classe"

        Protected Sub ImpostaStatoPersistenzaAModificato()
            ' Only NonCambiato moves. A Nuovo object stays Nuovo so it is still inserted, and an
            ' Eliminato one keeps its deletion.
            If StatoPersistenza = EnStatoPersistenza.NonCambiato Then
                StatoPersistenza = EnStatoPersistenza.Modificato
            End If
        End Sub

#End Region

#Region "Metodi pubblici della classe"

        ''' <summary>
        ''' Imposta lo stato di persistenza del cliente a NonCambiato
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ImpostaStatoPersistenzaANonCambiato()
            StatoPersistenza = EnStatoPersistenza.NonCambiato
        End Sub

#End Region

#Region "Metodi overrides"

        ''' <summary>
        ''' TrackedObject runs this before raising PropertyChanged, and only when tracking is not
        ''' suspended and, in SetValueAndNotify, the value really changed.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged()
            MyBase.OnPropertyChanged()

            ImpostaStatoPersistenzaAModificato()
        End Sub

#End Region

        Public Enum EnStatoPersistenza
            NonCambiato
            Nuovo
            Modificato
            Eliminato
        End Enum

    End Class
End Namespace
