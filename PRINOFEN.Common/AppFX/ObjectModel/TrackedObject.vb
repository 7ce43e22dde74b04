Imports System.ComponentModel

Namespace AppFX.ObjectModel
    ''' <summary>
    ''' Base for objects that raise PropertyChanged. Notifications can be switched off, for example
    ''' while filling fields from storage.
    ''' </summary>
    Public MustInherit Class TrackedObject
        Implements INotifyPropertyChanged

#Region "Membri privati funzionali"
        Private _TrackingSuspended As Boolean
#End Region

#Region "Costructor"
        Protected Sub New()

        End Sub

#End Region

#Region "Metodi e Events pubblici della classe"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Metodi protetti della classe"

        ''' <summary>
        ''' Hook run just before each PropertyChanged. It never runs while tracking is suspended.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged()

        End Sub

        ''' <summary>
        ''' Raises the event even when the value did not change, since no comparison is made here.
        ''' </summary>
        Protected Sub NotifyByName(info As [String])
            'Controlla prima la variabile di sospensione, quindi offre la 
            'possibilità di sovrascrivere il metodo OnPropertyChanged.
            If Not _TrackingSuspended Then
                OnPropertyChanged()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
            End If
        End Sub

        Protected Sub SetValueAndNotify(Of T)(info As [String], ByRef currentValue As T, _
            newValue As T)
            'Solo se il valore è cambiato, aggiorna il valore corrente e le chiamate 
            'per la notifica.
            'Aneche in questo caso, la variabile di sospensione include nel controllo
            'e offre una possibilità di sovrascrittura di OnPropertyChanged.
            If _TrackingSuspended Then
                ' The value is still stored, but neither the hook nor the event runs, so these
                ' assignments do not count as changes.
                currentValue = newValue
                Return
            End If

            ' Default comparer: Nothing equals Nothing, and reference types without an Equals
            ' override compare by reference.
            If Not EqualityComparer(Of T).[Default].Equals(currentValue, newValue) Then
                currentValue = newValue
                OnPropertyChanged()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
            End If
        End Sub

#End Region

#Region "Metodi Public per la gestione della classe"

        ''' <summary>
        ''' This is a flag, not a counter. One ResumeTracking re-enables tracking after any number
        ''' of SuspendTracking calls, and it raises nothing for changes made meanwhile.
        ''' </summary>
        Public Sub SuspendTracking()
            _TrackingSuspended = True
        End Sub

        Public Sub ResumeTracking()
            _TrackingSuspended = False
        End Sub

#End Region

    End Class
End Namespace
