' Searches for readers on a background worker started when the form loads, then lists each
' returned IP address as a row. Selecting a row stores its text in ReaderAddress and enables OK.
' The worker's result must be a List(Of IPAddress), which the completion handler casts back.
Imports System.ServiceModel.Discovery
Imports System.Net
Imports nsAlienRFID2
Public Class frmDiscoverZebraReader
    Dim m_strReaderAddress As String
    Public ReadOnly Property ReaderAddress() As String
        Get
            Return m_strReaderAddress
        End Get
    End Property

    Private Sub frmDiscoverReader_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        bwDiscover.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' This runs on a worker thread, so it must not touch controls; the result travels back through
    ''' e.Result.
    ''' </summary>
    Private Sub bwDiscover_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwDiscover.DoWork

        ' Do work here
        
        e.Result = DiscoveryZebraFX7500.SendDiscovery()


    End Sub

    Private Sub bwDiscover_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwDiscover.RunWorkerCompleted

        Dim ipaReader As IPAddress

        ' An exception thrown in DoWork arrives here as e.Error, and reading e.Result would
        ' rethrow it, so this branch only shows the message.
        If Not e.Error Is Nothing Then

            MsgBox(e.Error.GetType.Name & ": " & e.Error.Message)

        Else

            lvReaders.Items.Clear()

            For Each ipaReader In CType(e.Result, List(Of IPAddress))

                AddReader(ipaReader)

            Next

        End If

        ' This runs after either branch, so the loading indicator is always hidden and the count
        ' reflects whatever rows the list holds.
        lblHeader.Text = "Found " & lvReaders.Items.Count & " reader(s)"
        laLoading.Visible = False

    End Sub

    Private Sub lvReaders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvReaders.SelectedIndexChanged

        If lvReaders.SelectedItems.Count > 0 Then
            ' Each row holds only the address as its main text.
            m_strReaderAddress = lvReaders.SelectedItems(0).Text
            butOk.Enabled = True
        End If

    End Sub

    Private Sub AddReader(ByVal iaAddress As System.Net.IPAddress)

        lvReaders.Items.Add(New ListViewItem(iaAddress.ToString))

    End Sub
End Class
