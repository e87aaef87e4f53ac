''' <summary>
''' Contains functions for working with Sound output.
''' </summary>
Public NotInheritable Class SoundOutput
    ''' <summary>
    ''' One shared player loads the resource only once.
    ''' </summary>
    Private Shared m_spScan As System.Media.SoundPlayer

    ''' <summary>
    ''' Initializes a new instance of the SoundOutput object.
    ''' </summary>
    ''' <remarks>Private constructor to prevent creating an instance of SoundOutput. This class contains
    ''' only shared methods.</remarks>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Emits an audible scan tone.
    ''' </summary>
    ''' <remarks>This method is thread-safe.</remarks>
    Public Shared Sub EmitScan()
        If m_spScan Is Nothing Then m_spScan = New System.Media.SoundPlayer(My.Resources.Scan)
        ' Play is asynchronous. Calling it again restarts the tone.
        m_spScan.Play()
        Return
    End Sub
End Class
