Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports Xunit

''' <summary>
''' NetGraph's BeforeFlushResponse, GraphQuality, unset settings and unusual data, through the tests'
''' own page Hooks/Hooks.aspx.
''' </summary>
Public Class HooksTests

    ''' <summary>
    ''' The JPEG answer of graph n (1 to 3) on the page, through the URL that the page gives it.
    ''' </summary>
    Private Shared Function GraphJpeg(ByVal n As Integer) As Byte()
        Return Site.Jpeg(Site.ImageSources("Hooks.aspx")(n - 1))
    End Function

    Private Shared Function GraphImage(ByVal n As Integer) As Bitmap
        Return New Bitmap(New MemoryStream(GraphJpeg(n)))
    End Function

    <Fact>
    Public Sub BeforeFlushResponseHandlersBitmapIsSent()
        Dim image As Bitmap = GraphImage(1)
        Assert.Equal(New Size(120, 60), image.Size)
        Site.AssertColor(Color.FromArgb(40, 200, 160), image, 60, 30)
    End Sub

    <Fact>
    Public Sub LowestQualityJpegIsSmallerThanBest()
        Assert.True(GraphJpeg(3).Length < GraphJpeg(2).Length)
    End Sub

    <Fact>
    Public Sub UnsetBackColorLineColorAndGraphTypeTakeTheirDefaults()
        ' The line graph sets neither BackColor nor LineColor, the pie graph no GraphType.
        Dim image As Bitmap = GraphImage(4)
        ' Both ends of the background's gradient.
        Site.AssertColor(Color.White, image, 2, 100)
        Site.AssertColor(Color.White, image, 431, 100)
        ' The left edge of the first point.
        Site.AssertColor(Color.Black, image, 58, 18)
        Assert.EndsWith("&GraphType=JpgPie", Site.ImageSources("Hooks.aspx")(4))
    End Sub

    <Fact>
    Public Sub FourBarsOrPointsTakeNoMoreThanTheirLabelsSlots()
        ' Each slot is at most a sixth of the image wide, so the right of the plot stays white.
        Site.AssertColor(Color.White, GraphImage(2), 415, 200)
        Site.AssertColor(Color.White, GraphImage(4), 415, 200)
    End Sub

    <Fact>
    Public Sub DataAnswerHoldsALabelWithAnAmpersand()
        Dim document As New XmlDocument()
        document.LoadXml(Site.Text("Hooks.aspx?Ctrl=Best&GraphType=FlashBar"))
        Assert.Equal("Apr & May", document.SelectSingleNode("/Results/Result[4]/Label").InnerText)
    End Sub

    <Theory>
    <InlineData("Values=5")>
    <InlineData("Values=0,0")>
    <InlineData("Values=")>
    Public Sub GraphsOfOneValueOnlyZerosOrNoValuesAnswerJpegs(ByVal query As String)
        For Each source As String In Site.ImageSources("Hooks.aspx?" & query)
            Site.Jpeg(source)
        Next
    End Sub

End Class
