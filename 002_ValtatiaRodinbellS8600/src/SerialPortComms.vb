Imports System.IO.Ports

''' <summary>
''' Serial connection to one reader.
''' </summary>
Friend Class SerialPortComms
    Inherits ReaderConnection

    Private m_spPort As SerialPort
    Private m_blnDisposed As Boolean

    Public Overrides ReadOnly Property Connected As Boolean
        Get
            ' The Nothing check makes Connected report False after Dispose, rather than throwing.
            Return m_spPort IsNot Nothing AndAlso m_spPort.IsOpen
        End Get
    End Property

    Public Sub New(strPort As String, intBaudRate As Integer, pParity As Parity, intDataBits As Integer, sbStopBits As StopBits)
        ' Creating the SerialPort does not open it; the port is opened only by Connect.
        m_spPort = New SerialPort(strPort, intBaudRate, pParity, intDataBits, sbStopBits)
    End Sub

    Public Overrides Sub Connect()
        If Not m_spPort.IsOpen Then m_spPort.Open()

        ' This also runs when the port was already open. It drops any bytes left from earlier
        ' traffic, so the next Read sees only replies to what is written afterwards.
        m_spPort.DiscardInBuffer()
    End Sub

    Public Overrides Sub Disconnect()
        If m_spPort.IsOpen Then m_spPort.Close()
    End Sub

    Public Overrides Function Read(intNumBytes As Integer, tsTimeout As TimeSpan) As Byte()
        Dim abytData As Byte() = New Byte(intNumBytes - 1) {}
        Dim intBytesReadTotal As Integer

        ' The timeout applies to each Read call, not to the whole loop. With 10 bytes asked and
        ' 500 ms, five pieces arriving 400 ms apart still succeed after 2 seconds.
        m_spPort.ReadTimeout = CInt(tsTimeout.TotalMilliseconds)

        Try
            Do While intBytesReadTotal < intNumBytes
                ' SerialPort.Read may return fewer bytes than asked for, so the offset advances by
                ' what actually arrived.
                intBytesReadTotal += m_spPort.Read(abytData, intBytesReadTotal, intNumBytes - intBytesReadTotal)
            Loop
        Catch ex As System.TimeoutException
            ' Bytes already received are discarded. The serial timeout is kept as the inner
            ' exception of the TimeoutException the base class promises.
            Throw New TimeoutException("Did not receive expected data from serial port", ex)
        End Try

        Return abytData
    End Function

    Public Overrides Sub Write(abytData As Byte())
        m_spPort.Write(abytData, 0, abytData.Length)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The flag makes a second Dispose do nothing.
        If Not m_blnDisposed Then
            If disposing AndAlso m_spPort IsNot Nothing Then
                m_spPort.Dispose()
                m_spPort = Nothing
            End If

            m_blnDisposed = True
        End If
    End Sub
End Class
