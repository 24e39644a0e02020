' Writes values to the trace output the way VB6's Debug.Print does, keeping for each thread the
' column reached so that separators and Tab(n) can pad with spaces. Each argument's text and any
' auto-tab request come from VB6Utils.PrepareValueForPrint. DebugPrintLine6 then adds a CRLF,
' which resets the column to zero.
Imports VB = Microsoft.VisualBasic

Partial Public Module VB6Methods

    <ThreadStatic> Private DebugColumn As Integer = 0

    Public Sub DebugPrint6(ParamArray args As Object())
        For Each arg In args
            ' prepare arg
            Dim autoTab As Integer = Nothing
            Dim text As String = VB6Utils.PrepareValueForPrint(autoTab, arg)
            ' auto-tab
            If autoTab <> 0 Then
                If autoTab < 0 Then
                    ' A negative auto-tab moves to the next multiple of 8. For example, at column
                    ' 11, 11 Mod 8 = 3, so 5 spaces are written and the column becomes 16.
                    text = New String(" "c, 8 - (DebugColumn Mod 8))
                ElseIf autoTab - 1 > DebugColumn Then
                    ' Tab(n) columns count from 1, while DebugColumn counts the characters written.
                    text = New String(" "c, autoTab - 1 - DebugColumn)
                End If
            End If
            ' print
            Trace.Write(text)
            ' update column
            Dim lastNewLine As Integer = text.LastIndexOf(ControlChars.Lf)
            If lastNewLine >= 0 Then
                ' After a line feed, the column is the count of characters after it. For example,
                ' "ab" & Lf & "cd" has length 5 with the Lf at 2, which gives 2.
                DebugColumn = text.Length - lastNewLine - 1
            Else
                DebugColumn += text.Length
            End If
        Next
    End Sub

    Public Sub DebugPrintLine6(ParamArray args As Object())
        DebugPrint6(args)
        DebugPrint6(VB.vbCrLf)
    End Sub

    Private Function ConvertCR(text As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(text, "\r(?!\n)", VB.vbCrLf)
    End Function

End Module
