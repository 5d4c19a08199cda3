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

End Class
