Imports dramevel.bi.et.analyzer.api

Public Class BExParameterTests

    <Fact>
    Public Sub WireFormatKeepsIndexesAndEscapesValues()
        Dim lParameter As New BExParameter
        lParameter.Add("CMD", "A<B & ""C""")
        ' Index 2 is added before index 0, yet the wire lists CHART by ascending index. CMD gets
        ' index 0, and <, & and the quotes are written as XML entities.
        lParameter.Add("CHART", 2, "second")
        lParameter.Add("CHART", 0, "first")
        Dim lWire As String = lParameter.ToString
        Assert.Equal("<PARAMETERS><PARAMETER NAME=""CMD"" INDEX=""0"">A&lt;B &amp; &quot;C&quot;</PARAMETER>" &
                     "<PARAMETER NAME=""CHART"" INDEX=""0"">first</PARAMETER><PARAMETER NAME=""CHART"" INDEX=""2"">second</PARAMETER></PARAMETERS>", lWire)
        Dim lBack As BExParameter = BExParameter.FromString(lWire)
        Assert.Equal("A<B & ""C""", lBack("CMD"))
        Assert.Equal({0, 2}, lBack.ItemList("CHART").Keys.Cast(Of Integer))
        ' Index 1 was never set, so it reads as an empty string.
        Assert.Equal("", lBack("CHART", 1))
    End Sub

End Class
