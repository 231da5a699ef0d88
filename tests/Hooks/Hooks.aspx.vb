Imports System.Drawing
Imports NetFlashGraphControls

''' <summary>
''' The tests' own page, which test.sh puts into the site only while the tests run: a graph whose
''' BeforeFlushResponse handler sends a bitmap of its own, and one bar graph at Best and at Lowest quality.
''' </summary>
Public Class Hooks
    Inherits System.Web.UI.Page

    Protected WithEvents Replaced As NetGraph
    Protected WithEvents Best As NetGraph
    Protected WithEvents Lowest As NetGraph

    Private Sub Graph_GraphBinding(ByVal sender As Object, ByVal e As DataValues) Handles Replaced.GraphBinding, Best.GraphBinding, Lowest.GraphBinding
        e.Add("Jan", 144256, "", "")
        e.Add("Feb", 127552, "", "")
        e.Add("Mar", 113225, "", "")
        e.Add("Apr", 156225, "", "")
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
