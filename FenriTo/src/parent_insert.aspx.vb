Option Explicit On
Imports System.Web
Imports System.Web.mail
Imports system.Data
''' <summary>
''' Adds a new top-level menu entry, stored with parent '0', to the menu table named in
''' Session("table"), either as a text node or as an image node. On every load, the page checks the
''' login cookie, sets the button captions from the resource set, reads the highest top-level m_lfd
''' into sql_child, and reads the CSS file name from basics into str_css_g. On postback, Node_Insert
''' computes the next m_sort and validates the posted fields. It then builds the node text and
''' passes everything to NodeInsert on the OleDb or Sql admin object chosen by the cached
''' "utm_db_conn" value. Finally it registers a script that reloads the menu frame. Node_Insert
''' relies on Page_Load having already filled sql_child and str_css_g.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class parent_insert
    Inherits System.Web.UI.Page

    Public GlobConn As New connections

    Public Message As System.Web.UI.WebControls.Label
    Public Message1 As System.Web.UI.WebControls.Label
    Public InsText As System.Web.UI.WebControls.Button
    Public InsImage As System.Web.UI.WebControls.Button
    Public Res As New resource
    Public rs As Resources.ResourceSet = Res.rs
    ''' <summary>
    ''' show and show1 select which validation message the page displays; checktext and checkimage
    ''' record which kind of node was requested.
    ''' </summary>
    Public show, show1, checkimage, checktext As Boolean
    Public strAConn, str_css_g, strASQL As String
    Public sql_child, sql_sort As Integer
    Public BR
    Private dm As System.ComponentModel.License = Nothing
    Public Sub New()
        MyBase.New()
        ' LicenseManager.Validate throws when no valid license is granted, so the page cannot be
        ' constructed without one.
        dm = System.ComponentModel.LicenseManager.Validate(GetType(parent_insert), Me)

    End Sub
    Public Overloads Overrides Sub Dispose()
        'CODEGEN: Der Aufruf zu Dispose ist für den Webformular-Designer erforderlich.
        MyBase.Dispose()

        If (Not (dm) Is Nothing) Then
            dm.Dispose()
            dm = Nothing
        End If

    End Sub

    Sub Page_Load(ByVal Sender As Object, ByVal e As EventArgs)
        Dim utmcookies As HttpCookieCollection = Request.Cookies
        ' Response.Redirect ends the response here, so an invalid cookie stops the rest of
        ' Page_Load.
        If Not LoginMark.IsValid(utmcookies("utmlogin_ok")) Then : Response.Redirect("err.aspx")
        Else
            'cookie is set and valid
        End If
        InsText.Text = rs.GetString("7-instext")
        InsImage.Text = rs.GetString("7-insimage")
        get_parent_child()
        get_css()
    End Sub
    Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        ' Newlines are replaced with spaces so the whole exception text fits into one URL-encoded
        ' query value.
        Dim errm As String = Replace(Server.GetLastError.ToString(), Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" + Server.UrlEncode(errm))
    End Sub
    Private Sub get_css()
        ' Single quotes in the session value are doubled to keep the SQL literal intact. Only the
        ' first matching row is read below.
        strASQL = "SELECT * FROM basics where b_menu='" & Replace(CStr(Session("table")), "'", "''") & "'"
        Dim dbAdmin As Object
        ' Any cached value other than "OleDbConn" selects the Sql provider; the same test recurs
        ' in every data access on this page.
        If Cache.Item("utm_db_conn").ToString = "OleDbConn" Then
            dbAdmin = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            dbAdmin = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        BR = dbAdmin.GetData(strAConn, strASQL)
        BR.Read()
        str_css_g = BR("b_cssfile")
        BR.Close()
        dbAdmin = Nothing
    End Sub
    Private Sub get_parent_child()
        Dim parent_child_strsql As Object
        ' Uses max over the top-level rows only. An empty table yields NULL, which is mapped to 0
        ' below.
        parent_child_strsql = "select max(m_lfd)as maxchild from " & Session("table")
        parent_child_strsql &= " where m_parent='0'"
        Dim odap_p_ch As Object
        Dim dsp_ch As DataSet
        If Cache.Item("utm_db_conn").ToString = "OleDbConn" Then
            strAConn = GlobConn.OleConn
            Dim oConnp_ch As New System.Data.OleDb.OleDbConnection(strAConn)
            odap_p_ch = New System.Data.OleDb.OleDbDataAdapter(parent_child_strsql, oConnp_ch)
            ' Closing before Fill does no harm, because a DataAdapter opens a closed connection
            ' itself and closes it again.
            oConnp_ch.Close()
        Else
            strAConn = GlobConn.SqlConn
            Dim oConnp_ch As New System.Data.SqlClient.SqlConnection(strAConn)
            odap_p_ch = New System.Data.SqlClient.SqlDataAdapter(parent_child_strsql, oConnp_ch)
            oConnp_ch.Close()
        End If
        dsp_ch = New DataSet
        odap_p_ch.Fill(dsp_ch, "parent")
        ' For example, a maximum m_lfd of 7 gives sql_child 7, which Node_Insert turns into lfd 8.
        If Not IsDBNull(dsp_ch.Tables("parent").Rows(0).item("maxchild")) Then
            sql_child = System.Int32.Parse(dsp_ch.Tables("parent").Rows(0).item("maxchild"))
        Else
            sql_child = 0
        End If

    End Sub
    Private Sub dorefresh()
        Dim script As String
        script = "<script language=javascript>"
        script &= "parent.menu.location.reload();"
        script &= "</"
        script &= "script>"
        ' The "reload" key keeps the script from being emitted twice in one request.
        If Not (IsClientScriptBlockRegistered("reload")) Then
            RegisterClientScriptBlock("reload", script)
        End If
    End Sub
    Sub Node_Insert(ByVal Sender As Object, ByVal E As EventArgs)
        If Page.IsPostBack Then
            Dim nodeText As String
            Dim sqlstr_parent As Object
            Dim odap As Object
            Dim ds As DataSet
            sqlstr_parent = "select max(m_sort)as maxchild from " & Session("table") & " where m_parent='0'"
            If Cache.Item("utm_db_conn").ToString = "OleDbConn" Then
                strAConn = GlobConn.OleConn
                Dim oConn As New System.Data.OleDb.OleDbConnection(strAConn)
                odap = New System.Data.OleDb.OleDbDataAdapter(sqlstr_parent, oConn)
                oConn.Close()
            Else
                strAConn = GlobConn.SqlConn
                Dim oConn As New System.Data.SqlClient.SqlConnection(strAConn)
                odap = New System.Data.SqlClient.SqlDataAdapter(sqlstr_parent, oConn)
                oConn.Close()
            End If
            ds = New DataSet
            odap.Fill(ds, "parent")
            If Not IsDBNull(ds.Tables("parent").Rows(0).item("maxchild")) Then
                ' For example, a maximum of 5 gives sql_sort 6. A maximum of 0 or NULL gives 0.
                If ds.Tables("parent").Rows(0).item("maxchild") > 0 Then
                    sql_sort = System.Int32.Parse(ds.Tables("parent").Rows(0).item("maxchild")) + 1
                Else
                    sql_sort = 0
                End If
            Else
                sql_sort = 0
            End If

            Dim dbAdmin As Object
            If Cache.Item("utm_db_conn").ToString = "OleDbConn" Then
                dbAdmin = New AdminOleDb
                strAConn = GlobConn.OleConn
            Else
                dbAdmin = New AdminSql
                strAConn = GlobConn.SqlConn
            End If
            Dim n_text As String = Request.Params("n_text")
            Dim n_image As String = Request.Params("n_image")
            If Request("node") = "text" Then
                checktext = True
                If n_text <> "" Then
                    ' Tildes are wrapped, so "a~b" is stored as "a(~)b"; image nodes are the ones
                    ' written with a leading "~img-".
                    If InStr(n_text, "~") >= 1 Then
                        nodeText = Replace(n_text, "~", "(~)")
                    Else
                        nodeText = n_text
                    End If
                Else
                    ' An empty text leaves the sub before anything is written and shows only the
                    ' text message.
                    Message.Text = rs.GetString("7-message")
                    show = True
                    show1 = False
                    Exit Sub
                End If
            End If
            If Request("node") = "image" Then
                checkimage = True
                If n_image <> "" Then
                    ' For example, n_image "logo" becomes the node text "~img-logo".
                    nodeText = "~img-" & Request.Params("n_image")
                Else
                    nodeText = "~img-"
                End If
                ' Passes only when both m_image and m_eximage are non-empty; m_overimage is not
                ' checked.
                If (Request("m_image") = "" And Request("m_eximage") = "") Or (Request("m_image") <> "" And Request("m_eximage") = "") Or (Request("m_image") = "" And Request("m_eximage") <> "") Then
                    Message1.Text = rs.GetString("7-message1")
                    show1 = True
                    show = False
                    Exit Sub
                End If
            End If

            ' A parent of 0 marks the entry as top-level, matching the m_parent='0' filter used in
            ' the queries.
            Dim sql_parent As Integer = 0
            ' A missing parameter compares equal to "", so each of these three values ends up as
            ' the posted string or "".
            Dim sql_image As String = IIf(Request.Params("m_image") <> "", Request.Params("m_image"), "")
            Dim overimage As String = IIf(Request.Params("m_overimage") <> "", Request.Params("m_overimage"), "")
            Dim exImage As String = IIf(Request.Params("m_eximage") <> "", Request.Params("m_eximage"), "")
            Dim lfd As Integer
            ' Both branches amount to sql_child + 1; for example, 0 gives 1 and 7 gives 8.
            If sql_child = 0 Then
                lfd = 1
            Else
                lfd = sql_child + 1
            End If
            Dim sql_css As String
            If checkimage Then
                sql_css = ""
            Else
                If str_css_g <> Nothing Then
                    ' Drops the last four characters, so "menu.css" becomes "menu". Image nodes
                    ' get no CSS value.
                    sql_css = Left(str_css_g, Len(str_css_g) - 4)
                Else
                    sql_css = ""
                End If
            End If
            ' Arguments are passed positionally: table, connection, text, parent, lfd, sort, css,
            ' image, over-image, extra image.
            dbAdmin.NodeInsert(Session("table"), strAConn, nodeText, sql_parent, lfd, sql_sort, sql_css, sql_image, overimage, exImage)
            dbAdmin = Nothing
            ' Reloads the menu frame so the new entry shows up there without a manual refresh.
            dorefresh()
        End If
    End Sub
End Class
