' Stand-in for the Intermec BRI SDK (Intermec.DataCollection.RFID), which no registry serves.
' Only the members that SyraRix calls. It talks to the Intermec device stand-in (stubs/Devices,
' "intermec") on TCP port 2189 with BRI-like lines: "ATTRIB ANTS=1,2", "READ", "READ STOP",
' each answered "OK>", and "EVT:TAG <hex>" events while reading.
Imports System.Windows.Forms

Namespace Intermec.DataCollection.RFID

    Public Class ReaderAttributes
        Private ReadOnly m_brReader As BRIReader
        Private m_aapAntennaSequence As AntennaPair() = {New AntennaPair(1, 1)}
        Private m_aintFieldStrengthDB As Integer() = {30, 30, 30, 30}

        Public Enum EnableDisable
            Disable
            Enable
        End Enum

        Public Class AntennaPair
            Public ReadOnly Property Transmit As Integer
            Public ReadOnly Property Receive As Integer

            Public Sub New(intTransmit As Integer, intReceive As Integer)
                Me.Transmit = intTransmit
                Me.Receive = intReceive
            End Sub
        End Class

        Friend Sub New(brReader As BRIReader)
            m_brReader = brReader
        End Sub

        Public Property AntennaSequence As AntennaPair()
            Get
                Return m_aapAntennaSequence
            End Get
            Set(value As AntennaPair())
                m_brReader.Execute("ATTRIB ANTS=" & String.Join(",", value.Select(Function(ap) ap.Transmit)))
                m_aapAntennaSequence = value
            End Set
        End Property

        Public Property FieldStrengthDB As Integer()
            Get
                Return m_aintFieldStrengthDB
            End Get
            Set(value As Integer())
                m_brReader.Execute("ATTRIB FIELDSTRENGTH=" & String.Join(",", value))
                m_aintFieldStrengthDB = value
            End Set
        End Property

        ''' <summary>
        ''' RFIDTagType, ReadTries and DenseReaderMode only store their values in this stub and send
        ''' no ATTRIB command to the device, unlike the SDK, whose reader attributes are applied to
        ''' the reader.
        ''' </summary>
        Public Property RFIDTagType As BRIReader.RFIDTagTypes
        Public Property ReadTries As Integer
        Public Property DenseReaderMode As EnableDisable
    End Class

    Public Class EVTADV_Tag_EventArgs
        Inherits EventArgs

        Public ReadOnly Property Tag As String

        Public Sub New(strTag As String)
            Me.Tag = strTag
        End Sub
    End Class

    Public Class BRIReader
        Implements IDisposable

        Public Const BRI_PORT As Integer = 2189

        Public Enum RFIDTagTypes
            ISO18000_6B
            ISO18000_6C
        End Enum

        <Flags()>
        Public Enum TagReportOptions
            None = 0
            FirstAntenna = 1
            BestAntenna = 2
        End Enum

        Public Delegate Sub TagEventHandler(sender As Object, e As EVTADV_Tag_EventArgs)

        Public Event EventHandlerTag As TagEventHandler

        Public ReadOnly Property Attributes As ReaderAttributes
        Public Property AutoPollTriggerEvents As Boolean

        Private ReadOnly m_lcConnection As LineConnection
        Private ReadOnly m_qReplies As New Concurrent.BlockingCollection(Of String)

        ''' <summary>
        ''' Connects at once to the host of a "tcp://host" URI.
        ''' </summary>
        Public Sub New(cOwner As Control, strReaderURI As String)
            ' The owner control is ignored in this stub, so EventHandlerTag is raised on the
            ' background receiver thread, whereas the SDK uses that control to raise its events on
            ' the control's thread.
            m_lcConnection = New LineConnection(New Uri(strReaderURI).Host, BRI_PORT, 3000)
            Me.Attributes = New ReaderAttributes(Me)
            Dim tReceiver As New Thread(AddressOf Receive) With {.IsBackground = True}
            tReceiver.Start()
        End Sub

        Friend Sub Execute(strCommand As String)
            m_lcConnection.SendLine(strCommand)
            Dim strReply As String = Nothing
            If Not m_qReplies.TryTake(strReply, 3000) OrElse strReply <> "OK>" Then Throw New IOException("BRI command failed: " & strCommand)
        End Sub

        Public Function StartReadingTags(troOptions As TagReportOptions) As Boolean
            Execute("READ")
            Return True
        End Function

        Public Function StopReadingTags() As Boolean
            Execute("READ STOP")
            Return True
        End Function

        Private Sub Receive()
            Try
                Do
                    Dim strLine As String = m_lcConnection.ReadLine()
                    If strLine Is Nothing Then Exit Do

                    If strLine.StartsWith("EVT:TAG ") Then
                        RaiseEvent EventHandlerTag(Me, New EVTADV_Tag_EventArgs(strLine.Substring(8)))
                    Else
                        m_qReplies.Add(strLine)
                    End If
                Loop
            Catch
                ' The connection was closed.
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_lcConnection.Dispose()
        End Sub
    End Class

End Namespace
