Imports System.Web.UI.WebControls

''' <summary>
''' The LicenseManager.Validate call in the constructor uses the license provider named in this
''' attribute.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class parent_insert_power
Inherits System.Web.UI.Page
Public ErrMess As Label
Public Update As Button
Public SBox As Button
Public Boxes As Repeater
''' <summary>
''' Supplies the OleConn and SqlConn connection strings. The Cache entry "utm_db_conn" decides which
''' one each method uses.
''' </summary>
Public GlobConn As New connections
Public Res As New resource
''' <summary>
''' Resource set that supplies localized UI text, such as the "9-update" button caption and the
''' "9-errmess" message.
''' </summary>
Public rs As System.Resources.ResourceSet = Res.rs
''' <summary>
''' Upper limit on how many nodes one request may create. Page_Load reads it from the admin object
''' on every load, and both SetBox and Node_Insert check "anz" against it.
''' </summary>
Public PI As Integer
Public strAConn As String
''' <summary>
''' CSS file name taken from the basics row whose b_menu equals Session("table"). Node_Insert strips
''' its extension before storing it.
''' </summary>
Public str_css_g As String
Public strASQL As String
''' <summary>
''' Highest m_lfd among top-level rows, which get_parent_child refreshes. It is 0 when there are no
''' such rows.
''' </summary>
Public sql_child As Integer
Public sql_sort As Integer
Public BR
Private objLicense As System.ComponentModel.License = Nothing

    Public Sub New()
        MyBase.New()
        ' Validate throws LicenseException when no valid license is granted, so the page cannot be
        ' constructed without one.
        objLicense = System.ComponentModel.LicenseManager.Validate(GetType(parent_insert_power), Me)
    End Sub

    ''' <summary>
    ''' Because this is Shadows rather than Overrides, a call through a Page reference reaches the
    ''' base Dispose, not this one.
    ''' </summary>
    Public Shadows Sub Dispose()
        MyBase.Dispose()
        If Not objLicense Is Nothing Then
            objLicense.Dispose()
            objLicense = Nothing
        End If
    End Sub

    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        ' Redirect ends the response, so an invalid login cookie stops the rest of Page_Load from
        ' running.
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        Dim dbAdmin
        ' Every method repeats this backend test. The cache entry must exist, because ToString on
        ' a missing entry throws, and Page_Error then handles the exception.
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            dbAdmin = New AdminOleDb
        Else
            dbAdmin = New AdminSql
        End If
        PI = dbAdmin.PI
        dbAdmin = Nothing

        Update.Text = rs.GetString("9-update")
        ' Runs on every load, so str_css_g is already set by the time the Node_Insert postback
        ' handler runs.
        Call get_parent_child()
        Call get_css()
    End Sub

    Sub Page_Error(ByVal Source As System.Object, ByVal E As System.EventArgs)
        Dim strOutput, strMess As String
        strOutput = Server.GetLastError.ToString
        ' The exception text is flattened to one line before it is URL-encoded into the error
        ' page's query string.
        strMess = Replace(strOutput, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(strMess))
    End Sub

    Private Sub get_css()
        ' Single quotes in the table name are doubled so they stay inside the string literal.
        strASQL = "SELECT * FROM basics where b_menu='" & Replace(CStr(Session("table")), "'", "''") & "'"
        Dim dbAdmin
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            dbAdmin = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            dbAdmin = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        BR = dbAdmin.GetData(strAConn, strASQL)
        ' Only the first matching row is used. Read is assumed to find one before b_cssfile is
        ' taken.
        BR.Read()
        str_css_g = BR("b_cssfile")
        BR.Close()
        dbAdmin = Nothing
    End Sub

    Private Sub get_parent_child()
        Dim dtsparent As DataSet
        Dim dtaparent
        ' Top-level rows are those with m_parent = '0'. MAX returns NULL when there are none.
        Dim SQLParent = "select max(m_lfd)as maxchild from " & Session("table")
        Dim strSQLParent = SQLParent & " where m_parent='0'"
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            strAConn = GlobConn.OleConn
            Dim ConnOutDB As New OleDb.OleDbConnection(strAConn)
            ' The data adapter opens and closes the connection itself during Fill, so closing the
            ' still-unopened connection here does not block the query.
            dtaparent = New OleDb.OleDbDataAdapter(strSQLParent, (ConnOutDB))
            ConnOutDB.Close()
        Else
            strAConn = GlobConn.SqlConn
            Dim ConnOutDB As New SqlClient.SqlConnection(strAConn)
            dtaparent = New SqlClient.SqlDataAdapter(strSQLParent, ConnOutDB)
            ConnOutDB.Close()
        End If
        dtsparent = New DataSet
        dtaparent.Fill(dtsparent, "parent")
        ' A NULL maximum, meaning no top-level rows exist, becomes 0, so the first inserted node
        ' gets lfd 1.
        If IsDBNull(dtsparent.Tables("parent").Rows(0).Item("maxchild")) Then
            sql_child = 0
        Else
            sql_child = Integer.Parse(dtsparent.Tables("parent").Rows(0).Item("maxchild"))
        End If
    End Sub

    Private Sub reload()
        Dim script As String = "<script language=javascript>"
        ' Reloads the frame named "menu" in the parent window so it shows the new nodes. The key
        ' "reload" ensures the block is registered once per request.
        script &= "parent.menu.location.reload();"
        script &= "</" + "script>"
        If Not IsClientScriptBlockRegistered("reload") Then
            RegisterClientScriptBlock("reload", script)
        End If
    End Sub

    Sub SetBox(ByVal Sender As System.Object, ByVal E As System.EventArgs)
        Dim i As Integer
        Dim strBox As String
        Dim col_as As New ArrayList
        Dim count As Integer = Request.Form("anz")
        ' A count above PI shows the error text and hides both the input rows and the update
        ' button.
        Select Case CInt(Request.Form("anz"))
            Case Is > PI
                ErrMess.Visible = True
                ErrMess.Text = rs.GetString("9-errmess")
                col_as.Clear()
                Update.Visible = False
                Boxes.Visible = False
                Exit Sub
            Case Else
                Boxes.Visible = True
        End Select
        ErrMess.Visible = False
        ' A count of zero or less hides the whole form without showing an error.
        If CInt(Request.Form("anz")) > 0 Then
            ' Each row carries an input named n_text plus its index. For example, anz = 3 yields
            ' n_text1 to n_text3, which Node_Insert reads back by the same names.
            For i = 1 To count
                strBox = "<tr>"
                strBox &= "<td width=""30%"" align=""right"" class=""tab1"">" & "Node-Text " & i & ":</td>"
                strBox &= "<td width=""70%"" class=""tab2""><input name=""n_text" & i & """ type=""text"" class=""TBInput"" id=""n_text" & i & """ value="""" size=""35"" maxlength=""255""></td>"
                strBox &= "</tr>"
                col_as.Add(strBox)
            Next
            Boxes.DataSource = col_as
            Boxes.DataBind()
            col_as.Clear()
            Update.Visible = True
        Else
            Update.Visible = False
            Boxes.Visible = False
            ErrMess.Visible = False
        End If
    End Sub

    Sub Node_Insert(ByVal Sender As System.Object, ByVal E As System.EventArgs)
        If Me.Page.IsPostBack Then
            Dim reqCol As Collections.Specialized.NameValueCollection
            reqCol = Request.Form
            Dim exImage As String
            Dim Node_Text As String
            Dim image As String
            Dim overImage As String
            Dim str_css As String
            Dim nParent As Integer
            Dim dbAdmin
            Dim lfd, i As Integer
            Dim dtsparentc As DataSet
            Dim dtaparentc
            Dim strSQLSort
            Dim ConnOle As OleDb.OleDbConnection
            Dim ConnSql As SqlClient.SqlConnection
            ' The limit is checked again on submit, because "anz" comes from the posted form.
            If CInt(reqCol("anz")) > PI Then
                Me.ErrMess.Text = rs.GetString("9-errmess")
                Exit Sub
            End If
            For i = 1 To Request.Form("anz")
                ' The sort value is queried inside the loop, so each insert sees the node added in
                ' the previous pass.
                strSQLSort = "select max(m_sort)as maxchild from " & Session("table") & " where m_parent='0'"
                If Cache("utm_db_conn").ToString = "OleDbConn" Then
                    strAConn = GlobConn.OleConn
                    ConnOle = New OleDb.OleDbConnection(strAConn)
                    dtaparentc = New OleDb.OleDbDataAdapter(strSQLSort, ConnOle)
                    ConnOle.Close()
                Else
                    strAConn = GlobConn.SqlConn
                    ConnSql = New SqlClient.SqlConnection(strAConn)
                    dtaparentc = New SqlClient.SqlDataAdapter(strSQLSort, ConnSql)
                    ConnSql.Close()
                End If
                dtsparentc = New DataSet
                dtaparentc.Fill(dtsparentc, "parent")
                ' Example: a NULL or 0 maximum gives sql_sort 0, while a maximum of 7 gives 8.
                If IsDBNull(dtsparentc.Tables("parent").Rows(0).Item("maxchild")) Then
                    sql_sort = 0
                ElseIf dtsparentc.Tables("parent").Rows(0).Item("maxchild") > 0 Then
                    sql_sort = Integer.Parse(dtsparentc.Tables("parent").Rows(0).Item("maxchild")) + 1
                Else
                    sql_sort = 0
                End If
                If Cache("utm_db_conn").ToString = "OleDbConn" Then
                    dbAdmin = New AdminOleDb
                    strAConn = GlobConn.OleConn
                Else
                    dbAdmin = New AdminSql
                    strAConn = GlobConn.SqlConn
                End If
                ' Empty text defaults to a generated label. For example, input 2 left blank
                ' becomes "Node - 2".
                Node_Text = IIf(Len(Request.Params("n_text" & i & "")) > 0, Request.Params("n_text" & i & ""), "Node - " & i & "")
                ' Each tilde is wrapped in parentheses, so "a~b" is stored as "a(~)b".
                If InStr(Node_Text, "~") >= 1 Then
                    Node_Text = Replace(Node_Text, "~", "(~)")
                End If
                nParent = 0
                image = ""
                overImage = ""
                exImage = ""
                ' m_lfd is re-read on each pass, so consecutive nodes get increasing values. For
                ' example, if the maximum is 5, the next node gets lfd 6.
                Call get_parent_child()
                If sql_child = 0 Then
                    lfd = 1
                Else
                    lfd = sql_child + 1
                End If
                ' In VB an empty string equals Nothing, so an empty name also takes the else
                ' branch. Otherwise the last four characters are removed, turning "style.css" into
                ' "style".
                If str_css_g <> Nothing Then
                    str_css = Left(str_css_g, Len(str_css_g) - 4)
                Else
                    str_css = ""
                End If
                ' Each node is inserted at top level, with parent 0 and empty image fields.
                dbAdmin.NodeInsert(Session("table"), strAConn, Node_Text, nParent, lfd, sql_sort, str_css, image, overImage, exImage)
                dbAdmin = Nothing
            Next
            ' The menu frame is reloaded once, after all inserts finish.
            Call reload()
        End If
    End Sub

End Class
