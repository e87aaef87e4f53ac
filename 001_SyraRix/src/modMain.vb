Imports Valtatia.Logging

''' <summary>
''' The program's start: loads the settings, creates its parts, runs the message loop until Exit
''' is chosen in the tray menu, then disposes them.
''' </summary>
Public Module modMain

    Public Settings As clsSettings

    Private WithEvents m_amMessenger As ApplicationMessenger

    Private ReadOnly m_lstScanDevices As New List(Of Device)

    <STAThread>
    Public Sub Main()
        ' Defaults are used when neither the settings file nor its backup can be read.
        Try
            Settings = clsSettings.LoadSettings()
        Catch
            Settings = New clsSettings()
        End Try

        Log.AddListener(New VisualStudioLogListener())

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Using rmReader As New ReaderManager(),
              uiManager As New UIManager(),
              omOutput As New OutputManager(),
              smSound As New SoundManager(),
              hmHotkeys As New HotkeyManager(),
              smStats As New StatsManager()

            m_amMessenger = New ApplicationMessenger()
            OpenScanDevices()

            rmReader.StartReader()

            Application.Run()

            m_amMessenger.Dispose()
            CloseScanDevices()
        End Using
    End Sub

    ''' <summary>
    ''' Creates the device whose configuration type fits the given one, or Nothing when no device
    ''' takes it.
    ''' </summary>
    Public Function CreateScanDevice(sdcConfig As ScanDeviceConfig) As Device
        For Each dDescriptor As Device.Descriptor In Device.GetDescriptors()
            Dim dDevice As Device = CType(Activator.CreateInstance(dDescriptor.Type), Device)

            Try
                dDevice.ScanDeviceConfig = sdcConfig
                Return dDevice
            Catch ex As InvalidCastException
                dDevice.Dispose()
            End Try
        Next

        Return Nothing
    End Function

    Private Sub OpenScanDevices()
        For Each sdcConfig As ScanDeviceConfig In Settings.ScanDevices
            Dim dDevice As Device = CreateScanDevice(sdcConfig)

            If dDevice IsNot Nothing Then
                Try
                    dDevice.OpenDevice()
                Catch ex As Exception
                    Log.LogError("modMain", "Failed to open scanner " & sdcConfig.Name, ex)
                End Try

                m_lstScanDevices.Add(dDevice)
            End If
        Next
    End Sub

    Private Sub CloseScanDevices()
        For Each dDevice As Device In m_lstScanDevices
            Try
                dDevice.CloseDevice()
            Catch
            End Try

            dDevice.Dispose()
        Next

        m_lstScanDevices.Clear()
    End Sub

    ''' <summary>
    ''' The settings window raises this when the scanner list changed too, so the scanners are
    ''' opened again from the saved list.
    ''' </summary>
    Private Sub m_amMessenger_ConnectionSettingsChanged(sender As Object, e As EventArgs) Handles m_amMessenger.ConnectionSettingsChanged
        CloseScanDevices()
        OpenScanDevices()
    End Sub

End Module
