' The help pages help/index.aspx (?help=<topic>, as the header's help button opens it) and
' help/quick/index.aspx (?quick=<control>, as the quick help frame opens it): they show the help
' user control of their own folder that the query names.
Public Class help
    Inherits System.Web.UI.Page

    Public topic As PlaceHolder

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        topic.Controls.Add(LoadControl(IO.Path.GetFileName(Request("help") & Request("quick")) & ".ascx"))
    End Sub

End Class
