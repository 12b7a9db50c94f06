''' <summary>
''' The program's hidden strings. They stay hidden: each id stands for itself as a visible token.
''' </summary>
Friend Module Text
    Friend Function aik(ByVal id As Integer) As String
        Return "[" & id.ToString() & "]"
    End Function
End Module

''' <summary>
''' The program's log file in the temp folder. Lines are time-stamped; writers on several threads
''' take turns.
''' </summary>
Friend Module Log
    Friend ReadOnly FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "RaidRecovery.log")

    Friend Sub Write(ByVal format As String, ByVal ParamArray args() As Object)
        AppendLine(FileName, format, args)
    End Sub

    Friend Sub Write(ByVal ex As Exception)
        AppendLine(FileName, "{0}", New Object() {ex.ToString()})
    End Sub

    ''' <summary>
    ''' A format without placeholders (a hidden string) gets its values appended, so they are not
    ''' lost.
    ''' </summary>
    Friend Sub AppendLine(ByVal path As String, ByVal format As String, ByVal args() As Object)
        Dim line As String = format
        If args IsNot Nothing AndAlso args.Length > 0 Then
            If format.Contains("{") Then
                line = String.Format(format, args)
            Else
                line = format & " " & String.Join(" ", args)
            End If
        End If
        SyncLock FileName
            Try
                IO.File.AppendAllText(path, Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & line & Environment.NewLine)
            Catch ex As IO.IOException
                ' A log that can't be written must not stop the program.
            End Try
        End SyncLock
    End Sub
End Module

''' <summary>
''' The journal: a shorter record of each analysis round, beside the log.
''' </summary>
Friend Module Journal
    Friend ReadOnly FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "RaidRecovery.journal")

    Friend Sub Write(ByVal format As String, ByVal ParamArray args() As Object)
        Log.AppendLine(FileName, format, args)
    End Sub
End Module

Friend Module WindowLog

    ''' <summary>
    ''' Writes an event of the window with its values to the log.
    ''' </summary>
    Friend Sub WriteToLog(ByVal eventName As String, ByVal ParamArray values() As Object)
        Log.Write("Event {0}: {1}", eventName, String.Join(", ", values))
    End Sub

    Friend Sub WriteDiskInfoToLog(ByVal listView As ListView)
        For Each item As ListViewItem In listView.Items
            Dim columns As New List(Of String)
            For Each subItem As ListViewItem.ListViewSubItem In item.SubItems
                columns.Add(subItem.Text)
            Next
            Log.Write("Disk {0} checked={1}", String.Join(" | ", columns), item.Checked)
        Next
    End Sub

End Module
