' Base settings class for a scan device, holding a Name that raises PropertyChanged only when it
' actually changes.
Imports System.ComponentModel

Public MustInherit Class ScanDeviceConfig
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private m_strName As String

    Public Property Name As String
        Get
            Return Me.m_strName
        End Get
        Set(value As String)
            ' Object.Equals treats two Nothing values as equal, so setting the same name again, or
            ' Nothing over Nothing, raises no event.
            If (Object.Equals(Me.m_strName, value).Equals(False)) Then
                Me.m_strName = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Name)))
            End If
        End Set
    End Property
End Class
