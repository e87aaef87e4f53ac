Partial Public Class ReaderManager

    ''' <summary>
    ''' Copies antenna power, the four antenna enables and the tag lifetime from Settings to the
    ''' reader.
    ''' </summary>
    Private Sub UpdateReaderParams()
        If m_rReader Is Nothing Then Return

        m_rReader.AntennaPower = Settings.AntennaPower

        For intAntenna As Integer = 0 To 3
            m_rReader.AntennaEnable(intAntenna) = Settings.AntennaEnabled(intAntenna)
        Next

        m_rReader.TagLifetime = Settings.TagLifetime
    End Sub

End Class
