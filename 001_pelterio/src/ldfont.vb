' Parses a text table of hexadecimal values into a Short array. Only lines with exactly six
' comma-separated numbers are used; lines starting with ";" or "/", or holding no "0x", are
' skipped. Returns "ok" only when 91 such lines give 546 values; otherwise it stops at the first
' problem and returns a message naming the line.
Option Strict On
Option Explicit On
Module ldfont
    Friend Function LoadTable(ByVal sr As System.IO.StreamReader, ByRef ba() As Short) As String
        Dim i, hd, cnt As Integer
        Dim line As String
        Dim star As String
        Dim words() As String
        Dim wf As String
        Dim maxcnt As Integer
        Dim x As Integer

        hd = 0
        cnt = 0

        ' At most 200 lines are read; i counts every line, comments included, and is the number
        ' quoted in error messages.
        For i = 1 To 200
            line = sr.ReadLine
            If IsNothing(line) Then
                Exit For
            End If
            line = line.Trim
            star = Mid(line, 1, 1)
            If star = ";" Then
                Continue For
            End If
            If star = "/" Then
                Continue For
            End If

            x = line.IndexOf("0x")
            If x < 0 Then
                Continue For
            End If

            ' Mid is 1-based, so x + 1 starts the text at the "0x".
            line = Mid(line, x + 1)

            x = line.IndexOf(";")
            ' A ";" ends the line only past index 8; an earlier one is kept and usually fails the
            ' six-field check.
            If x > 8 Then
                line = Mid(line, 1, x)
            End If

            words = line.Split(","c)
            If words.Length <> 6 Then
                Continue For
            End If
            For x = 0 To 5
                words(x) = words(x).Trim
                If x = 5 Then
                    ' The last field is cut at its first space when that space lies past index 2,
                    ' dropping any trailing text.
                    maxcnt = words(x).IndexOf(" ")
                    If maxcnt > 2 Then
                        words(x) = Mid(words(x), 1, maxcnt)
                    End If
                End If
                Try
                    ' Base-16 conversion accepts the "0x" prefix.
                    maxcnt = Convert.ToInt32(words(x), 16)
                Catch ex As Exception
                    wf = i.ToString + ") error: " + line
                    Return wf
                End Try
                If maxcnt > 256 Or maxcnt < 0 Then
                    Return i.ToString + ") bad value"
                End If
                If cnt >= 546 Then
                    Return i.ToString + ") too many lines"
                End If
                ba(cnt) = CShort(maxcnt)
                cnt += 1
            Next
            hd = hd + 1
            If hd > 91 Then
                Return i.ToString + ") too many lines"
            End If
        Next
        ' Success needs exactly 91 rows of six values (546 entries), so ba must hold at least 546
        ' elements.
        If hd = 91 And cnt = 546 Then
            Return "ok"
        Else
            Return "Error: missing line(s)"
        End If
    End Function

End Module
