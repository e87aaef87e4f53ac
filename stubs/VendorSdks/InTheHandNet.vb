' Stand-in for InTheHand.Net.Bluetooth. The one version that NuGet serves lacks BeginConnect and
' EndConnect and drives only Windows' Bluetooth stack. Only the members that SyraRix calls.
' Its radio is the BLUETOOTH_RADIO environment variable, a list of scanner stand-ins on loopback:
' "ADDRESS,Name,TcpPort;ADDRESS,Name,TcpPort". A connection to an address reaches that port on
' 127.0.0.1; a device that does not answer fails after a page timeout, as a radio does.
Namespace InTheHand.Net

    Public Class BluetoothAddress
        Private ReadOnly m_strAddress As String

        Private Sub New(strAddress As String)
            m_strAddress = strAddress
        End Sub

        ''' <summary>
        ''' Takes twelve hex digits, with or without colons.
        ''' </summary>
        Public Shared Function Parse(strAddress As String) As BluetoothAddress
            Dim strDigits As String = strAddress.Replace(":", "").ToUpperInvariant()
            If strDigits.Length <> 12 OrElse Not strDigits.All(Function(c) Uri.IsHexDigit(c)) Then Throw New FormatException("Not a Bluetooth address: " & strAddress)
            Return New BluetoothAddress(strDigits)
        End Function

        Public Overrides Function ToString() As String
            Return m_strAddress
        End Function
    End Class

End Namespace

Namespace InTheHand.Net.Sockets

    Public Class BluetoothDeviceInfo
        Public ReadOnly Property DeviceName As String
        Public ReadOnly Property DeviceAddress As BluetoothAddress

        Friend ReadOnly Property Port As Integer

        Friend Sub New(strName As String, baAddress As BluetoothAddress, intPort As Integer)
            Me.DeviceName = strName
            Me.DeviceAddress = baAddress
            Me.Port = intPort
        End Sub
    End Class

    Public Class BluetoothClient
        Implements IDisposable

        Private Const PAGE_TIMEOUT_MS As Integer = 1000

        Private ReadOnly m_tcClient As New TcpClient()

        Public ReadOnly Property Connected As Boolean
            Get
                Return m_tcClient.Connected
            End Get
        End Property

        Public Function DiscoverDevices() As BluetoothDeviceInfo()
            Dim lstDevices As New List(Of BluetoothDeviceInfo)

            For Each strEntry As String In If(Environment.GetEnvironmentVariable("BLUETOOTH_RADIO"), "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim astrFields() As String = strEntry.Split(","c)
                lstDevices.Add(New BluetoothDeviceInfo(astrFields(1), BluetoothAddress.Parse(astrFields(0)), Integer.Parse(astrFields(2))))
            Next

            Return lstDevices.ToArray()
        End Function

        ''' <summary>
        ''' The service is not looked at: each scanner stand-in offers one serial port service.
        ''' </summary>
        Public Function BeginConnect(baAddress As BluetoothAddress, gService As Guid, acCallback As AsyncCallback, objState As Object) As IAsyncResult
            Dim tConnect As New Tasks.Task(Sub(o) ConnectCore(baAddress), objState)
            tConnect.ContinueWith(Sub(t) acCallback?.Invoke(t))
            tConnect.Start()
            Return tConnect
        End Function

        Public Sub EndConnect(arResult As IAsyncResult)
            DirectCast(arResult, Tasks.Task).GetAwaiter().GetResult()
        End Sub

        Private Sub ConnectCore(baAddress As BluetoothAddress)
            Dim bdiDevice As BluetoothDeviceInfo = DiscoverDevices().FirstOrDefault(Function(d) d.DeviceAddress.ToString() = baAddress.ToString())

            Try
                If bdiDevice Is Nothing Then Throw New SocketException(SocketError.TimedOut)
                m_tcClient.Connect(System.Net.IPAddress.Loopback, bdiDevice.Port)
            Catch
                Thread.Sleep(PAGE_TIMEOUT_MS)
                Throw
            End Try
        End Sub

        Public Function GetStream() As NetworkStream
            Return m_tcClient.GetStream()
        End Function

        Public Sub Close()
            m_tcClient.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_tcClient.Close()
        End Sub
    End Class

End Namespace
