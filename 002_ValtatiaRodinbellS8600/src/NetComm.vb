Imports System.Text

''' <summary>
''' The network module's configuration datagram: a 16-byte flag, the command, the device MAC, the
''' PC MAC, the data length and the data. A Get reply's data holds the hardware block (74 bytes)
''' and then one 65-byte block per port.
''' </summary>
Friend Class NetComm

#Region "Constants"
    Private Const FLAG_LENGTH As Integer = 16
    Private Const HEADER_LENGTH As Integer = 30
    Private Const DATAGRAM_LENGTH As Integer = 285
    Private Const HW_CONFIG_LENGTH As Integer = 74
    Private Const PORT_CONFIG_LENGTH As Integer = 65
#End Region

    Public Enum CommandEnum As Byte
        [Set] = &H1
        [Get] = &H2
        Reset = &H3
        Search = &H4
        AckSet = &H81
        AckGet = &H82
        AckReset = &H83
        AckSearch = &H84
    End Enum

    ''' <summary>
    ''' One serial port's network side, as the device reports it.
    ''' </summary>
    Public Class PortConfig
        Public Property PortEnabled As Boolean

        Public Property NetMode As NetCommModeEnum

        Public Property NetPort As UShort
    End Class

    Public Property Flag As String

    Public Property Command As CommandEnum

    Public Property DeviceMac As Byte()

    Public Property Port1Config As New PortConfig()

    Public Property Port2Config As New PortConfig()

    Public Sub New(strFlag As String, ceCommand As CommandEnum, Optional abytDeviceMac As Byte() = Nothing)
        Me.Flag = strFlag
        Me.Command = ceCommand
        Me.DeviceMac = If(abytDeviceMac, New Byte(5) {})
    End Sub

    Public Function Serialize() As Byte()
        Dim abytData As Byte() = New Byte(DATAGRAM_LENGTH - 1) {}
        Dim abytFlag As Byte() = Encoding.ASCII.GetBytes(Me.Flag)

        Array.Copy(abytFlag, abytData, Math.Min(abytFlag.Length, FLAG_LENGTH - 1))
        abytData(FLAG_LENGTH) = Me.Command
        Array.Copy(Me.DeviceMac, 0, abytData, FLAG_LENGTH + 1, 6)

        If Me.Command = CommandEnum.AckGet Then
            abytData(HEADER_LENGTH - 1) = CByte(HW_CONFIG_LENGTH + 2 * PORT_CONFIG_LENGTH)
            WritePort(Me.Port1Config, abytData, HEADER_LENGTH + HW_CONFIG_LENGTH)
            WritePort(Me.Port2Config, abytData, HEADER_LENGTH + HW_CONFIG_LENGTH + PORT_CONFIG_LENGTH)
        End If

        Return abytData
    End Function

    ''' <summary>
    ''' Gives Nothing for a datagram too short for the header, with another flag, or a Get reply
    ''' too short for both ports.
    ''' </summary>
    Public Shared Function Deserialize(abytData As Byte()) As NetComm
        If abytData Is Nothing OrElse abytData.Length < HEADER_LENGTH Then Return Nothing

        Dim strFlag As String = Encoding.ASCII.GetString(abytData, 0, FLAG_LENGTH).TrimEnd(ChrW(0))

        If strFlag <> S8600Discovery.CONFIG_FLAG_OLD AndAlso strFlag <> S8600Discovery.CONFIG_FLAG_NEW Then Return Nothing

        Dim abytMac As Byte() = New Byte(5) {}
        Array.Copy(abytData, FLAG_LENGTH + 1, abytMac, 0, 6)

        Dim ncResult As New NetComm(strFlag, CType(abytData(FLAG_LENGTH), CommandEnum), abytMac)

        If ncResult.Command = CommandEnum.AckGet Then
            Dim intPortsOffset As Integer = HEADER_LENGTH + HW_CONFIG_LENGTH

            If abytData(HEADER_LENGTH - 1) < HW_CONFIG_LENGTH + 2 * PORT_CONFIG_LENGTH OrElse abytData.Length < intPortsOffset + 2 * PORT_CONFIG_LENGTH Then Return Nothing

            ncResult.Port1Config = ReadPort(abytData, intPortsOffset)
            ncResult.Port2Config = ReadPort(abytData, intPortsOffset + PORT_CONFIG_LENGTH)
        End If

        Return ncResult
    End Function

    ''' <summary>
    ''' A port block holds its index, enable flag, net mode, random-port flag, then the port in
    ''' little-endian order.
    ''' </summary>
    Private Shared Function ReadPort(abytData As Byte(), intOffset As Integer) As PortConfig
        Return New PortConfig() With {
            .PortEnabled = abytData(intOffset + 1) <> 0,
            .NetMode = CType(abytData(intOffset + 2), NetCommModeEnum),
            .NetPort = BitConverter.ToUInt16(abytData, intOffset + 4)
        }
    End Function

    Private Shared Sub WritePort(pcPort As PortConfig, abytData As Byte(), intOffset As Integer)
        abytData(intOffset + 1) = CByte(If(pcPort.PortEnabled, 1, 0))
        abytData(intOffset + 2) = pcPort.NetMode
        abytData(intOffset + 4) = CByte(pcPort.NetPort And &HFF)
        abytData(intOffset + 5) = CByte(pcPort.NetPort >> 8)
    End Sub
End Class
