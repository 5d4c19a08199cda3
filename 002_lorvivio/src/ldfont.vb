''' <summary>
''' Parses a hex table of exactly 91 usable lines, six values each, into ba. It returns "ok" or a
''' message that begins with the number of the file line where reading stopped, counting comment
''' lines.
''' </summary>
Module ldfont
    Public Function LoadTable(ByVal sr As System.IO.StreamReader, ByRef ba() As Short) As String
        Dim i, nbr, nlin, le As Integer
        Dim n, m As String, po() As String, bp As Integer, st As String, j As Integer
        nlin = 0 : le = 0
        For i = 1 To 200
            n = sr.ReadLine
            If IsNothing(n) Then Exit For
            n = n.Trim
            st = Mid(n, 1, 1)
            If st = ";" Then GoTo p1
            If st = "/" Then GoTo p1
            bp = n.IndexOf("0x")
            If bp < 0 Then GoTo p1
            ' Keeps the text from the first "0x" onward and drops a trailing ";" comment. For
            ' example, "0x01,0x02,0x03,0x04,0x05,0x06 ; A" becomes six fields, the last trimmed to
            ' "0x06".
            n = Mid(n, bp + 1) : bp = n.IndexOf(";") : If bp > 8 Then n = Mid(n, 1, bp)
            po = n.Split(",")
            If po.Length <> 6 Then GoTo p1
            For j = 0 To 5
                po(j) = po(j).Trim
                If j = 5 Then bp = po(j).IndexOf(" ") : If bp > 2 Then po(j) = Mid(po(j), 1, bp)
                Try
                    nbr = Convert.ToInt32(po(j), 16)
                Catch ex As Exception
                    m = i.ToString + ") error: " + n : GoTo e1
                End Try
                If (nbr > 256) Or (nbr < 0) Then Return i.ToString + ") bad value"
                If le >= 546 Then Return i.ToString + ") too many lines"
                ba(le) = nbr
                le += 1
            Next
            nlin += 1 : If nlin > 91 Then Return i.ToString + ") too many lines"
p1:     Next
        If (nlin = 91) And (le = 546) Then Return "ok"
        Return "Error: missing line(s)"
e1:     Return m
    End Function
End Module
