' Supplies the same six data sets as the default page to graph controls, and also paints a custom
' background on the first graph. Each GraphBinding handler appends its points to the DataValues it
' receives. NetGraph1 also raises AfterRenderBackground with a JpgRenderEventArgs that exposes a
' Graphics and the Bitmap it draws on, and the handler paints onto them. On every such event, two
' image files are read from the application's Images folder: the first is tiled as a backdrop, and
' the second is laid on top of it.
Imports NetFlashGraphControls
Imports System.Drawing
Imports System.Drawing.Drawing2D
Public Class JPegGraphs
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Left empty: the graphs get their data only from the GraphBinding handlers, and the image
    ''' work happens in the AfterRenderBackground handler.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Twelve monthly points, each with a URL and a full month caption. Only October uses a
    ''' different URL.
    ''' </summary>
    Private Sub NetGraph1_GraphBinding(ByVal sender As System.Object, ByVal e As NetFlashGraphControls.DataValues) Handles NetGraph1.GraphBinding
        e.Add("Jan 04", 144256, "http://www.chart-vendor.example", "January 2004")
        e.Add("Feb 04", 127552, "http://www.chart-vendor.example", "February 2004")
        e.Add("Mar 04", 113225, "http://www.chart-vendor.example", "March 2004")
        e.Add("Apr 04", 156225, "http://www.chart-vendor.example", "April 2004")
        e.Add("May 04", 166235, "http://www.chart-vendor.example", "May 2004")
        e.Add("Jun 04", 142554, "http://www.chart-vendor.example", "June 2004")
        e.Add("Jul 04", 136875, "http://www.chart-vendor.example", "July 2004")
        e.Add("Aug 04", 192854, "http://www.chart-vendor.example", "August 2004")
        e.Add("Sep 04", 111854, "http://www.chart-vendor.example", "September 2004")
        e.Add("Oct 04", 123625, "http://www.site-author.example", "October 2004")
        e.Add("Nov 04", 165854, "http://www.chart-vendor.example", "November 2004")
        e.Add("Dec 04", 178225, "http://www.chart-vendor.example", "December 2004")
    End Sub

    Private Sub NetGraph2_GraphBinding(ByVal sender As Object, ByVal e As NetFlashGraphControls.DataValues) Handles NetGraph2.GraphBinding

        ' Red marks the first six entries and purple the last six, so one graph shows two groups
        ' that are told apart only by colour.
        e.Add("Lemmons", 18252, "", "", Color.Red)
        e.Add("Apples", 18552, "", "", Color.Red)
        e.Add("Pears", 14256, "", "", Color.Red)
        e.Add("Grapes", 16552, "", "", Color.Red)
        e.Add("Oranges", 11525, "", "", Color.Red)
        e.Add("Banana", 11485, "", "", Color.Red)

        ' The purple group starts here. The empty URL and caption strings are the same as above.
        e.Add("Potatoes", 12552, "", "", Color.Purple)
        e.Add("Broccoli", 14556, "", "", Color.Purple)
        e.Add("Peas", 13252, "", "", Color.Purple)
        e.Add("Avocados", 16225, "", "", Color.Purple)
        e.Add("Tomatoes", 17415, "", "", Color.Purple)
        e.Add("Cabbage", 18541, "", "", Color.Purple)

    End Sub

    Private Sub NetGraph3_GraphBinding(ByVal sender As System.Object, ByVal e As NetFlashGraphControls.DataValues) Handles NetGraph3.GraphBinding

        ' Each point carries its own URL as the third argument and an empty fourth string.
        e.Add("Wheat", 11252, "http://www.microsoft.com", "")
        e.Add("Rice", 12552, "http://www.google.com", "")
        e.Add("Corn", 14256, "http://www.yahoo.com", "")
        e.Add("Barley", 27552, "http://www.macromedia.com", "")

    End Sub

    Private Sub NetGraph4_GraphBinding(ByVal sender As Object, ByVal e As NetFlashGraphControls.DataValues) Handles NetGraph4.GraphBinding
        ' The D suffix makes these Decimal literals, so fractional values like 21.23 are passed
        ' where the other handlers pass whole numbers. The July line is written as 16D so that it
        ' stays a Decimal.
        e.Add("Jan 04", 14.23D, "", "January 2004")
        e.Add("Feb 04", 18.75D, "", "February 2004")
        e.Add("Mar 04", 21.23D, "", "March 2004")
        e.Add("Apr 04", 11.25D, "", "April 2004")
        e.Add("May 04", 15.62D, "", "May 2004")
        e.Add("Jun 04", 17.23D, "", "June 2004")
        e.Add("Jul 04", 16D, "", "July 2004")
        e.Add("Aug 04", 14.23D, "", "August 2004")
        e.Add("Sep 04", 14.58D, "", "September 2004")
        e.Add("Oct 04", 20.09D, "", "October 2004")
        e.Add("Nov 04", 16.25D, "", "November 2004")
        e.Add("Dec 04", 14.24D, "", "December 2004")

    End Sub

    Private Sub NetGraph5_GraphBinding(ByVal sender As System.Object, ByVal e As NetFlashGraphControls.DataValues) Handles NetGraph5.GraphBinding

        ' Every country uses Color.Green, so the blank line before South Africa only splits the
        ' source visually and does not start a new colour group.
        e.Add("England", 235252, "", "", Color.Green)
        e.Add("France", 425552, "", "", Color.Green)
        e.Add("Germany", 154256, "", "", Color.Green)
        e.Add("Japan", 785552, "", "", Color.Green)
        e.Add("Belgium", 451525, "", "", Color.Green)
        e.Add("Mexico", 145485, "", "", Color.Green)

        e.Add("South Africa", 554552, "", "", Color.Green)
        e.Add("United Arab Emirates", 841556, "", "", Color.Green)
        e.Add("South Korea", 623252, "", "", Color.Green)
        e.Add("Switzerland", 142225, "", "", Color.Green)
        e.Add("Brazil", 442415, "", "", Color.Green)

    End Sub

    Private Sub NetGraph6_GraphBinding(ByVal sender As System.Object, ByVal e As NetFlashGraphControls.DataValues) Handles NetGraph6.GraphBinding

        ' Three entries, each in a different blue, so no two share a colour.
        e.Add("Internet Explorer", 44252, "", "", Color.Blue)
        e.Add("FireFox", 12552, "", "", Color.LightBlue)
        e.Add("Netscape", 14256, "", "", Color.SlateBlue)

    End Sub

    ''' <summary>
    ''' Paints onto the Graphics and Bitmap taken from the event arguments. Later calls paint over
    ''' earlier ones, so the tiled backdrop must come first and the header image second.
    ''' </summary>
    Private Sub NetGraph1_AfterRenderBackground(ByVal sender As Object, ByVal e As NetFlashGraphControls.JpgRenderEventArgs) Handles NetGraph1.AfterRenderBackground
        ' Server.MapPath(Request.ApplicationPath) turns the application's virtual root into a
        ' physical folder, and the image name is appended to it. The file must therefore sit in
        ' the deployed site's Images folder, and a missing file makes the Bitmap constructor
        ' throw.
        Dim filename As String = Server.MapPath(Request.ApplicationPath) & "/Images/BG_Menu_Bar.gif"
        Dim menubar As Bitmap = New Bitmap(filename)
        ' A TextureBrush tiles its image by default. Filling a rectangle from (0,0) to the
        ' bitmap's full size covers the whole surface with copies of the small image: for a 400 by
        ' 300 bitmap the rectangle is 0,0,400,300. The brush is disposed at End Using, before its
        ' source bitmap is disposed.
        Using tile As New TextureBrush(menubar)
            e.Grahics.FillRectangle(tile, New RectangleF(0, 0, e.Bitmap.Width, e.Bitmap.Height))
        End Using
        ' Freed only after the brush that used it is gone.
        menubar.Dispose()

        ' Loaded after the tiling so that it is drawn over the backdrop instead of under it.
        Dim logopath As String = Server.MapPath(Request.ApplicationPath) & "/Images/Header.png"

        Dim logoimage As New Bitmap(logopath)
        ' Placed with its top-left corner at the origin, on top of the tiled fill. Drawing it
        ' before FillRectangle would cover it up.
        e.Grahics.DrawImage(logoimage, New PointF(0, 0))
        ' Disposing the bitmap releases the image file it was loaded from, which stays locked
        ' until then.
        logoimage.Dispose()
    End Sub
End Class
