' Abstract base for scanner devices. Subclasses supply a ScanDeviceConfig and the asynchronous
' open, close and configure operations. While running, they pass each scanned tag ID to EmitTag,
' which logs it in hex and dispatches it through ApplicationMessenger. GetDescriptors uses
' reflection to list the concrete subclasses in this assembly that carry both required attributes,
' so callers can offer them by name and create them from the returned Type.
Imports System.Reflection

Imports Valtatia.Logging

Public MustInherit Class Device
    Implements IDisposable

    ''' <summary>
    ''' Pairs a device's display name and description with its Type, as built by GetDescriptors.
    ''' </summary>
    Public Class Descriptor
        Private _Name As String
        Private _Description As String
        Private _Type As Type

        Public ReadOnly Property Name As String
            Get
                Return Me._Name
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return Me._Description
            End Get
        End Property
        Public ReadOnly Property Type As Type
            Get
                Return Me._Type
            End Get
        End Property

        Public Sub New(strName As String, strDescription As String, tType As Type)
            Me._Name = strName
            Me._Description = strDescription
            Me._Type = tType
        End Sub
    End Class
    ''' <summary>
    ''' Set once Dispose(Boolean) has run, so a second Dispose call does nothing.
    ''' </summary>
    Private m_blnDisposed As Boolean

    Public MustOverride Property ScanDeviceConfig As ScanDeviceConfig
    Public MustOverride Function OpenDevice() As Task
    Public MustOverride Function CloseDevice() As Task
    Public MustOverride Function ConfigureDevice(fOwner As IWin32Window) As Task(Of Boolean)

    Protected Sub New()
    End Sub

    Protected Sub EmitTag(abytTagID() As Byte)
        Log.LogDebug("Device", $"Obtained tag ID {modHelpers.BytesToHexString(abytTagID)}")

        ' The tag bytes go to ApplicationMessenger unchanged; the second argument is always -1
        ' from this base class.
        ApplicationMessenger.DispatchSharedTagScanned(abytTagID, -1)
    End Sub

    ''' <summary>
    ''' Hook for subclasses to release their resources; it runs only once, from an explicit Dispose.
    ''' </summary>
    Protected Overridable Sub OnDispose()
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If (Me.m_blnDisposed.Equals(False)) Then
            If (disposing) Then
                OnDispose()
            End If

            Me.m_blnDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    'Shared Methods:

    Public Shared Function GetDescriptors() As List(Of Descriptor)
        Dim alResults As New List(Of Descriptor)

        ' Only non-abstract classes that derive from Device and live in the same assembly as
        ' Device qualify.
        For Each tScanDeviceType As Type In System.Reflection.Assembly.GetAssembly(GetType(Device)).GetTypes.Where(Function(t) (t.IsClass) AndAlso (t.IsAbstract.Equals(False)) AndAlso (t.IsSubclassOf(GetType(Device))))
            Dim atbScannerDeviceAttribute As ScannerDeviceAttribute = tScanDeviceType.GetCustomAttribute(Of ScannerDeviceAttribute)
            Dim atbDescriptionAttribute As ComponentModel.DescriptionAttribute = tScanDeviceType.GetCustomAttribute(Of ComponentModel.DescriptionAttribute)

            ' A type missing either attribute is skipped silently, so it never appears in the
            ' list.
            If ((atbScannerDeviceAttribute IsNot Nothing) AndAlso (atbDescriptionAttribute IsNot Nothing)) Then
                alResults.Add(New Descriptor(atbScannerDeviceAttribute.Name, atbDescriptionAttribute.Description, tScanDeviceType))
            End If
        Next

        Return alResults
    End Function
End Class
