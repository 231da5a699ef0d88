Imports System.Drawing
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Requests to the site that test.sh serves, at SITE_URL.
''' </summary>
Public Module Site

    Public ReadOnly Root As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/NetFlashGraphs/")

    Public Function Fetch(ByVal url As String, Optional ByRef contentType As String = Nothing) As Byte()
        Using client As New WebClient()
            Dim data As Byte() = client.DownloadData(New Uri(New Uri(Root), url))
            contentType = client.ResponseHeaders("Content-Type")
            Return data
        End Using
    End Function

    Public Function Text(ByVal url As String) As String
        Return System.Text.Encoding.UTF8.GetString(Fetch(url))
    End Function

    ''' <summary>
    ''' The first capture of each match of the pattern in the page, HTML-decoded.
    ''' </summary>
    Public Function Attributes(ByVal page As String, ByVal pattern As String) As String()
        Return Regex.Matches(page, pattern).Cast(Of Match)().Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    ''' <summary>
    ''' The src of each img on the page, in order.
    ''' </summary>
    Public Function ImageSources(ByVal page As String) As String()
        Return Attributes(Text(page), "<img src=""([^""]*)""")
    End Function

    ''' <summary>
    ''' The answer to url, which must be a JPEG.
    ''' </summary>
    Public Function Jpeg(ByVal url As String) As Byte()
        Dim contentType As String = Nothing
        Dim data As Byte() = Fetch(url, contentType)
        Xunit.Assert.Equal("image/jpeg", contentType)
        Return data
    End Function

    Public Sub AssertColor(ByVal expected As Color, ByVal image As Bitmap, ByVal x As Integer, ByVal y As Integer)
        ' JPEG shifts colours a little; 40 per channel still tells the site's colours apart.
        Dim actual As Color = image.GetPixel(x, y)
        Xunit.Assert.True(Math.Abs(CInt(actual.R) - expected.R) <= 40 AndAlso Math.Abs(CInt(actual.G) - expected.G) <= 40 AndAlso Math.Abs(CInt(actual.B) - expected.B) <= 40, _
                          String.Format("pixel ({0},{1}) is {2}, expected {3}", x, y, actual, expected))
    End Sub

End Module
