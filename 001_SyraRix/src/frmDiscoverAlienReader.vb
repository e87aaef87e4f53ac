' Lets the user pick a reader found on the network by a monitor object that listens for as long as
' the form is open. Each reader it reports becomes a row in the list. Selecting a row copies that
' row's address and port into the read-only properties and enables the OK button. Listening starts
' on load and is stopped and disposed when the form closes.
Imports nsAlienRFID2
Public Class frmDiscoverAlienReader

    Private WithEvents m_rmDiscover As clsReaderMonitor

    Dim m_strReaderAddress As String
    Public ReadOnly Property ReaderAddress() As String
        Get
            Return m_strReaderAddress
        End Get
    End Property

    Dim m_intReaderPort As Integer
    Public ReadOnly Property ReaderPort() As Integer
        Get
            Return m_intReaderPort
        End Get
    End Property

    Private Sub frmDiscoverReader_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_rmDiscover = New clsReaderMonitor
        m_rmDiscover.NetworkMonitoring = True 'should be by default
        ' Only network discovery is used; serial ports are not scanned.
        m_rmDiscover.ComPortsMonitoring = False
        m_rmDiscover.StartListening()

    End Sub

    Private Sub frmDiscoverReader_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        m_rmDiscover.StopListening()
        m_rmDiscover.Dispose()
        m_rmDiscover = Nothing

    End Sub

    Private Sub m_rmDiscover_ReaderAdded(ByVal data As nsAlienRFID2.IReaderInfo) Handles m_rmDiscover.ReaderAdded

        If Me.InvokeRequired Then

            ' ReaderAdded may be raised off the UI thread, and the list view may only be changed
            ' on the thread that owns it, so the call is marshalled with Invoke.
            Me.Invoke(Sub() ReaderFound(data))

        Else

            ReaderFound(data)

        End If

    End Sub

    Private Sub lvReaders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvReaders.SelectedIndexChanged

        If lvReaders.SelectedItems.Count > 0 Then
            ' Sub-item indexes follow the order built in ReaderFound: 0 name, 1 version, 2 IP
            ' address, 3 telnet port.
            m_strReaderAddress = lvReaders.SelectedItems(0).SubItems(2).Text
            ' Integer.Parse throws if the port text is not a plain number.
            m_intReaderPort = Integer.Parse(lvReaders.SelectedItems(0).SubItems(3).Text)
            butOk.Enabled = True
        End If

    End Sub

    Private Sub ReaderFound(ByVal data As IReaderInfo)

        Dim lvi As New ListViewItem(data.Name)
        lvi.SubItems.Add(data.ReaderVersion)
        lvi.SubItems.Add(data.IPAddress)
        lvi.SubItems.Add(data.TelnetPort)

        lvReaders.Items.Add(lvi)

    End Sub
End Class
