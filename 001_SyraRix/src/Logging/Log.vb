Namespace Global.Valtatia.Logging
    ''' <summary>
    ''' Hands each entry to the registered listeners. A listener that throws does not stop the
    ''' others. With two arguments, a second argument that is Nothing or an exception makes the
    ''' first one the text; a text as second argument makes the first one the tag. The tag
    ''' overloads take the text as Object so that a Nothing second argument is not ambiguous.
    ''' </summary>
    Public NotInheritable Class Log
        ''' <summary>
        ''' Guarded by locking the list itself. Write copies the list under the lock and calls
        ''' listeners outside it, so a slow listener does not hold up AddListener or RemoveListener.
        ''' </summary>
        Private Shared ReadOnly ms_lstListeners As New List(Of ILogListener)

        ''' <summary>
        ''' No instances are made; everything is reached through the shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Duplicates are not checked: a listener added twice receives each entry twice, and each
        ''' RemoveListener call takes away one registration.
        ''' </summary>
        Public Shared Sub AddListener(llListener As ILogListener)
            SyncLock ms_lstListeners
                ms_lstListeners.Add(llListener)
            End SyncLock
        End Sub

        Public Shared Sub RemoveListener(llListener As ILogListener)
            SyncLock ms_lstListeners
                ms_lstListeners.Remove(llListener)
            End SyncLock
        End Sub

        Public Shared Sub LogDebug(strText As String, Optional ex As Exception = Nothing)
            Write(LogLevel.Debug, Nothing, strText, ex)
        End Sub

        ''' <summary>
        ''' CStr turns a Nothing argument into Nothing, which LogEntry stores as empty text.
        ''' </summary>
        Public Shared Sub LogDebug(strTag As String, objText As Object)
            Write(LogLevel.Debug, strTag, CStr(objText), Nothing)
        End Sub

        ''' <summary>
        ''' Needed for a call that gives a tag and an exception together, which the two-argument
        ''' overloads cannot express.
        ''' </summary>
        Public Shared Sub LogDebug(strTag As String, strText As String, ex As Exception)
            Write(LogLevel.Debug, strTag, strText, ex)
        End Sub

        Public Shared Sub LogInfo(strText As String, Optional ex As Exception = Nothing)
            Write(LogLevel.Info, Nothing, strText, ex)
        End Sub

        Public Shared Sub LogInfo(strTag As String, objText As Object)
            Write(LogLevel.Info, strTag, CStr(objText), Nothing)
        End Sub

        Public Shared Sub LogInfo(strTag As String, strText As String, ex As Exception)
            Write(LogLevel.Info, strTag, strText, ex)
        End Sub

        Public Shared Sub LogWarning(strText As String, Optional ex As Exception = Nothing)
            Write(LogLevel.Warning, Nothing, strText, ex)
        End Sub

        Public Shared Sub LogWarning(strTag As String, objText As Object)
            Write(LogLevel.Warning, strTag, CStr(objText), Nothing)
        End Sub

        Public Shared Sub LogWarning(strTag As String, strText As String, ex As Exception)
            Write(LogLevel.Warning, strTag, strText, ex)
        End Sub

        Public Shared Sub LogError(strText As String, Optional ex As Exception = Nothing)
            Write(LogLevel.Error, Nothing, strText, ex)
        End Sub

        Public Shared Sub LogError(strTag As String, objText As Object)
            Write(LogLevel.Error, strTag, CStr(objText), Nothing)
        End Sub

        Public Shared Sub LogError(strTag As String, strText As String, ex As Exception)
            Write(LogLevel.Error, strTag, strText, ex)
        End Sub

        Private Shared Sub Write(llLevel As LogLevel, strTag As String, strText As String, ex As Exception)
            ' One entry, with one timestamp, is shared by every listener that receives it.
            Dim leEntry As New LogEntry(llLevel, strTag, strText, ex)
            Dim allListeners() As ILogListener

            SyncLock ms_lstListeners
                allListeners = ms_lstListeners.ToArray()
            End SyncLock

            For Each llListener As ILogListener In allListeners
                ' Levels compare by declared order. A listener with MinLogLevel Warning receives
                ' Warning and Error entries, while a Debug listener receives all four.
                If llLevel >= llListener.MinLogLevel Then
                    Try
                        ' A listener that throws is skipped for this entry only and stays
                        ' registered for the next one.
                        llListener.WriteLog(leEntry)
                    Catch
                    End Try
                End If
            Next
        End Sub
    End Class
End Namespace
