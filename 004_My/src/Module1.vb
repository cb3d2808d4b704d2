''' <summary>
''' Shared app-wide state fields and helper routines: a normaliser that strips a string down to
''' lowercase domain-name characters, a browser launcher that reports failures instead of throwing,
''' and message box wrappers that share one title and differ only in icon.
''' </summary>
Friend Module module1

    Friend InstanceID As String

    '--- the folder where this app stores user data
    Friend AppDataDir As String
    Friend UserDataDir As String

    ' Convert a string to a valid Internet domain name
    Public Function CleanName(ByVal fromStr As String) As String

        Dim tmpStr As String
        Dim posA As Integer
        Dim ch As Char

        ' Remove invalid characters, trim whitespace, ToLower
        tmpStr = fromStr.Trim.ToLower
        ' A lone "." is returned as is, because the dot-stripping loops below would otherwise
        ' reduce it to an empty string.
        If tmpStr = "." Then
            Return tmpStr
        End If
        posA = 1

        ' posA is 1-based, and it advances only when a character is kept, because a removal shifts
        ' the next character into the same position; for example, "My Site!" becomes "mysite".
        Do While posA <= tmpStr.Length
            ch = tmpStr(posA - 1)
            ' Characters at or above U+007F are always kept.
            If ch < ChrW(&H7F) AndAlso _
                "0123456789abcdefghijklmnopqrstuvwxyz-./_:%".IndexOf(ch) < 0 Then
                tmpStr = Left(tmpStr, posA - 1) & Mid$(tmpStr, posA + 1)
            Else
                posA += 1
            End If
        Loop

        ' Remove all leading '.' characters
        Do While Left$(tmpStr, 1) = "."
            tmpStr = Mid$(tmpStr, 2)
        Loop
        ' Remove all trailing '.' characters
        Do While Right$(tmpStr, 1) = "."
            tmpStr = Left$(tmpStr, Len(tmpStr) - 1)
        Loop
        ' Replace ".." with "." in tmpStr
        Do While tmpStr.IndexOf("..") >= 0
            tmpStr = Replace(tmpStr, "..", ".")
        Loop

        Return tmpStr

    End Function

    Friend Sub OpenBrowser(ByVal url As String)
        Try
            System.Diagnostics.Process.Start(url)
        Catch ex As Exception
            ' Any exception from Process.Start is shown to the user, not passed to the caller.
            MsgBoxError("Could not open the following Internet address in your default Internet browser:" + vbCrLf + url + vbCrLf + vbCrLf + "Error: " + ex.Message)
        End Try
    End Sub
    Friend Sub MsgBoxError(ByVal msg As String)
        ' The caption comes from the assembly title, so all three helpers label their boxes the
        ' same way.
        MessageBox.Show(msg, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    Friend Sub MsgBoxWarning(ByVal msg As String)
        MessageBox.Show(msg, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Friend Sub MsgBoxInfo(ByVal msg As String)
        MessageBox.Show(msg, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Module
