Imports System.Drawing
Imports NetFlashGraphControls

''' <summary>
''' The tests' own page, which test.sh puts into the site only while the tests run: a graph whose
''' BeforeFlushResponse handler sends a bitmap of its own, one bar graph at Best and at Lowest quality,
''' a line graph and a pie graph that leave the other settings unset.
''' </summary>
Public Class Hooks
    Inherits System.Web.UI.Page

    Protected WithEvents Replaced As NetGraph
    Protected WithEvents Best As NetGraph
    Protected WithEvents Lowest As NetGraph
    Protected WithEvents LineGraph As NetGraph
    Protected WithEvents PieGraph As NetGraph

    Private Sub Graph_GraphBinding(ByVal sender As Object, ByVal e As DataValues) Handles Replaced.GraphBinding, Best.GraphBinding, Lowest.GraphBinding, LineGraph.GraphBinding, PieGraph.GraphBinding
        ' Hooks.aspx?Values=1,2 binds those values instead, each labelled with itself; Values= binds none.
        Dim values As String = Request.QueryString("Values")
        If values Is Nothing Then
            e.Add("Jan", 144256, "", "")
            e.Add("Feb", 127552, "", "")
            e.Add("Mar", 113225, "", "")
            e.Add("Apr & May", 156225, "", "")
        ElseIf values <> "" Then
            For Each v As String In values.Split(","c)
                e.Add(v, CDec(v), "", "")
            Next
        End If
    End Sub

    Private Sub Replaced_BeforeFlushResponse(ByVal sender As Object, ByVal e As JpgRenderEventArgs) Handles Replaced.BeforeFlushResponse
        ' A size and a colour that no graph has.
        Dim own As New Bitmap(120, 60)
        Using g As Graphics = Graphics.FromImage(own)
            g.Clear(Color.FromArgb(40, 200, 160))
        End Using
        e.Bitmap = own
    End Sub

End Class
