Imports System.ComponentModel
Imports Xheo.Licensing

' m_size.aspx?table=<menu>: the menu's output, as its control file (menus_sql/<menu>.ascx, code
' CalveTra.SqlMenu) draws it: CalveTra's tree menu with the settings of the menu's row in basics and
' its nodes. header.CheckSize and basics measure its length; they ask for it without the designer's
' cookies, so the page checks no login.
<LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class m_size
    Inherits System.Web.UI.Page
    Public GlobConn As New connections
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(m_size), Me)
    End Sub

    Overloads Overrides Sub Dispose()
        MyBase.Dispose()
        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim AD As Object
        Dim strAConn As String
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            AD = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            AD = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        Dim basics As DataView = AD.GetBasics(Request("table") & "", strAConn)
        Dim row As DataRowView = basics(0)
        Dim tm As New CalveTra.MELDENORTreeMenu
        tm.MenuID = row("b_menu")
        CalveTra.SqlMenu.Configure(tm, row)
        tm.Nodes = AD.GetNodes(strAConn, tm.MenuID, tm.MenuID, row("b_altcellbg") & "", Val(row("b_anchor") & ""))
        Controls.Add(tm)
    End Sub

    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
End Class
