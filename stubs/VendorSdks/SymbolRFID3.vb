' Stand-in for the Zebra reader SDK (Symbol.RFID3), which no registry serves. Only the members
' that SyraRix calls. It talks to the Zebra device stand-in (stubs/Devices, "zebra") over TCP:
' "START" makes the device report each tag in range as "TAG <hex> <antenna>" lines, "STOP" ends
' that.
Namespace Symbol.RFID3

    Public Class RFIDReader
        Public Const DEFAULT_PORT As UInteger = 5084

        Private ReadOnly m_strHost As String
        Private ReadOnly m_uintPort As UInteger
        Private ReadOnly m_uintTimeoutMs As UInteger
        Private m_lcConnection As LineConnection
        Private m_tReceiver As Thread

        Public ReadOnly Property Events As New Events()
        Public ReadOnly Property Actions As New ActionsType(Me)

        ''' <summary>
        ''' A port of 0 means the device's default port.
        ''' </summary>
        Public Sub New(strHost As String, uintPort As UInteger, uintTimeoutMs As UInteger)
            m_strHost = strHost
            m_uintPort = If(uintPort = 0UI, DEFAULT_PORT, uintPort)
            m_uintTimeoutMs = uintTimeoutMs
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_lcConnection IsNot Nothing AndAlso m_lcConnection.Connected
            End Get
        End Property

        Public Sub Connect()
            m_lcConnection = New LineConnection(m_strHost, CInt(m_uintPort), CInt(m_uintTimeoutMs))
            m_lcConnection.ReadLine()
        End Sub

        Public Sub Disconnect()
            If m_lcConnection IsNot Nothing Then
                m_lcConnection.Dispose()
                m_lcConnection = Nothing
            End If
        End Sub

        Private Sub Receive(objConnection As Object)
            Dim lcConnection As LineConnection = DirectCast(objConnection, LineConnection)

            Try
                Do
                    Dim astrFields() As String = lcConnection.ReadLine().Split(" "c)

                    If astrFields(0) = "TAG" Then Events.OnRead(Me, astrFields(1), UShort.Parse(astrFields(2)))
                Loop
            Catch
                ' The connection was closed.
            End Try
        End Sub

        Public Class ActionsType
            Private ReadOnly m_rrReader As RFIDReader

            Friend Sub New(rrReader As RFIDReader)
                m_rrReader = rrReader
            End Sub

            Public ReadOnly Property Inventory As New InventoryType(Me)

            Public Class InventoryType
                Private ReadOnly m_atActions As ActionsType

                Friend Sub New(atActions As ActionsType)
                    m_atActions = atActions
                End Sub

                Public Sub Perform()
                    Dim rrReader As RFIDReader = m_atActions.m_rrReader
                    rrReader.m_lcConnection.SendLine("START")
                    If rrReader.m_tReceiver Is Nothing OrElse Not rrReader.m_tReceiver.IsAlive Then
                        rrReader.m_tReceiver = New Thread(AddressOf rrReader.Receive) With {.IsBackground = True}
                        rrReader.m_tReceiver.Start(rrReader.m_lcConnection)
                    End If
                End Sub

                Public Sub [Stop]()
                    m_atActions.m_rrReader.m_lcConnection.SendLine("STOP")
                End Sub
            End Class
        End Class
    End Class

    Public Class TagData
        Public Property TagID As String
        Public Property AntennaID As UShort
    End Class

    Public Class ReadEventData
        Public Property TagData As TagData
    End Class

    Public Class Events
        Public Delegate Sub ReadNotifyHandler(sender As Object, e As ReadEventArgs)

        Public Event ReadNotify As ReadNotifyHandler

        Public Property AttachTagDataWithReadEvent As Boolean

        Friend Sub OnRead(sender As Object, strTagID As String, ushAntenna As UShort)
            Dim tdData As TagData = If(AttachTagDataWithReadEvent, New TagData() With {.TagID = strTagID, .AntennaID = ushAntenna}, Nothing)
            RaiseEvent ReadNotify(sender, New ReadEventArgs(New ReadEventData() With {.TagData = tdData}))
        End Sub

        Public Class ReadEventArgs
            Inherits EventArgs

            Public ReadOnly Property ReadEventData As ReadEventData

            Public Sub New(redData As ReadEventData)
                Me.ReadEventData = redData
            End Sub
        End Class
    End Class

End Namespace
