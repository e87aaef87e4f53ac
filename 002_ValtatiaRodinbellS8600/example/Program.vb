Imports Valtatia.RodinbellS8600

''' <summary>
''' Finds S8600 readers, then for each: prints its firmware version and temperature and runs an
''' inventory on the antennas asked for.
''' Usage: S8600Example.exe BIND_ADDRESS BROADCAST_ADDRESS [ANTENNAS, e.g. 0,1]
''' </summary>
Module Program

    ''' <summary>
    ''' Returns 2 when the bind or broadcast address is missing, and 0 after every found reader has
    ''' been handled.
    ''' </summary>
    Function Main(astrArgs As String()) As Integer
        If astrArgs.Length < 2 Then
            Console.Error.WriteLine("usage: S8600Example.exe BIND_ADDRESS BROADCAST_ADDRESS [ANTENNAS]")
            Return 2
        End If

        Dim aeAntennas As AntennaEnum = AntennaEnum.AllAntennas
        If astrArgs.Length > 2 Then
            ' Each listed index sets one bit of the mask, so "0,1" gives (1 << 0) Or (1 << 1) = 3.
            ' An entry that is not a number makes CInt throw.
            aeAntennas = 0
            For Each strAntenna As String In astrArgs(2).Split(","c)
                aeAntennas = aeAntennas Or CType(1 << CInt(strAntenna), AntennaEnum)
            Next
        End If

        Dim lstReaders As New List(Of IPEndPoint)
        Dim sdDiscovery As New S8600Discovery(IPAddress.Parse(astrArgs(0)), IPAddress.Parse(astrArgs(1)))
        AddHandler sdDiscovery.DeviceDiscovered, Sub(s, e) lstReaders.Add(e.Endpoint)
        sdDiscovery.SendDiscoveryProbe()
        ' Only readers that answer within these two seconds are counted and queried.
        Threading.Thread.Sleep(2000)

        Console.WriteLine("Found {0} reader(s)", lstReaders.Count)

        ' ToArray copies the list, so a late discovery reply that adds to it cannot disturb this
        ' loop.
        For Each iepReader As IPEndPoint In lstReaders.ToArray()
            Using srReader As New S8600Reader(iepReader)
                srReader.Connect()
                Console.WriteLine("{0}: firmware {1}, temperature {2} C", iepReader, srReader.GetFirmwareVersion(), srReader.GetReaderTemperature())

                ' BitConverter.ToString writes the EPC as "E2-00-…", and removing the dashes
                ' leaves "E200…".
                AddHandler srReader.TagDiscovered, Sub(s, e) Console.WriteLine("  EPC {0} antenna {1} RSSI {2}", BitConverter.ToString(e.Tag.TagEPC).Replace("-", ""), e.Tag.AntennaIndex, e.Tag.Rssi)
                srReader.PerformInventory(aeAntennas)
                srReader.Disconnect()
            End Using
        Next

        Return 0
    End Function

End Module
