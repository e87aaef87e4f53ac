''' <summary>
''' Formats each log entry as text lines and sends them to the debugger output through
''' Debug.WriteLine. WriteLog builds one shared prefix from the timestamp, the padded level and the
''' padded tag. BuildLog and BuildException then append to a single list, which AddText fills with
''' one item per output line. Exceptions are walked recursively through their inner exceptions, each
''' level indented four spaces deeper than its parent.
''' </summary>
Public Class VisualStudioLogListener
    Implements Valtatia.Logging.ILogListener

    ''' <summary>
    ''' Fixed width of the tag column; shorter tags are padded with spaces and longer ones are cut
    ''' to this many characters.
    ''' </summary>
    Const TAG_PADDING_WIDTH As Integer = 25

#Region " Properties "

    Public ReadOnly Property MinLogLevel() As Valtatia.Logging.LogLevel Implements Valtatia.Logging.ILogListener.MinLogLevel
        Get
            ' Fixed at Debug; the value does not depend on any setting or on the entry.
            Return Valtatia.Logging.LogLevel.Debug
        End Get
    End Property

#End Region

#Region " Public methods "

    Public Sub WriteLog(ByVal leEntry As Valtatia.Logging.LogEntry) Implements Valtatia.Logging.ILogListener.WriteLog
        Dim lstLines As New List(Of String)
        ' The timestamp uses 24-hour time with milliseconds, and the level and tag parts are fixed
        ' width, so every message starts in the same column.
        Dim strPrefix As String = leEntry.Timestamp.ToString("yyyy/MM/dd HH:mm:ss.fff") & " " & FormatLevel(leEntry.Level) & FormatTag(leEntry.Tag)

        BuildLog(lstLines, strPrefix, leEntry.Text, leEntry.CustomProperties)
        ' The exception block starts at indent 0, the same indent as the entry text above it.
        If leEntry.Exception IsNot Nothing Then
            BuildException(lstLines, strPrefix, 0, leEntry.Exception)
        End If

        ' Lines are written only after the whole entry is built; Debug.WriteLine calls are left
        ' out of builds compiled without the DEBUG symbol.
        For Each strLine In lstLines
            Debug.WriteLine(strLine)
        Next
    End Sub

#End Region

#Region " Private methods "

    Private Function FormatLevel(ByVal llLevel As Valtatia.Logging.LogLevel) As String
        ' Pads or cuts the level name to seven characters: Debug becomes "Debug" plus two spaces,
        ' and longer names lose their tail.
        Return (llLevel.ToString & "       ").Substring(0, 7)
    End Function

    Private Function FormatTag(ByVal strTag As String) As String
        ' A Nothing tag becomes 25 spaces, so the column still lines up.
        Return ((If(strTag, String.Empty) & New String(" "c, TAG_PADDING_WIDTH)).Substring(0, TAG_PADDING_WIDTH))
    End Function

    Private Sub BuildLog(ByVal lstLines As List(Of String), ByVal strPrefix As String, ByVal strText As String, ByVal dicCustomProperties As Dictionary(Of String, String))
        AddText(lstLines, strPrefix, 0, strText, dicCustomProperties)
    End Sub

    Private Sub BuildException(ByVal lstLines As List(Of String), ByVal strPrefix As String, ByVal intIndentSize As Integer, ByVal ex As Exception)
        ' Stack frames and the inner exception are indented four spaces more than this exception's
        ' own header lines.
        Dim intNestedIndentSize As Integer = intIndentSize + 4

        AddText(lstLines, strPrefix, intIndentSize, "Exception: " & ex.GetType.Name & ": " & ex.Message)
        AddText(lstLines, strPrefix, intIndentSize, "Message: " & ex.Message)
        If Not String.IsNullOrEmpty(ex.Source) Then
            AddText(lstLines, strPrefix, intIndentSize, "Source:" & ex.Source)
        End If
        If Not String.IsNullOrEmpty(ex.StackTrace) Then
            AddText(lstLines, strPrefix, intIndentSize, "Stack trace:")
            ' Splits only on CR LF pairs and drops empty pieces, so each frame becomes its own
            ' indented line.
            For Each strTraceLine As String In ex.StackTrace.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                AddText(lstLines, strPrefix, intNestedIndentSize, strTraceLine)
            Next
        End If

        If ex.InnerException IsNot Nothing Then
            AddText(lstLines, strPrefix, intIndentSize, "Inner exception:")
            ' Recursion with a deeper indent: the first inner exception's lines start at 4 spaces
            ' and its frames at 8, and so on until InnerException is Nothing.
            BuildException(lstLines, strPrefix, intNestedIndentSize, ex.InnerException)
        End If
    End Sub

    Private Sub AddText(ByVal lstLines As List(Of String), ByVal strPrefix As String, ByVal intIndentSize As Integer, ByVal strText As String, Optional ByVal dicCustomProperties As Dictionary(Of String, String) = Nothing)
        ' Multi-line text is split on CR LF with blank lines dropped, and each piece gets the full
        ' prefix plus the indent.
        For Each strLine In strText.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            lstLines.Add(strPrefix & ": " & New String(" "c, intIndentSize) & strLine)
        Next

        ' Custom properties go on one extra line as key:value pairs joined by a comma and a space.
        If dicCustomProperties IsNot Nothing AndAlso dicCustomProperties.Count > 0 Then
            Dim stbProperties As New System.Text.StringBuilder
            For Each kvpPair As KeyValuePair(Of String, String) In dicCustomProperties
                stbProperties.Append(String.Format("{0}:{1}, ", kvpPair.Key, kvpPair.Value))
            Next
            ' Drops the trailing ", " after the last pair; the Count check above guarantees at
            ' least one pair was appended. For example, two pairs a=1 and b=2 give "a:1, b:2".
            stbProperties.Remove(stbProperties.Length - 2, 2)
            lstLines.Add(strPrefix & New String(" "c, intIndentSize) & stbProperties.ToString)
        End If
    End Sub

#End Region

End Class
