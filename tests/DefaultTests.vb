Imports System.Xml
Imports Xunit

Public Class DefaultTests

    ' Each graph's movie is named Net & its GraphType.
    Private Shared ReadOnly GraphTypes As String() = {"FlashLine", "FlashBar", "FlashPie", "FlashLine", "FlashBar", "FlashPie"}

    ''' <summary>
    ''' Builds the data request that each movie's PostURL points at, with Ctrl and GraphType in the
    ''' query, and parses the answer; LoadXml throws on anything that is not well-formed XML, so an
    ''' HTML page answer fails the calling test here.
    ''' </summary>
    Private Shared Function GraphData(ByVal ctrl As String, ByVal graphType As String) As XmlDocument
        Dim document As New XmlDocument()
        document.LoadXml(Site.Text("Default.aspx?Ctrl=" & ctrl & "&GraphType=" & graphType))
        Return document
    End Function

    <Fact>
    Public Sub PageShowsSixMoviesWithTheirGraphsSettings()
        Dim page As String = Site.Text("Default.aspx")
        ' Attributes HTML-decodes each capture, so entities such as &amp; in the movie value
        ' compare as plain & in the checks below.
        Dim movies As String() = Site.Attributes(page, "<param name=""movie"" value=""([^""]*)""")
        Assert.Equal(6, movies.Length)
        ' The embed tag gets the same movie with its settings.
        Assert.Equal(movies, Site.Attributes(page, "<embed src=""([^""]*)"""))
        For n As Integer = 1 To 6
            Dim movie As String = movies(n - 1)
            ' For n = 2 the value must start with
            ' /NetFlashGraphs/FlashResources/NetFlashBar.swf?GraphType=FlashBar&.
            Assert.StartsWith("/NetFlashGraphs/FlashResources/Net" & GraphTypes(n - 1) & ".swf?GraphType=" & GraphTypes(n - 1) & "&", movie)
            Assert.Contains("&PostURL=/NetFlashGraphs/Default.aspx&UniqueID=NetGraph" & n & "&", movie)
            Assert.Contains("&BgColor=FFFFFF&", movie)
            ' Cutting at the first ? leaves the .swf path, which Fetch resolves against Root; the
            ' movie file must exist and be non-empty.
            Assert.NotEmpty(Site.Fetch(movie.Substring(0, movie.IndexOf("?"))))
        Next
        ' Navy and SteelBlue, set on the line graphs only; the others keep the declared defaults.
        Assert.Contains("&FillColor=4682B4&FontColor=000000&LineColor=000080&", movies(0))
        Assert.Contains("&FillColor=00FF00&FontColor=000000&LineColor=000000&", movies(1))
        Assert.Contains("?GraphType=FlashBar&FillTransparency=50&", movies(1))
    End Sub

    <Fact>
    Public Sub MovieSettingsHoldAPagePathWithAQuote()
        ' %22 is an encoded quote in the path; after HTML-decoding, PostURL must still hold it, so
        ' the quote was escaped in the attribute rather than ending the value.
        Dim movies As String() = Site.Attributes(Site.Text("Default.aspx/a%22b"), "<param name=""movie"" value=""([^""]*)""")
        Assert.Contains("&PostURL=/NetFlashGraphs/Default.aspx/a""b&", movies(0))
    End Sub

    <Fact>
    Public Sub DataAnswersOfAllSixGraphsParseAsXml()
        For n As Integer = 1 To 6
            Assert.NotEmpty(GraphData("NetGraph" & n, GraphTypes(n - 1)).SelectNodes("/Results/Result"))
        Next
    End Sub

    <Fact>
    Public Sub DataAnswerHoldsEachItemInOrderWithDefaultColoursInTurn()
        Dim results As XmlNodeList = GraphData("NetGraph3", "FlashPie").SelectNodes("/Results/Result")
        Assert.Equal({"Wheat", "Rice", "Corn", "Barley"}, results.Cast(Of XmlNode)().Select(Function(r) r("Label").InnerText))
        Assert.Equal({"0000FF", "FF0000", "008000", "FFA500"}, results.Cast(Of XmlNode)().Select(Function(r) r("ItemColor").InnerText))
        ' The fourth item, Barley, carries its value as plain digits.
        Assert.Equal("27552", results(3)("Value").InnerText)
        ' Items with a colour of their own keep it.
        Dim colours = GraphData("NetGraph2", "FlashBar").SelectNodes("/Results/Result/ItemColor").Cast(Of XmlNode)().Select(Function(c) c.InnerText).ToArray()
        ' Twelve results, the first and last with colours of their own.
        Assert.Equal(12, colours.Length)
        Assert.Equal("FF0000", colours(0))
        Assert.Equal("800080", colours(11))
    End Sub

    <Theory>
    <InlineData("Ctrl=NetGraph1")>
    <InlineData("Ctrl=NetGraph1&GraphType=Flash")>
    <InlineData("Ctrl=NetGraph9&GraphType=FlashLine")>
    Public Sub DataRequestThatNamesNoGraphOrTypeAnswersThePage(ByVal query As String)
        ' The three queries give no GraphType, an unknown type, and an unknown control; each must
        ' answer the full page rather than XML.
        Dim page As String = Site.Text("Default.aspx?" & query)
        Assert.Contains("<html", page)
        ' The single capture group makes each object tag one match, so the count is the number of
        ' graphs.
        Assert.Equal(6, Site.Attributes(page, "(<object )").Length)
    End Sub

End Class
