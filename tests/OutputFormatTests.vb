Imports Xunit

''' <summary>
''' The shipped format file, read as MainWindow.OutputFormatLoader reads it and filled as
''' OutputButton fills it.
''' </summary>
Public Class OutputFormatTests

    <Fact>
    Public Sub EveryShippedLineFormats()
        ' Byte A, R, G, B; Double A-B / 255; Single H, S, V, S100, V100; HTML text; ARGB integer.
        Dim Values() As Object = {
            CByte(255), CByte(51), CByte(102), CByte(153),
            1.0, 0.2, 0.4, 0.6,
            210.0F, 0.6667F, 0.6F, 66.67F, 60.0F,
            "#336699", -13408615
        }
        Dim Lines As Integer = 0
        Using Parser As New FileIO.TextFieldParser("OutputFormat.tsv", System.Text.Encoding.GetEncoding("utf-8"))
            Parser.Delimiters = {vbTab}
            Do Until Parser.EndOfData
                Dim Fields() As String = Parser.ReadFields
                Assert.True(Fields.Length >= 2, $"line {Parser.LineNumber}: no tooltip")
                Assert.NotEqual("", String.Format(Fields(0), Values))
                Lines += 1
            Loop
        End Using
        Assert.NotEqual(0, Lines)
    End Sub

End Class
