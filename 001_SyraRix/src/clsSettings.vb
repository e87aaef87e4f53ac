' Holds the reader, antenna, output and hot-key settings and persists them as XML under the
' machine-wide application data folder. SaveSettings serializes the whole object to settings.xml
' and then copies that file to settings_backup.xml. LoadSettings reads settings.xml and, on any
' failure, falls back to the backup. Property initializers supply the defaults. Because
' XmlSerializer constructs the object before filling it, those defaults stay in effect for any
' element missing from a loaded file.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

<Serializable>
<XmlRoot("Settings")>
Public Class clsSettings
    ''' <summary>
    ''' Relative folder under CommonApplicationData; AppDataPath combines the two.
    ''' </summary>
    Public Const APPDATA_FOLDER_NAME As String = "Valtatia Pty Ltd\Fenralia RFiD Wedge"
    ''' <summary>
    ''' Stored as bytes, so XmlSerializer writes it as base64 text.
    ''' </summary>
    Public Property SettingsPasswordMD5 As Byte()
    Public Property ReaderType As ReaderTypeEnum = ReaderTypeEnum.Alien
    Public Property ReaderHost As String = ""
    Public Property ReaderPort As Integer = 23
    Public Property ReaderUsername As String = "alien"
    Public Property ReaderPassword As String = "password"
    ''' <summary>
    ''' Each device is written as a Serial or Bluetooth element chosen by its runtime type, and that
    ''' element name picks the type again on load. The list has no setter, so on load the serializer
    ''' adds items to this existing list.
    ''' </summary>
    <XmlArray("Devices")>
    <XmlArrayItem("Serial", GetType(ScanDeviceConfigSerial))>
    <XmlArrayItem("Bluetooth", GetType(ScanDeviceConfigBluetooth))>
    Public ReadOnly Property ScanDevices As New List(Of ScanDeviceConfig)

    Public Property AntennaPower As Integer = 100
    ''' <summary>
    ''' A public field rather than a property, which XmlSerializer still includes. The upper bound 3
    ''' gives four entries, indices 0 to 3.
    ''' </summary>
    <XmlArrayItem("Enabled")>
    Public AntennaEnabled(3) As Boolean '1 element for each antenna

    Public Property TagLifetime As Integer = 180000 '180 seconds

    Public Property EnableScanner As Boolean = True
    Public Property EnableBeep As Boolean = True

    Public Property TagOutputFormat As OutputFormatEnum = OutputFormatEnum.Format16H20D
    Public Property TagPrefix As String = ""
    Public Property TagSuffix As String = "{CR}"

    Public Property EnableKeyboardOutput As Boolean = True
    Public Property InterCharacterDelay As Integer = 10
    Public Property InterScanDelay As Integer = 250


    Public Property EnableAdvantexOutput As Boolean = True
    Public Property AdvantexListenPort As Integer = 1024
    Public Property AdvantexOutputRateMillis As Integer = 5000
    Public Property AdvantexDataFormat As AdvantexDataFormatEnum = AdvantexDataFormatEnum.JsonWithStatus

    Public Property FileOutputEnable As Boolean = False
    Public Property FileOutputFileName As String = String.Empty

    Public Property HotKeyCtrl As Boolean = True
    Public Property HotKeyAlt As Boolean = False
    Public Property HotKeyShift As Boolean = True
    Public Property HotKeyWin As Boolean = False
    Public Property HotKeyKey As Keys = Keys.F12

#Region " Save "

    ''' <summary>
    ''' A file that cannot be written throws, so the caller learns that nothing was saved.
    ''' </summary>
    Public Sub SaveSettings()
        ' FileMode.Create below truncates an existing file. The folder is created first because
        ' FileStream does not create missing directories.
        Dim fiFile As New FileInfo(SettingsFile)

        If Not fiFile.Directory.Exists Then
            fiFile.Directory.Create()
        End If

        Using fsStream As New FileStream(fiFile.FullName, FileMode.Create)
            Dim xsSerializer As New XmlSerializer(GetType(clsSettings))
            xsSerializer.Serialize(fsStream, Me)
            fsStream.Flush()
            fsStream.Close()
        End Using
        ' The backup is refreshed only after the main file was written without an exception, so a
        ' failed save leaves the previous backup for LoadSettings to fall back on.
        File.Copy(SettingsFile, SettingsBackupFile, True)
    End Sub

    Public Shared Function LoadSettings() As clsSettings
        ' Any failure on the main file, whether it is missing or malformed, switches to the
        ' backup; if the backup also fails, that exception reaches the caller.
        Try
            Return LoadSettings(SettingsFile)
        Catch ex As Exception
            Return LoadSettings(SettingsBackupFile)
        End Try
    End Function

    ''' <summary>
    ''' Throws rather than returning Nothing when the file is absent, which is what lets the public
    ''' overload try the backup.
    ''' </summary>
    Private Shared Function LoadSettings(ByVal strPath As String) As clsSettings
        Dim fiFile As New FileInfo(strPath)

        ' Creates the settings folder even when only reading, so it already exists for a later
        ' save.
        If Not fiFile.Directory.Exists Then
            fiFile.Directory.Create()
        End If

        If fiFile.Exists Then
            ' Read access only, so that a user who may only read the shared folder can load it.
            Using fsStream As New FileStream(fiFile.FullName, FileMode.Open, FileAccess.Read)
                Dim xsSerilizer As New XmlSerializer(GetType(clsSettings))
                ' Assigning to the function name sets the return value, which is returned once the
                ' Using block has disposed the stream.
                LoadSettings = xsSerilizer.Deserialize(fsStream)
                fsStream.Close()
            End Using
        Else
            Throw New FileNotFoundException("Settings file not found.", strPath)
        End If
    End Function

#End Region

#Region " Hidden file properities "

    Public Shared ReadOnly Property AppDataPath As String
        Get
            ' CommonApplicationData is shared by every user of the machine, so all users read and
            ' write the same settings files.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), APPDATA_FOLDER_NAME)
        End Get
    End Property

    Public Shared ReadOnly Property LogPath As String
        Get
            Return Path.Combine(AppDataPath, "Logs")
        End Get
    End Property

    Private Shared ReadOnly Property SettingsFile As String
        Get
            Return System.IO.Path.Combine(AppDataPath, "settings.xml")
        End Get
    End Property

    Private Shared ReadOnly Property SettingsBackupFile As String
        Get
            Return System.IO.Path.Combine(AppDataPath, "settings_backup.xml")
        End Get
    End Property

#End Region
End Class
