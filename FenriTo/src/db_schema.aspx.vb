Imports System.Resources
Imports System.ComponentModel
Imports Xheo.Licensing

' db_schema.aspx?sess=<menu>: the navigation's "edit menu" link. Opens that menu for editing: puts
' it in the session as basics_select does, loads the header and its tree in the menu frame.
<LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class db_schema
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shows either the not-found text or the name of the opened menu.
    ''' </summary>
    Public Msg As System.Web.UI.WebControls.Label
    Public GlobConn As New connections
    Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(db_schema), Me)
    End Sub

    Overloads Overrides Sub Dispose()
        MyBase.Dispose()
        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        Dim AD As Object
        Dim strAConn As String
        ' The cached connection type picks the admin class and connection string. Because AD is
        ' typed Object, its calls are late-bound. A missing cache item throws there, which
        ' Page_Error handles.
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            AD = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            AD = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        ' Appending "" turns a missing sess value into an empty string.
        Dim basics As DataView = AD.GetBasics(Request("sess") & "", strAConn)
        If basics.Count = 0 Then
            Msg.Text = rs.GetString("2-notable")
            Exit Sub
        End If
        ' These keys select the menu for menu.aspx and the other designer pages.
        Session("table") = basics(0)("b_menu")
        Session("basics") = basics(0)("b_id")
        Session("b_path") = basics(0)("b_path")
        ' For an application at the root this is "", so strpath plus b_path does not start with
        ' "//".
        Session("strpath") = IIf(Request.ApplicationPath = "/", "", Request.ApplicationPath)
        Msg.Text = Session("table")
        ' The client block calls header and menu with those pages, loading the other frames for
        ' this menu.
        RegisterClientScriptBlock("edit_menu", "<script language=javascript>header('header.aspx');menu('menu.aspx');</" & "script>")
    End Sub

    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
End Class
