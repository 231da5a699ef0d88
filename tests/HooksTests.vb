Imports System.Drawing
Imports System.IO
Imports Xunit

''' <summary>
''' NetGraph's BeforeFlushResponse and GraphQuality, through the tests' own page Hooks/Hooks.aspx.
''' </summary>
Public Class HooksTests

    ''' <summary>
    ''' The JPEG answer of graph n (1 to 3) on the page, through the URL that the page gives it.
    ''' </summary>
    Private Shared Function GraphJpeg(ByVal n As Integer) As Byte()
        Return Site.Jpeg(Site.ImageSources("Hooks.aspx")(n - 1))
    End Function

    <Fact>
    Public Sub BeforeFlushResponseHandlersBitmapIsSent()
        Dim image As New Bitmap(New MemoryStream(GraphJpeg(1)))
        Assert.Equal(New Size(120, 60), image.Size)
        Site.AssertColor(Color.FromArgb(40, 200, 160), image, 60, 30)
    End Sub

    <Fact>
    Public Sub LowestQualityJpegIsSmallerThanBest()
        Assert.True(GraphJpeg(3).Length < GraphJpeg(2).Length)
    End Sub

End Class
