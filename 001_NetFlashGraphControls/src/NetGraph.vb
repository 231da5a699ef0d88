' Renders a web chart in two requests. On a page request it writes either an img tag or a Flash
' object and embed pair whose address points back to the page and names this control's UniqueID.
' On a later request whose Ctrl query value equals that UniqueID, it answers with the chart data
' and ends the response. In that request OnPreRender raises GraphBinding so the page fills a
' DataValues list, gives uncoloured items a palette colour, and RenderGraphData then sends either
' an XML list of the items or a GDI+ JPEG. The JPEG path paints a gradient, raises
' AfterRenderBackground, draws a pie, bar or line chart, raises BeforeFlushResponse and encodes
' the bitmap. Settings live in ViewState, and several render methods write defaults back into it
' when a colour is empty.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Imaging

''' <summary>
''' In ToolboxData, {0} is replaced by the page's tag prefix when the control is dropped onto a form
''' from the toolbox.
''' </summary>
<DefaultProperty("Text"), _
 ToolboxData("<{0}:NetGraph runat=server></{0}:NetGraph>")> _
Public Class NetGraph
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' Raised only in the request this control answers. The handler receives an empty DataValues
    ''' and adds the items; their order is the order of bars, points, legend rows and XML results.
    ''' </summary>
    Public Event GraphBinding As GraphBindingEventHandler
    ''' <summary>
    ''' Raised after the gradient background is painted and before the chart is drawn. The code
    ''' re-reads e.Bitmap after the handlers return.
    ''' </summary>
    Public Event AfterRenderBackground As AfterRenderBackgroundEventHandler
    ''' <summary>
    ''' Raised after the chart is drawn and its Graphics disposed, just before the JPEG is written,
    ''' so a handler that draws must make its own Graphics.
    ''' </summary>
    Public Event BeforeFlushResponse As BeforeFlushResponseEventHandler

    ''' <summary>
    ''' Items without an ItemColor take these in turn and wrap after the twelfth. Example: the 13th
    ''' uncoloured position gets Blue again and the 14th gets Red.
    ''' </summary>
    Private _DefaultColors() As Color = New Color() {Color.Blue, Color.Red, Color.Green, Color.Orange, _
                                                     Color.Yellow, Color.Purple, Color.Gray, Color.Brown, _
                                                     Color.Cyan, Color.Gold, Color.Pink, Color.Salmon}

    <Category("Appearance"), _
     Description("The color used to create a gradient background")> _
    Public Property GradientColor() As Color
        Get
            ' When the key was never set, ViewState returns Nothing, and CType turns Nothing into
            ' the type's default: Color.Empty for colours, 0 for integers, the zero member for
            ' enums. The Catch branch only runs when a stored value cannot be converted, so the
            ' fallback in the Catch is not the unset value. The same holds for every property
            ' below but FillOpacity and GraphType, which return their declared defaults when unset.
            Try
                Return CType(ViewState("GradientColor"), Color)
            Catch ex As Exception
                Return Color.Empty
            End Try
        End Get
        Set(ByVal Value As Color)
            ViewState("GradientColor") = Value
        End Set
    End Property

    ''' <summary>
    ''' Used as a percentage: RenderJpgLine turns it into the fill alpha, and RenderFlash passes it
    ''' unchanged to the movie as FillTransparency.
    ''' </summary>
    <Category("Appearance"), _
     DefaultValue(50), _
     Description("Range 0-100, specifies the Opacity of the fill under a line graph")> _
    Public Property FillOpacity() As Integer
        Get
            Try
                ' The If operator supplies 50 when the key is unset, so this property, unlike most
                ' here, returns its declared default.
                Return CType(If(ViewState("FillOpacity"), 50), Integer)
            Catch ex As Exception
                Return 50
            End Try
        End Get
        Set(ByVal Value As Integer)
            ViewState("FillOpacity") = Value
        End Set
    End Property

    ''' <summary>
    ''' The JPEG path adds 180 to this angle before building the gradient brush, while the movie
    ''' receives the raw value.
    ''' </summary>
    <Category("Appearance"), _
    Description("Range 0-360, specifies the angle of the background gradient"), _
    DefaultValue(0)> _
    Public Property GradientAngle() As Integer
        Get
            Try
                Return CType(ViewState("GradientAngle"), Integer)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            ViewState("GradientAngle") = Value
        End Set
    End Property

    <Category("Appearance"), _
    Description("Specifies the line color used for rendering graphs"), _
    DefaultValue(GetType(Color), "Black")> _
    Public Property LineColor() As Color
        Get
            Try
                Return CType(ViewState("LineColor"), Color)
            Catch ex As Exception
                Return Color.Black
            End Try
        End Get
        Set(ByVal Value As Color)
            ViewState("LineColor") = Value
        End Set
    End Property
    <Category("Appearance"), _
    Description("Specifies the fill color for region under a line graph"), _
    DefaultValue(GetType(Color), "Lime")> _
    Public Property FillColor() As Color
        Get
            Try
                Return CType(ViewState("FillColor"), Color)
            Catch ex As Exception
                Return Color.Lime
            End Try
        End Get
        Set(ByVal Value As Color)
            ViewState("FillColor") = Value
        End Set
    End Property

    <Category("Appearance"), _
    Description("Specifies the Jpeg quality for Jpeg graphs."), _
    DefaultValue(GetType(NetFlashGraphControls.GraphQuality), "Best")> _
    Public Property GraphQuality() As GraphQuality
        Get
            Try
                Return CType(ViewState("GraphQuality"), GraphQuality)
            Catch ex As Exception
                Return GraphQuality.Best
            End Try
        End Get
        Set(ByVal Value As GraphQuality)
            ViewState("GraphQuality") = Value
        End Set
    End Property

    <Category("Appearance"), _
     Description("Specifies the color of the grid lines on bar and line graphs"), DefaultValue(GetType(Color), "Black")> _
    Public Property GridLineColor() As Color
        Get
            Try
                Return CType(ViewState("GridLineColor"), Color)
            Catch ex As Exception
                Return Color.Black
            End Try
        End Get
        Set(ByVal Value As Color)
            ViewState("GridLineColor") = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses both the render path in Render and the chart drawn in RenderJPGGraphData.
    ''' </summary>
    <Category("Appearance"), Description("Specifies the type of graph"), DefaultValue(GetType(NetFlashGraphControls.GraphType), "JpgPie")> _
    Public Property GraphType() As GraphType
        Get
            Try
                ' An unset key falls back to JpgPie through the If operator rather than to the
                ' enum's zero member.
                Return CType(If(ViewState("GraphType"), GraphType.JpgPie), GraphType)
            Catch ex As Exception
                Return GraphType.JpgPie
            End Try
        End Get
        Set(ByVal Value As GraphType)
            ViewState("GraphType") = Value
        End Set
    End Property

    ''' <summary>
    ''' The bar and line charts add these four margins to their measured margins, while the pie and
    ''' legend use them directly as pixel offsets.
    ''' </summary>
    <Category("Layout"), Description("Specifies the left margin of the graph"), DefaultValue(0)> _
    Public Property LeftMargin() As Integer
        Get
            Try
                Return CType(ViewState("LeftMargin"), Integer)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            ViewState("LeftMargin") = Value
        End Set
    End Property

    <Category("Layout"), Description("Specifies the right margin of the graph"), DefaultValue(0)> _
    Public Property RightMargin() As Integer
        Get
            Try
                Return CType(ViewState("RightMargin"), Integer)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            ViewState("RightMargin") = Value
        End Set
    End Property

    <Category("Layout"), Description("Specifies the bottom margin of the graph"), DefaultValue(0)> _
    Public Property BottomMargin() As Integer
        Get
            Try
                Return CType(ViewState("BottomMargin"), Integer)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            ViewState("BottomMargin") = Value
        End Set
    End Property

    <Category("Layout"), Description("Specifies the top margin of the graph"), DefaultValue(0)> _
    Public Property TopMargin() As Integer
        Get
            Try
                Return CType(ViewState("TopMargin"), Integer)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)
            ViewState("TopMargin") = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the pixel count from Width only when its text carries "px". Example: a Width of 300px
    ''' gives "300px", then "300", then 300. An unset Width or a percentage gives 435.
    ''' </summary>
    Private ReadOnly Property MyWidth() As Integer
        Get
            Dim MyW As Integer = 435
            If InStr(Width.ToString, "px", CompareMethod.Text) > 0 Then
                ' The string left after removing "px" is converted implicitly to Integer.
                MyW = Replace(Width.ToString, "px", "")
            End If
            Return MyW
        End Get
    End Property

    ''' <summary>
    ''' Same rule as MyWidth: a pixel Height is parsed, and anything else gives 265.
    ''' </summary>
    Private ReadOnly Property MyHeight() As Integer
        Get
            Dim MyH As Integer = 265
            If InStr(Height.ToString, "px", CompareMethod.Text) > 0 Then
                MyH = Replace(Height.ToString, "px", "")
            End If
            Return MyH
        End Get
    End Property

    Private _font As Font
    Private ReadOnly Property MyFont() As Font
        Get
            ' The Font object is created on the first access and shared by the later ones.
            If _font Is Nothing Then _font = New Font("Arial", 8, FontStyle.Bold)
            Return _font
        End Get
    End Property

    ''' <summary>
    ''' Every axis label is rotated by this many degrees. Because sin 25° is about 0.42 and cos 25°
    ''' about 0.91, a 100 px label rises about 42 px and spans about 91 px across.
    ''' </summary>
    Private ReadOnly Property TextAngle() As Integer
        Get
            Return -25
        End Get
    End Property

    ''' <summary>
    ''' Empty colours are written back into ViewState here, so they persist with the page. Only
    ''' markup is produced in this pass, since the data arrives in the later request.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        If GridLineColor.IsEmpty Then GridLineColor = Color.Black
        If LineColor.IsEmpty Then LineColor = Color.Black
        If FillColor.IsEmpty Then FillColor = Color.Lime
        If ForeColor.IsEmpty Then ForeColor = Color.Black
        Select Case GraphType
            Case NetFlashGraphControls.GraphType.FlashBar, NetFlashGraphControls.GraphType.FlashLine, NetFlashGraphControls.GraphType.FlashPie
                RenderFlash(output)
            Case NetFlashGraphControls.GraphType.JpgBar, NetFlashGraphControls.GraphType.JpgLine, NetFlashGraphControls.GraphType.JpgPie
                RenderJPG(output)
        End Select
    End Sub

    ''' <summary>
    ''' Writes a DIV holding an img tag whose src is this page again, marked with Ctrl, so the
    ''' browser's image request runs OnPreRender on this control.
    ''' </summary>
    Private Sub RenderJPG(ByVal output As HtmlTextWriter)
        Try

            Dim divHtml As String = "<DIV"

            Dim sPostback As String
            Try
                sPostback = MyBase.Page.Request.Url.ToString
                ' Example: a page address with no query string gains ?Ctrl=Graph1, and one that
                ' already has ?id=4 gains &Ctrl=Graph1.
                If sPostback.IndexOf("?") > 0 Then
                    sPostback &= "&Ctrl=" & Me.UniqueID
                Else
                    sPostback &= "?Ctrl=" & Me.UniqueID
                End If
                ' TickCount makes the src differ on each render, so a cached image from an earlier
                ' render is not reused.
                sPostback &= "&TickCount=" & Environment.TickCount.ToString
                ' GraphType travels in the query string because RenderGraphData reads the chart
                ' family from there, not from the property.
                sPostback &= "&GraphType=" & GraphType.ToString
            Catch ex As Exception

            End Try

            ' Absolute positioning is added only when both LEFT and TOP style entries are present,
            ' and their text is copied as given.
            If Not Style("LEFT") Is Nothing And Not Style("TOP") Is Nothing Then
                divHtml &= " style=""POSITION: absolute; LEFT: " & Style("LEFT") & "; TOP: " & Style("TOP") & """"
            End If
            divHtml &= ">"
            ' HtmlAttributeEncode turns the & separators into &amp; inside the attribute.
            Dim grapHtml As String = divHtml & "<img src=""" & HttpUtility.HtmlAttributeEncode(sPostback) & """ width=""" & MyWidth.ToString() & _
            "px"" height=""" & _
                MyHeight.ToString & _
            "px"" /></DIV>"
            ' The img width and height repeat MyWidth and MyHeight, which also size the bitmap in
            ' RenderJPGGraphData, so the image is shown unscaled.
            output.Write(grapHtml)
        Catch ex As Exception
            ' On failure the exception message is written into the page where the graph would be.
            output.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the object and embed markup for one of three movies and passes every appearance
    ''' setting in the movie's query string. The movie itself fetches the data later.
    ''' </summary>
    Private Sub RenderFlash(ByVal output As HtmlTextWriter)
        Try

            ' The fallback is stored in ViewState. If BackColor is also empty, GradientColor stays
            ' empty and its hex value below is the empty string.
            If GradientColor.IsEmpty Then GradientColor = Me.BackColor

            Dim MyH As Integer = MyHeight
            Dim MyW As Integer = MyWidth
            ' For an opaque colour, Hex of ToArgb gives eight digits AARRGGBB, and Mid from
            ' position 3 drops the alpha pair. Example: Red is FFFF0000, which becomes FF0000.
            ' Color.Empty has ToArgb 0, so Hex gives "0" and the result is empty.
            Dim hexBackColor As String = Mid(Hex(BackColor.ToArgb), 3, 100)
            Dim hexFillColor As String = Mid(Hex(FillColor.ToArgb), 3, 100)
            Dim hexFontColor As String = Mid(Hex(ForeColor.ToArgb), 3, 100)
            Dim hexLineColor As String = Mid(Hex(LineColor.ToArgb), 3, 100)
            Dim hexGradientColor As String = ""
            If Not GradientColor.IsEmpty Then
                hexGradientColor = Mid(Hex(GradientColor.ToArgb), 3, 100)
            End If
            Dim hexGridLineColor As String = Mid(Hex(GridLineColor.ToArgb), 3, 100)

            Dim swfFileName As String

            ' Only the three Flash types reach this method through Render, so swfFileName is
            ' always set here.
            Select Case GraphType
                Case NetFlashGraphControls.GraphType.FlashBar
                    swfFileName = "NetFlashBar.swf"
                Case NetFlashGraphControls.GraphType.FlashLine
                    swfFileName = "NetFlashLine.swf"
                Case NetFlashGraphControls.GraphType.FlashPie
                    swfFileName = "NetFlashPie.swf"
            End Select

            Dim movie As String
            Try
                ' Example: an application path of "/" becomes empty after TrimEnd and gives
                ' /FlashResources/NetFlashBar.swf, while "/App" gives
                ' /App/FlashResources/NetFlashBar.swf.
                If Not Page Is Nothing Then
                    movie = Page.Request.ApplicationPath.TrimEnd("/"c) & "/FlashResources/" & swfFileName
                Else
                    ' Without a page the movie path is relative to the current address.
                    movie = "FlashResources/" & swfFileName
                End If
            Catch
                movie = "FlashResources/" & swfFileName
            End Try

            Dim divHtml As String = "<DIV"
            Dim flashSource As String
            Dim postBackURL As String
            Dim ctrlUniqueID As String

            Try
                ' PostURL is the page path without its query string, encoded for the attribute. If
                ' this fails, both values stay Nothing and concatenate as empty strings.
                postBackURL = HttpUtility.HtmlAttributeEncode(Page.Request.Path)
                ctrlUniqueID = Me.UniqueID
            Catch ex As Exception

            End Try


            If Not Style("LEFT") Is Nothing And Not Style("TOP") Is Nothing Then
                divHtml &= " style=""POSITION: absolute; LEFT: " & Style("LEFT") & "; TOP: " & Style("TOP") & """"
            End If
            divHtml &= ">"
            ' The object and the embed tag load the same movie with the same settings.
            movie &= "?GraphType=" & GraphType.ToString & _
                 "&FillTransparency=" & FillOpacity.ToString & "&BgColor=" & hexBackColor & _
                 "&GradientAngle=" & GradientAngle.ToString & "&GradientColor=" & hexGradientColor & "&TickCount=" & Environment.TickCount.ToString & "&PostURL=" & postBackURL & _
                 "&UniqueID=" & ctrlUniqueID & "&GraphHeight=" & MyH.ToString & "&GraphWidth=" & MyW.ToString & _
                 "&FillColor=" & hexFillColor & "&FontColor=" & hexFontColor & _
                 "&LineColor=" & hexLineColor & "&GridLineColor=" & hexGridLineColor & _
                 "&RightMargin=" & RightMargin.ToString & "&LeftMargin=" & LeftMargin.ToString & _
                 "&TopMargin=" & TopMargin.ToString & "&BottomMargin=" & BottomMargin.ToString
            ' Both tags take the same size and background as the img path would. The bgcolor
            ' parameter is the hex value prefixed with #.
            flashSource = divHtml & "<!--url's used in the movie-->" & vbCrLf & "<!--text used in the movie-->" & vbCrLf & _
                "<!-- saved from url=(0013)about:internet -->" & vbCrLf & _
                "<object classid=""clsid:d27cdb6e-ae6d-11cf-96b8-444553540000"" codebase=""http://fpdownload.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=7,0,0,0"" width=""" & MyW & """ " & _
                "height=""" & MyH & """ id=""MyGraph"" align=""middle"">" & vbCrLf & _
                "<param name=""allowScriptAccess"" value=""sameDomain"" />" & vbCrLf & _
                "<param name=""movie"" value=""" & movie & """ />" & vbCrLf & _
                "<param name=""quality"" value=""high"" />" & vbCrLf & _
                "<param name=""bgcolor"" value=""#" & hexBackColor & """ />" & vbCrLf & _
                "<param name=""menu"" value=""false"" />" & vbCrLf & _
                "<embed src=""" & movie & """ quality=""high"" bgcolor=""#" & hexBackColor & """ width=""" & MyW.ToString & """ height=""" & MyH.ToString & """ name=""MyGraph"" align=""middle"" " & _
                "allowScriptAccess=""sameDomain"" type=""application/x-shockwave-flash"" pluginspage=""http://www.macromedia.com/go/getflashplayer"" />" & vbCrLf & _
                "</object></DIV>"
            output.Write(flashSource)
        Catch ex As Exception
            ' As in RenderJPG, a failure shows its message in the page instead of the movie.
            output.Write(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The handler fills the DataValues it receives. OnPreRender passes a fresh, empty list.
    ''' </summary>
    Public Delegate Sub GraphBindingEventHandler(ByVal sender As Object, ByVal e As DataValues)
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)

        Try
            ' Other instances on the same page, and requests without Ctrl, skip the data path
            ' entirely and render normally.
            If Page.Request.QueryString("Ctrl") = Me.UniqueID Then
                Dim data As New DataValues
                Dim i As Integer
                ' With no handler attached the list stays empty, so the Flash path answers with an
                ' empty Results element and the JPEG path draws only the background, axes and
                ' grid.
                RaiseEvent GraphBinding(Me, data)
                ' i follows each item's position, whether or not it already has a colour, so the
                ' palette entry depends on position. Example: items 0 and 2 uncoloured get Blue
                ' and Green.
                For Each d As DataValue In data
                    If d.ItemColor.IsEmpty Then d.ItemColor = _DefaultColors(i)
                    i += 1
                    If i >= _DefaultColors.Length Then i = 0
                Next
                ' RenderGraphData writes the whole reply and ends the response itself, so this End
                ' runs only if that did not stop the thread.
                RenderGraphData(data)
                ' Response.End aborts the thread. The Catch below still runs for that abort, and
                ' under Mono the abort may not carry on, so the page renders on; both render paths
                ' have already sent their data and suppressed any further content.
                Page.Response.End()
            End If
        Catch ex As Exception
            ' Every exception here, including bad GraphType text, goes only to the debug output.
            Debug.WriteLine(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Both branches clear the response, write their output and end it, so nothing of the page
    ''' follows.
    ''' </summary>
    Protected Sub RenderGraphData(ByVal items As DataValues)
        ' The chart family comes from the query string, not from the property. Enum.Parse throws
        ' if the value is missing or not an exact member name, and OnPreRender catches that. Which
        ' JPEG chart is drawn is still chosen from the GraphType property in RenderJPGGraphData.
        Select Case CType([Enum].Parse(GetType(GraphType), Page.Request.QueryString("GraphType")), NetFlashGraphControls.GraphType)
            Case NetFlashGraphControls.GraphType.FlashBar, NetFlashGraphControls.GraphType.FlashLine, NetFlashGraphControls.GraphType.FlashPie
                RenderFlashGraphData(items)
            Case NetFlashGraphControls.GraphType.JpgBar, NetFlashGraphControls.GraphType.JpgLine, NetFlashGraphControls.GraphType.JpgPie
                RenderJPGGraphData(items)
        End Select
    End Sub
    ''' <summary>
    ''' JpgRenderEventArgs carries the bitmap, its Graphics and the items, and is shared by both
    ''' JPEG events.
    ''' </summary>
    Public Delegate Sub AfterRenderBackgroundEventHandler(ByVal sender As Object, ByVal e As JpgRenderEventArgs)
    Public Delegate Sub BeforeFlushResponseEventHandler(ByVal sender As Object, ByVal e As JpgRenderEventArgs)


    ''' <summary>
    ''' Draws the JPEG reply in a fixed order: the background gradient, then AfterRenderBackground,
    ''' then the chart, then BeforeFlushResponse, then encoding. The bitmap is MyWidth by MyHeight,
    ''' matching the img tag.
    ''' </summary>
    Private Sub RenderJPGGraphData(ByVal items As DataValues)
        Dim bmp As New System.Drawing.Bitmap(MyWidth, MyHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim bgColor As Color
        ' BackColor itself is left unchanged; only the local value falls back to white.
        If Me.BackColor.IsEmpty Then
            bgColor = Color.White
        Else
            bgColor = Me.BackColor
        End If
        If GridLineColor.IsEmpty Then GridLineColor = Color.Black
        If LineColor.IsEmpty Then LineColor = Color.Black
        ' In the image request, SaveImageToResponse ends the response before Render would run, so
        ' an unset ForeColor is Blue here, not the Black that Render would store.
        If ForeColor.IsEmpty Then ForeColor = Color.Blue
        If FillColor.IsEmpty Then FillColor = Color.Lime
        ' Storing bgColor makes an unset gradient a single flat colour.
        If GradientColor.IsEmpty Then GradientColor = bgColor
        ' background gradient
        Dim r As New Rectangle(-1, -1, bmp.Width + 1, bmp.Height + 1)
        ' Adding 180 puts BackColor, or white when it is unset, on the start side. At angle 0,
        ' BackColor is on the left and GradientColor on the right. The rectangle starts one pixel
        ' outside so the edge row and column are covered.
        Dim linGrBrush As New System.Drawing.Drawing2D.LinearGradientBrush(r, GradientColor, bgColor, GradientAngle + 180)
        ' The brush is disposed as soon as the fill is done.
        g.FillRectangle(linGrBrush, New RectangleF(-1, -1, bmp.Width + 1, bmp.Height + 1))
        linGrBrush.Dispose()
        Dim e As New JpgRenderEventArgs(bmp, g, items)
        RaiseEvent AfterRenderBackground(Me, e)
        bmp = e.Bitmap
        ' The chart drawn follows the GraphType property; the query string only chose this JPEG
        ' path.
        Select Case GraphType
            Case NetFlashGraphControls.GraphType.JpgPie
                RenderPie(bmp, g, items)
            Case NetFlashGraphControls.GraphType.JpgBar
                RenderJpgBar(bmp, g, items)
            Case NetFlashGraphControls.GraphType.JpgLine
                RenderJpgLine(bmp, g, items)
        End Select
        ' After this, the Graphics from FromImage can no longer be used by handlers of the next
        ' event.
        g.Dispose()
        RaiseEvent BeforeFlushResponse(Me, e)
        bmp = e.Bitmap

        Me.SaveImageToResponse(bmp, Page.Response)
    End Sub

    ''' <summary>
    ''' Answers the movie with one XML document listing every item in GraphBinding order, and sends
    ''' nothing else.
    ''' </summary>
    Private Sub RenderFlashGraphData(ByVal items As DataValues)
        Dim data As String = "<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?><Results>"
        For Each dv As DataValue In items
            Dim hexItemColor As String = ""
            If Not dv.ItemColor.IsEmpty Then
                ' Same slicing as in RenderFlash: an opaque item colour becomes RRGGBB. Items
                ' always have a colour by now because OnPreRender fills gaps.
                hexItemColor = Mid(Hex(dv.ItemColor.ToArgb), 3, 100)
            End If
            ' SecurityElement.Escape replaces <, >, &, quote and apostrophe with entities, so
            ' label and URL text cannot break the XML. Example result:
            ' <Result><Label>Q1</Label><Value>10</Value>…</Result>.
            data &= "<Result><Label>" & System.Security.SecurityElement.Escape(dv.Label) & "</Label>" & _
            "<Value>" & dv.Value.ToString & "</Value>" & _
            "<URL>" & System.Security.SecurityElement.Escape(dv.URL) & "</URL>" & _
            "<PopupLabel>" & System.Security.SecurityElement.Escape(dv.PopupLabel) & "</PopupLabel>" & _
            "<ItemColor>" & hexItemColor & "</ItemColor>" & _
            "</Result>"
        Next
        data &= "</Results>"
        ' Clear drops page markup already buffered and SuppressContent drops any written after
        ' the flush, so the reply is only XML even if the page renders on after End.
        Page.Response.Clear()
        Page.Response.Write(data)
        Page.Response.Flush()
        Page.Response.SuppressContent = True
        Page.Response.End()
    End Sub

    ''' <summary>
    ''' Encodes the bitmap as JPEG at the quality chosen by GraphQuality and makes it the whole
    ''' response.
    ''' </summary>
    Private Sub SaveImageToResponse(ByVal bmp As Bitmap, ByVal response As HttpResponse)
        ' Get a reference to the image codec. 
        Dim imageEncoder As ImageCodecInfo = GetEncoderInfo("image/jpeg")

        ' Create a Parameters object. 
        Dim encoderParameters As EncoderParameters

        ' Create one parameter for the Encoder object. 
        Dim myEncoderParam As EncoderParameter
        Dim myEncoder As Encoder = Encoder.Quality
        ' 100 also stays in place for any GraphQuality value not listed below.
        Dim qualityValue As Long = 100

        Select Case GraphQuality
            Case NetFlashGraphControls.GraphQuality.Best
                qualityValue = 100
            Case NetFlashGraphControls.GraphQuality.High
                qualityValue = 90
            Case NetFlashGraphControls.GraphQuality.MediumHigh
                qualityValue = 75
            Case NetFlashGraphControls.GraphQuality.Medium
                qualityValue = 50
            Case NetFlashGraphControls.GraphQuality.MediumLow
                qualityValue = 30
            Case NetFlashGraphControls.GraphQuality.Low
                qualityValue = 20
            Case NetFlashGraphControls.GraphQuality.Lowest
                qualityValue = 10
        End Select
        ' qualityValue is a Long, so the Int64 overload is used, which is the type the JPEG
        ' quality parameter takes.
        myEncoderParam = New EncoderParameter(myEncoder, qualityValue)
        encoderParameters = New EncoderParameters(1)
        encoderParameters.Param(0) = myEncoderParam

        ' Clearing first leaves only JPEG bytes in the buffered response. The content type can
        ' still be set after Save because nothing is sent before the flush.
        response.Clear()
        bmp.Save(response.OutputStream, imageEncoder, encoderParameters)

        ' ContentType is set after Save, but no bytes have been sent before the flush.
        response.ContentType = "image/jpeg"
        response.Flush()
        ' SuppressContent then End: output after the flush is dropped, as in the XML path.
        response.SuppressContent = True
        response.End()

    End Sub
    ''' <summary>
    ''' Returns the first installed encoder whose MIME type matches the text exactly, or Nothing
    ''' when none matches.
    ''' </summary>
    Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders() As ImageCodecInfo
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then Return encoders(j)
        Next j
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the height the tallest rotated label needs, plus 10 px. Example: a 100 px label
    ''' gives sin 25° × 100 = 42.26, rounded to 42, so the margin is 52. An empty list gives 10.
    ''' </summary>
    Private Function GetBottomMargin(ByVal items As DataValues, ByVal g As Graphics) As Integer
        'Figure out how big the bottom margin needs to be
        Dim curMargin As Integer = 0
        For Each dv As DataValue In items
            Dim size As SizeF = g.MeasureString(dv.Label, MyFont)
            Dim angleRads As Double = TextAngle * Math.PI / 180
            Dim t As Decimal = Math.Sin(Math.Abs(angleRads)) * size.Width
            If t > curMargin Then
                curMargin = Convert.ToInt32(t)
            End If
        Next
        Return curMargin + 10
    End Function

    ''' <summary>
    ''' A bar, a point's step and a label's slot are each at most a sixth of the image wide.
    ''' </summary>
    Private Function MaxSlotWidth(ByVal bmp As Bitmap) As Integer
        ' CInt rounds half to even. Example: the default width 435 / 6 = 72.5 gives 72.
        Return CInt(bmp.Width / 6)
    End Function

    ''' <summary>
    ''' Sizes the left margin from the widest item value in "Standard" format, which uses thousands
    ''' separators and two decimals, plus 7 px. Example: 1234.5 is measured as 1,234.50.
    ''' </summary>
    Private Function GetLeftMargin(ByVal items As DataValues, ByVal g As Graphics) As Integer
        'Figure out how big the left margin needs to be
        Dim curMargin As Integer = 0
        For Each dv As DataValue In items

            Dim size As SizeF = g.MeasureString(Format(dv.Value, "Standard"), MyFont)
            If size.Width > curMargin Then
                ' The Single width is converted to Integer by rounding.
                curMargin = size.Width
            End If
        Next
        Return curMargin + 7
    End Function

    ''' <summary>
    ''' Draws one rotated label per item below the plot, with each label's upper end placed over its
    ''' item's slot centre. Slots use the same width formula and one-sixth cap as the bars, so bar
    ''' labels line up under bar centres.
    ''' </summary>
    Private Sub DrawBottomCaption(ByVal maxValue As Decimal, ByVal g As Graphics, ByVal items As DataValues, ByVal bmp As Bitmap, ByVal marginRight As Integer, ByVal marginLeft As Integer, ByVal marginTop As Integer, ByVal marginBottom As Integer, ByVal minValue As Decimal, ByVal offsetX As Integer)
        Dim f As New Font("Arial", 8)
        'Figure out how wide the text labels should be
        Dim plotWidth As Integer = bmp.Width - marginRight - marginLeft
        Dim spacerWidth As Integer = 3

        ' Each item takes a 3 px spacer. Example: a 375 px plot with 5 items leaves 360 px, so
        ' each slot is 72 px.
        Dim stackedTextWidth As Integer = plotWidth - (items.Count * spacerWidth)
        If stackedTextWidth < 0 Then
            'Were going to overlap the text
            stackedTextWidth = plotWidth - items.Count
            ' When spacers alone exceed the plot, each item keeps a 1 px spacer, and
            ' stackedTextWidth can still be negative.
            spacerWidth = 1
        End If

        Dim itemWidth As Integer = marginLeft + spacerWidth
        Dim curPosX As Decimal = marginLeft + (itemWidth) + spacerWidth
        If items.Count <> 0 Then
            itemWidth = stackedTextWidth / items.Count
            If Me.GraphType = GraphType.JpgLine And items.Count > 1 Then
                ' For a line, n points have n - 1 gaps. Example: the same 360 px with 5 points
                ' gives 90 px, before the cap below.
                itemWidth = stackedTextWidth / (items.Count - 1)
            End If
        End If
        Dim maxItemWidth As Integer = MaxSlotWidth(bmp)
        If itemWidth > maxItemWidth Then itemWidth = maxItemWidth
        Dim i As Integer = 0
        For Each dv As DataValue In items
            Dim text As String = dv.Label
            Dim size As SizeF = g.MeasureString(text, f)
            ' The square bitmap is as tall as it is wide, which leaves room for text rising at
            ' 25°.
            Dim bmpAxis As New Bitmap(CInt(size.Width) + 10, CInt(size.Width) + 10)

            Dim go As Graphics = Graphics.FromImage(bmpAxis)
            Dim bgColor As Color = Color.FromArgb(255, 255 - ForeColor.R, 255 - ForeColor.B, 255 - ForeColor.G)
            ' The fill colour is derived from ForeColor so that MakeTransparent below can remove
            ' the background while leaving the text.
            go.FillRectangle(New SolidBrush(bgColor), New Rectangle(0, 0, bmp.Width, bmp.Height))
            ' DrawAngleText returns the horizontal span of the rotated text, which is subtracted
            ' below so the text ends at the slot centre.
            Dim textWidth As Decimal = DrawAngleText(go, text)
            go.Dispose()

            ' Example: item 2 with marginLeft 50, spacer 3, itemWidth 72, textWidth 90 and offsetX
            ' 0 gives 50 + 3 + 144 + 6 - 90 + 36 = 149.
            curPosX = marginLeft + spacerWidth + (i * itemWidth) + (i * spacerWidth) - textWidth + CInt(itemWidth / 2) + offsetX

            ' The label image's top edge sits on the bottom axis line.
            Dim pos As New PointF(Convert.ToSingle(curPosX), bmp.Height - marginBottom)
            bmpAxis.MakeTransparent(bgColor)
            g.DrawImage(bmpAxis, pos)
            bmpAxis.Dispose()

            curPosX += itemWidth + spacerWidth
            i += 1
        Next

    End Sub

    ''' <summary>
    ''' Draws text rotated by TextAngle and returns its horizontal extent. The origin is moved down
    ''' by the height the text rises, so its upper end touches the top of the target. Example: 100
    ''' px text is shifted 42 px down and returns about 90.6.
    ''' </summary>
    Private Function DrawAngleText(ByVal g As Graphics, ByVal text As String) As Decimal
        Dim size As SizeF = g.MeasureString(text, MyFont)
        Dim angleRads As Double = TextAngle * Math.PI / 180
        Dim t As Decimal = Math.Sin(Math.Abs(angleRads)) * size.Width
        g.TranslateTransform(0, Convert.ToSingle(t))
        g.RotateTransform(TextAngle)
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        g.DrawString(text, MyFont, New SolidBrush(ForeColor), 0, 0)
        Return Math.Cos(angleRads) * size.Width
    End Function

    Private Sub DrawGridLines(ByVal g As Graphics, ByVal maxValue As Decimal, ByVal bmp As Bitmap, ByVal marginTop As Integer, ByVal marginBottom As Integer, ByVal marginLeft As Integer, ByVal marginRight As Integer, ByVal minValue As Integer)
        Dim unitSpacing As Integer = 3
        If GridLineColor.IsEmpty Then GridLineColor = Color.Black
        Dim p As New Pen(GridLineColor, 3)
        Dim thinPen As New Pen(GridLineColor, 1)
        'Draw the main axis lines
        g.DrawLine(p, marginLeft, marginTop, marginLeft, (bmp.Height - marginBottom))
        g.DrawLine(p, marginLeft, (bmp.Height - marginBottom), bmp.Width - marginRight, bmp.Height - marginBottom)
        'Draw 10 tick marks on the axes
        Dim interval As Double = ((bmp.Height - marginTop - marginBottom) / 10)

        Dim valueIncrement As Decimal = (maxValue - minValue) / 10
        Dim i As Integer = 0

        Do
            ' interval is a Double and curPosY an Integer, so each line's offset is rounded to a
            ' whole pixel.
            Dim curPosY As Integer = (interval * i)
            'Figure out where the top of the text should be so the middle of the text
            'lines up with the tick mark
            Dim textFormat As New StringFormat
            Dim size As SizeF = g.MeasureString(i.ToString, MyFont)
            textFormat.Alignment = StringAlignment.Far
            textFormat.LineAlignment = StringAlignment.Center
            curPosY = (bmp.Height - marginBottom - curPosY)
            ' The label box ends 5 px left of the axis, where each grid line starts.
            Dim r As New RectangleF(0, curPosY - 5, marginLeft - 5, size.Height)
            g.DrawLine(thinPen, marginLeft - 5, curPosY, bmp.Width - marginRight, curPosY)

            g.DrawString(Format(((i * valueIncrement) + minValue), "Standard"), MyFont, New SolidBrush(ForeColor), r, textFormat)
            i = i + 1
        Loop Until i > 10
    End Sub

    ''' <summary>
    ''' Draws the pie to the left and the legend to its right. The pie's diameter is the smaller of
    ''' the free height and the free width after the widest label plus 20 px of legend space. Each
    ''' slice is painted on its own bitmap and then composited.
    ''' </summary>
    Private Sub RenderPie(ByVal bmp As Bitmap, ByVal g As Graphics, ByVal items As DataValues)
        Dim largestTextWidth As Integer = 0
        Dim total As Decimal = 0
        Dim lineWidth As Integer = 0

        For Each dv As DataValue In items
            Dim size As SizeF = g.MeasureString(dv.Label, MyFont)
            If size.Width > largestTextWidth Then largestTextWidth = size.Width
            total += dv.Value
        Next
        largestTextWidth += 20
        ' With only zeros every slice is empty.
        If total = 0 Then total = 1
        Dim stackedValue As Decimal = 0
        Dim pieSize As Integer

        lineWidth = 2

        ' Example: a 435×265 image with a 60 px widest label and no margins leaves 355 px of width
        ' against 265 px of height, so pieSize is 265, then 261 after subtracting twice the line
        ' width.
        If MyHeight - TopMargin - BottomMargin > MyWidth - largestTextWidth - LeftMargin - RightMargin Then
            pieSize = MyWidth - largestTextWidth - RightMargin - LeftMargin
        Else
            pieSize = MyHeight - TopMargin - BottomMargin
        End If
        pieSize -= lineWidth * 2
        Dim r As Rectangle
        r = New Rectangle(1 + LeftMargin, 1 + TopMargin, pieSize, pieSize)
        ' The legend is drawn before the list is reversed, so its rows follow the GraphBinding
        ' order.
        DrawLegend(bmp, g, items, pieSize)
        ' draw single items
        items.Reverse()
        For Each dv As DataValue In items
            ' Actual slice
            Dim b As New Bitmap(bmp.Width, bmp.Height)

            Dim go As Graphics = Graphics.FromImage(b)
            ' Draw background gradient
            Dim gp As New GraphicsPath
            gp.AddEllipse(r)

            Dim pthGrBrush As New PathGradientBrush(gp)
            ' The Blend below keeps white only at the outer edge and gives the item colour over
            ' most of the disk, as path-gradient positions run from the boundary at 0 to the
            ' centre at 1.
            pthGrBrush.CenterColor = Color.White

            pthGrBrush.SurroundColors = New Color() {dv.ItemColor}

            Dim blend As New Blend()
            blend.Factors = New Single() {1.0F, 0.0F, 0.0F}
            blend.Positions = New Single() {0.0F, 0.15F, 1.0F}
            pthGrBrush.Blend = blend

            ' Draw the path to the screen.
            go.FillPath(pthGrBrush, gp)

            ' Angles run clockwise from the three o'clock position, and stackedValue is where this
            ' slice begins.
            Dim sweepAngle As Decimal = (dv.Value / total) * 360
            ' This masks the rest of the circle, starting where the slice ends. Example: value 25
            ' of total 100 gives sweepAngle = 90, so the slice sweeps 90 degrees and the mask covers
            ' the other 270.
            go.FillPie(New SolidBrush(Color.White), r, CSng(stackedValue + sweepAngle), CSng(360 - sweepAngle))

            go.DrawPie(New Pen(Me.LineColor, lineWidth), r, stackedValue, sweepAngle)
            stackedValue += sweepAngle
            ' Making white transparent removes the mask and the area outside the circle, so only
            ' this slice lands on the shared chart.
            b.MakeTransparent(Color.White)

            g.DrawImage(b, New Point(0, 0))
            b.Dispose()
            go.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Draws one 15 px swatch and label per item, stacked 18 px apart from 10 px below TopMargin.
    ''' Rows do not wrap, so a long list runs past the bottom edge.
    ''' </summary>
    Private Sub DrawLegend(ByVal bmp As Bitmap, ByVal g As Graphics, ByVal items As DataValues, ByVal pieSize As Integer)
        Dim yPos As Integer = 10
        Dim textcolor As Color
        For Each dv As DataValue In items
            Dim gp As New GraphicsPath
            Dim r As New Rectangle(pieSize + 3 + LeftMargin, yPos + 3 + TopMargin, 15, 15)
            gp.AddRectangle(r)

            Dim pthGrBrush As New PathGradientBrush(gp)
            pthGrBrush.CenterColor = Color.White

            pthGrBrush.SurroundColors = New Color() {dv.ItemColor}
            g.FillPath(pthGrBrush, gp)


            textcolor = Me.ForeColor
            If textcolor.IsEmpty Then
                textcolor = Color.Black
            Else : textcolor = Me.ForeColor
            End If
            g.DrawString(dv.Label, MyFont, New SolidBrush(textcolor), pieSize + 18 + LeftMargin, yPos + TopMargin)
            yPos += 18

        Next

    End Sub

    ''' <summary>
    ''' Plots the values as points joined by lines, with a vertical line at each point, then fills
    ''' the area under them with FillColor at FillOpacity. maxVal and minVal start at 0, so the
    ''' value range always includes zero.
    ''' </summary>
    Private Sub RenderJpgLine(ByVal bmp As Bitmap, ByVal g As Graphics, ByVal items As DataValues)
        Dim maxVal As Decimal = 0
        Dim minVal As Decimal = 0

        ' Unlike the bar chart, the line chart adds no extra 10 px to TopMargin.
        Dim marginTop As Integer = Me.TopMargin
        Dim marginBottom As Integer = Me.BottomMargin
        'First we need to figure out how large the bottom margin needs to be to accommodate our bottom caption (angle)
        Dim distBetweenPoints As Decimal = 0

        Dim stackGap As Integer = 0
        Dim marginLeft As Integer = GetLeftMargin(items, g) + Me.LeftMargin
        Dim marginRight As Integer = Me.RightMargin + 10
        ' The first point sits on the left axis, and each later point moves distBetweenPoints to
        ' the right.
        Dim currentXPos As Decimal = marginLeft

        ' Prepare pens to draw the single axes

        Dim line As New Pen(Me.LineColor, 2)

        marginBottom = GetBottomMargin(items, g) + Me.BottomMargin

        ' Count - 1 is the divisor, so a single point stays on the left axis. Points span the full
        ' plot width, first point on the left axis, but step no further than the labels, whose
        ' slots are capped at a sixth of the image plus their 3 px spacer.
        If items.Count > 1 Then distBetweenPoints = ((bmp.Width - marginRight - marginLeft) - (items.Count * stackGap)) / (items.Count - 1)
        ' The same 3 px that DrawBottomCaption adds between label slots is added to the cap here.
        If distBetweenPoints > MaxSlotWidth(bmp) + 3 Then distBetweenPoints = MaxSlotWidth(bmp) + 3
        Dim valuePerPixel As Decimal
        'Figure out the range of our values
        For Each dv As DataValue In items
            If dv.Value > maxVal Then
                maxVal = dv.Value
                Debug.Write("Debug")
            End If
            If dv.Value < minVal Then minVal = dv.Value
        Next

        ' With only zeros this is 0, and 1 keeps every point on the baseline.
        valuePerPixel = (maxVal - minVal) / (bmp.Height - marginTop - marginBottom)
        If valuePerPixel = 0 Then valuePerPixel = 1
        ' The grid receives minVal rounded to an Integer, so its labels start from that whole
        ' number.
        DrawGridLines(g, maxVal, bmp, marginTop, marginBottom, marginLeft, marginRight, CType(minVal, Integer))
        Dim last As New Point(-1, -1)
        Dim pnts As New GraphicsPath
        Dim pntStart As Point

        Dim yPos As Integer = 0
        For Each dv As DataValue In items
            ' Height above the baseline in pixels is (value - min) / valuePerPixel. Example: a
            ' range of -20 to 80 over a 200 px plot gives 0.5 per pixel, so 30 sits 100 px up.
            yPos = (dv.Value / valuePerPixel) - (minVal / valuePerPixel)

            yPos = bmp.Height - marginBottom - yPos
            g.DrawLine(line, currentXPos, marginTop, currentXPos, bmp.Height - marginBottom)

            ' The first point only records where the fill path will close; each later point adds
            ' one segment to the line and to the path.
            If last.X > -1 Then
                Dim curPnt As Point = New Point(CType(currentXPos, Integer), yPos)
                g.DrawLine(line, last, curPnt)
                pnts.AddLine(last, curPnt)
            Else
                pntStart = New Point(Convert.ToInt32(currentXPos), yPos)
            End If
            last = New Point(Convert.ToInt32(currentXPos), yPos)
            ' The 7×7 dot is centred on the point.
            g.FillEllipse(New SolidBrush(Me.LineColor), New Rectangle(Convert.ToInt32(currentXPos - 3), (yPos - 3), 7, 7))

            currentXPos += distBetweenPoints


        Next
        ' These three lines close the area: down from the last point to the baseline, left to
        ' marginLeft, which is the first point's x, then up to the first point.
        pnts.AddLine(New Point(last.X, yPos), New Point(last.X, bmp.Height - marginBottom))
        pnts.AddLine(New Point(last.X, bmp.Height - marginBottom), New Point(marginLeft, bmp.Height - marginBottom))
        pnts.AddLine(New Point(marginLeft, bmp.Height - marginBottom), pntStart)
        ' Example: FillOpacity 50 gives 127.5, which Convert.ToInt32 rounds to 128. Values outside
        ' 0-100 give an alpha that Color.FromArgb rejects, and OnPreRender's Catch absorbs that.
        Dim fillAlpha As Integer = Convert.ToInt32((Me.FillOpacity * 255) / 100)
        Dim fillCol As Color = Color.FromArgb(fillAlpha, Me.FillColor.R, Me.FillColor.G, Me.FillColor.B)

        g.FillPath(New SolidBrush(fillCol), pnts)
        ' Labels are shifted left by half the point spacing.
        DrawBottomCaption(maxVal, g, items, bmp, marginRight, marginLeft, marginTop, marginBottom, minVal, Convert.ToInt32((-1 * distBetweenPoints / 2)))

    End Sub


    ''' <summary>
    ''' Draws one bar per item from a zero baseline, scaled so the largest value reaches the top,
    ''' over a grid labelled from 0 to that value.
    ''' </summary>
    Private Sub RenderJpgBar(ByVal bmp As Bitmap, ByVal g As Graphics, ByVal items As DataValues)
        Dim maxVal As Decimal = 0
        Dim marginTop As Integer = 10 + Me.TopMargin
        Dim barSpacing As Integer = 3
        Dim marginBottom As Integer
        Dim marginLeft As Integer = GetLeftMargin(items, g) + Me.LeftMargin
        Dim marginRight As Integer = Me.RightMargin + 10
        marginBottom = GetBottomMargin(items, g) + Me.BottomMargin

        ' Example: a 375 px plot with 5 items and 3 px spacing gives (375 - 15) / 5 = 72 px per
        ' bar. Bars are no wider than their labels' slots, a sixth of the image.
        Dim barWidth As Decimal = 0
        ' With no items barWidth stays 0 and no bar is drawn.
        If items.Count <> 0 Then barWidth = ((bmp.Width - marginRight - marginLeft) - (items.Count * barSpacing)) / items.Count
        If barWidth > MaxSlotWidth(bmp) Then barWidth = MaxSlotWidth(bmp)

        'Figure out the biggest value in our list

        For Each dv As DataValue In items
            If dv.Value > maxVal Then
                maxVal = dv.Value
                Debug.Write("Debug")
            End If
        Next

        ' Without a positive value this is 0, and 1 keeps every bar on the baseline.
        Dim valuePerPixel As Decimal = maxVal / (bmp.Height - marginTop - marginBottom)
        If valuePerPixel = 0 Then valuePerPixel = 1

        DrawGridLines(g, maxVal, bmp, marginTop, marginBottom, marginLeft, marginRight, 0)
        Dim offset As Decimal
        For Each dv As DataValue In items
            Dim curHeight As Decimal = dv.Value / valuePerPixel
            Dim topPos As Decimal = bmp.Height - marginBottom - curHeight
            Dim p1 As New GraphicsPath

            ' topPos is already computed from the unclamped height. So a value at or below zero
            ' gets a 1 px bar, and a negative value places it that many pixels below the baseline.
            If curHeight < 1 Then curHeight = 1
            ' Bar i starts at marginLeft + 3 + i × (barWidth + 3), the same slot start
            ' DrawBottomCaption uses for label i.
            Dim r As Rectangle = New Rectangle(Convert.ToInt32(marginLeft + offset + barSpacing), Convert.ToInt32(topPos), Convert.ToInt32(barWidth), Convert.ToInt32(curHeight))
            p1.AddRectangle(r)
            ' Each bar fades from white at its centre to its item colour at the edges.
            Dim pthGrBrush As New PathGradientBrush(p1)
            pthGrBrush.CenterColor = Color.White
            pthGrBrush.SurroundColors = New Color() {dv.ItemColor}

            g.FillPath(pthGrBrush, p1)

            offset += barWidth + barSpacing
        Next

        ' Labels need no shift here because they are centred on the bar slots.
        DrawBottomCaption(maxVal, g, items, bmp, marginRight, marginLeft, marginTop, marginBottom, 0, 0)


    End Sub
End Class
