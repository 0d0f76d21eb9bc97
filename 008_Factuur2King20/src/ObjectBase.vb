' Base class that gives derived classes one PropertyChanged event for data binding; subclasses
' call OnPropertyChanged with a property name to notify listeners.
Imports System.ComponentModel

Public Class ObjectBase
    Implements INotifyPropertyChanged

#Region "Property changed"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

#End Region
End Class
