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
        With tm
            .MenuID = row("b_menu")
            .Path = row("b_path") & ""
            .TableBgColor = row("b_tablebgcolor") & ""
            .TableWidth = row("b_tablewidth") & ""
            .CellSpacing = Val(row("b_cellspacing") & "")
            .CellPadding = Val(row("b_cellpadding") & "")
            .RowHeight = Val(row("b_rowheight") & "")
            .TreeSpace = Val(row("b_treespace") & "")
            .ShowImages = (row("b_showimages") & "" = "True")
            .ImageWidth = Val(row("b_imagewidth") & "")
            .ImageHeight = Val(row("b_imageheight") & "")
            .PlusMinus = (row("b_plusminus") & "" = "True")
            .AutoMenu = (row("b_automenu") & "" = "True")
            .AutoExpand = (row("b_autoexpand") & "" = "True")
            .QueryString = row("b_querystring") & ""
            .FrameSet = (row("b_frameset") & "" = "True")
            .ContentFrame = row("b_contentframe") & ""
            .IE_DHTMLMenu = (row("b_ie_dhtmlmenu") & "" = "True")
            .AllNodesVisible = (row("b_allnodesvisible") & "" = "True")
            .CSSFile = row("b_cssfile") & ""
            .Nodes = AD.GetNodes(strAConn, .MenuID, .MenuID, row("b_altcellbg") & "", Val(row("b_anchor") & ""))
        End With
        Controls.Add(tm)
    End Sub

    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & mystr)
    End Sub
End Class
