Imports System.Drawing
Imports System.IO
Imports Xunit

Public Class JPegGraphsTests

    Private Shared ReadOnly GraphTypes As String() = {"JpgLine", "JpgBar", "JpgPie", "JpgLine", "JpgBar", "JpgPie"}

    ''' <summary>
    ''' Fetches graph n's image through the URL that the page gives it.
    ''' </summary>
    Private Shared Function GraphImage(ByVal n As Integer) As Bitmap
        Dim data As Byte() = Site.Jpeg(Site.ImageSources("JPegGraphs.aspx")(n - 1))
        ' The answer holds the JPEG alone, up to its end marker.
        Assert.Equal(New Byte() {&HFF, &HD9}, data.Skip(data.Length - 2).ToArray())
        Dim image As New Bitmap(New MemoryStream(data))
        Assert.Equal(New Size(435, 265), image.Size)
        Return image
    End Function

    <Fact>
    Public Sub PageShowsSixImagesThatPointBackAtThePage()
        Dim sources As String() = Site.ImageSources("JPegGraphs.aspx")
        Assert.Equal(6, sources.Length)
        For n As Integer = 1 To 6
            Assert.StartsWith(Site.Root & "JPegGraphs.aspx?Ctrl=NetGraph" & n & "&", sources(n - 1))
            Assert.EndsWith("&GraphType=" & GraphTypes(n - 1), sources(n - 1))
        Next
    End Sub

    <Fact>
    Public Sub LineImageFillsUnderTheLineUpToTheLastPoint()
        Dim image As Bitmap = GraphImage(4)
        ' SteelBlue at 50% over white under the December point; past it, the white background.
        Site.AssertColor(Color.FromArgb(162, 192, 218), image, 420, 150)
        Site.AssertColor(Color.White, image, 431, 150)
    End Sub

    <Fact>
    Public Sub BarImageDrawsEachBarInItsItemsColour()
        Dim image As Bitmap = GraphImage(2)
        ' The second bar (Apples) is a fruit, the last (Cabbage) a vegetable.
        Site.AssertColor(Color.Red, image, 100, 200)
        Site.AssertColor(Color.Purple, image, 410, 200)
    End Sub

    <Fact>
    Public Sub PieLegendGivesItemsWithoutColourTheDefaultsInTurn()
        Dim image As Bitmap = GraphImage(3)
        ' The swatches stand right of the 261 px pie, one every 18 px; their edges take the slice's colour.
        Dim expected As Color() = {Color.Blue, Color.Red, Color.Green, Color.Orange}
        For k As Integer = 0 To 3
            Site.AssertColor(expected(k), image, 278, 20 + 18 * k)
        Next
    End Sub

    <Fact>
    Public Sub LineImageOfNetGraph1ShowsTheTileAndTheLogo()
        Dim image As Bitmap = GraphImage(1)
        Site.AssertColor(Color.FromArgb(0, 102, 153), image, 100, 35)
        Site.AssertColor(Color.FromArgb(204, 221, 238), image, 433, 263)
    End Sub

End Class
