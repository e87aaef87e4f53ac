''' <summary>
''' Attribute holding a device's display name, which is set once in the constructor.
''' </summary>
Public Class ScannerDeviceAttribute
    Inherits Attribute
    Public ReadOnly Property Name As String

    ''' <summary>
    ''' Create a new ScannerDevice descriptor
    ''' </summary>
    ''' <param name="strName">Name of the Device, as it will displayed to the user</param>
    Public Sub New(ByVal strName As String)
        Me.Name = strName
    End Sub
End Class
