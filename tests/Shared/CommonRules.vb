Imports System.IO

''' <summary>
''' Rules tests that read the same in both programs; each runs against its own program's ldfont.
''' </summary>
Partial Public Class Rules
    <Test> Public Sub FontTableTakes91LinesOfSixHexValuesAndNamesTheLineOfAFault()
        Dim good As New List(Of String) From {"; a comment", "// another"}
        good.AddRange(Enumerable.Repeat("    0x03, 0x88, 0x88, 0x88, 0x00, 0x00 ; dash", 91))
        Dim table(576) As Short
        Assert.AreEqual("ok", ldfont.LoadTable(New StreamReader(New MemoryStream(Text.Encoding.ASCII.GetBytes(String.Join(vbLf, good)))), table))
        Assert.AreEqual({3S, 136S}, {table(540), table(541)})
        Dim bad As New List(Of String)(good)
        bad(12) = "    0x03, 0x188, 0x88, 0x88, 0x00, 0x00"
        Assert.AreEqual("13) bad value", ldfont.LoadTable(New StreamReader(New MemoryStream(Text.Encoding.ASCII.GetBytes(String.Join(vbLf, bad)))), table))
        bad(12) = "    0x03, 0xZZ, 0x88, 0x88, 0x00, 0x00"
        StringAssert.StartsWith("13) error: ", ldfont.LoadTable(New StreamReader(New MemoryStream(Text.Encoding.ASCII.GetBytes(String.Join(vbLf, bad)))), table))
        Assert.AreEqual("Error: missing line(s)", ldfont.LoadTable(New StreamReader(New MemoryStream(Text.Encoding.ASCII.GetBytes(String.Join(vbLf, good.Take(50))))), table))
    End Sub

    <Test> Public Sub WavReaderEndsWithTheLastSampleOfTheFile()
        Ui.Run(Sub()
                   Form1.mysetis44 = True
                   ' A last block shorter than 8192 bytes, or an empty last read, brings no samples of an
                   ' earlier pass through the 8-slot ring: a block of 4096 ends in silence.
                   For Each length As Integer In {9 * 4096, 9 * 4096 + 50}
                       Dim r As New wavrd(Write("level" & length & ".wav", 44100, Enumerable.Repeat(1000S, length).ToArray()))
                       Assert.AreEqual("", r.OpenFile())
                       r.rdahead()
                       Dim got As New List(Of Short), n As Integer
                       Do
                           n = ReadBlock(r)
                           If n = 0 Then Application.DoEvents()
                           If n > 0 Then got.AddRange(r.ibuff)
                       Loop Until n = -1
                       r.close()
                       Assert.AreEqual(CInt(Math.Ceiling(length / 4096)) * 4096, got.Count, length.ToString)
                       Assert.AreEqual(length, got.Where(Function(v) v = 1000).Count, length.ToString)
                   Next
               End Sub)
    End Sub

    ''' <summary>
    ''' A new user's settings (new settings folders, read by a new instance), saved without being set and
    ''' read back: a String setting keeps its default.
    ''' </summary>
    <Test> Public Sub SavingKeepsAStringSettingThatStillHoldsItsDefault()
        Dim folders As String() = {"XDG_CONFIG_HOME", "XDG_DATA_HOME"}
        Dim kept As String() = folders.Select(Function(v) Environment.GetEnvironmentVariable(v)).ToArray()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        For Each v As String In folders
            Environment.SetEnvironmentVariable(v, folder)
        Next
        Try
            Dim first As New My.MySettings()
            Assert.AreEqual("150", first.coltim)
            first.Save()
            Assert.AreEqual("150", New My.MySettings().coltim)
        Finally
            For k As Integer = 0 To folders.Length - 1
                Environment.SetEnvironmentVariable(folders(k), kept(k))
            Next
            ' Mono's settings provider keeps the folders of the instance that last read its settings:
            ' one more read takes it back to the restored ones.
            Dim reread As String = New My.MySettings().coltim
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

End Class
