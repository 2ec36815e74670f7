Imports System.Web.UI.WebControls

<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class child_insert
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' GlobConn holds both connection strings. The cached "utm_db_conn" value picks one on every
    ''' access: "OleDbConn" selects OleConn, and any other value selects SqlConn.
    ''' </summary>
    Public GlobConn As New connections
    Public Message, Message1 As Label
    Public InsText, InsImage As Button
    Public Res As New resource
    Public rs As System.Resources.ResourceSet = Res.rs
    ''' <summary>
    ''' show and show1 say which validation label the markup displays. checktext and checkimage
    ''' record which insert mode the postback asked for.
    ''' </summary>
    Public show, show1, checkimage, checktext As Boolean
    ''' <summary>
    ''' ConnData fills sql_child, sql_parent, strChildName and strMember, and Read fills str_css_g.
    ''' Node_Insert later consumes them on the same request.
    ''' </summary>
    Public strAConn, strASQL, sql_child, sql_parent, strChildName, strMember, str_css_g As String
    Public BR
    Private pageLicense As System.ComponentModel.License = Nothing

    Public Sub New()
        ' LicenseManager.Validate throws when no valid license is granted, so the page cannot even
        ' be constructed without one.
        pageLicense = System.ComponentModel.LicenseManager.Validate(GetType(child_insert), Me)
    End Sub

    Public Shadows Sub Dispose()
        ' The license is released after the base disposal. Setting the field to Nothing keeps a
        ' second Dispose call from disposing it again.
        MyBase.Dispose()
        If Not pageLicense Is Nothing Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Load runs before postback event handlers, so ConnData and Read have computed the new node
    ''' ids and the stylesheet before Node_Insert runs.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With Me
            If Not LoginMark.IsValid(.Request.Cookies("utmlogin_ok")) Then
                ' Redirect ends the response by default, so the lookups below never run for a
                ' request without a valid login cookie.
                Response.Redirect("err.aspx")
            End If
            InsText.Text = rs.GetString("6-instext")
            InsImage.Text = rs.GetString("6-insimage")
            Call ConnData()
            Call Read()
        End With
    End Sub


    Sub Page_Error(ByVal [Source] As Object, ByVal E As EventArgs)
        ' The exception text is flattened to one line and URL-encoded so it can travel in the
        ' error page's query string.
        Dim the_error As String = Replace(Server.GetLastError.ToString(), Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(the_error))
    End Sub

    ''' <summary>
    ''' Read fetches the basics row whose b_menu matches the session's table name and keeps its
    ''' b_cssfile value. It reads the first row only, so at least one match must exist.
    ''' </summary>
    Private Sub Read()
        Dim strSQL As String = "SELECT * FROM basics where b_menu='"
        Dim sql = strSQL & Session("table")
        strASQL = sql & "'"
        Dim objAdmin
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            objAdmin = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            objAdmin = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        Me.BR = objAdmin.GetData(strAConn, strASQL)
        Me.BR.Read()
        str_css_g = Me.BR("b_cssfile")
        Me.BR.Close()
        objAdmin = Nothing
    End Sub

    ''' <summary>
    ''' ConnData loads the current node, whose m_id is Session("iid"), and then works out the id of
    ''' the next child to add under it. Fill opens and closes the adapter's connection by itself
    ''' when that connection is closed.
    ''' </summary>
    Private Sub ConnData()
        Dim sqlmaxchild As String = "select * from " & Session("table") & " where m_id=" & Session("iid")
        Dim childs As String
        Dim adapter, childAdapter
        If Not Cache("utm_db_conn").ToString = "OleDbConn" Then
            strAConn = GlobConn.SqlConn
            Dim objConn As New SqlClient.SqlConnection(strAConn)
            adapter = New SqlClient.SqlDataAdapter(sqlmaxchild, objConn)
            objConn.Close()
        Else
            strAConn = GlobConn.OleConn
            Dim objConn As New OleDb.OleDbConnection(strAConn)
            adapter = New OleDb.OleDbDataAdapter(sqlmaxchild, objConn)
            objConn.Close()
        End If
        Dim dsmaxchild As New DataSet
        adapter.Fill(dsmaxchild, "parent")
        strChildName = dsmaxchild.Tables("parent").Rows(0).Item("m_text")
        ' Child ids are compared by length first and then by value, so "3_10" outranks "3_9",
        ' which a plain descending string sort would not. The first row is therefore the
        ' highest-numbered existing child.
        Dim sqlmaxchildname As String = "select (m_child)as maxchild from " & Session("table") & " where m_parent='" & dsmaxchild.Tables("parent").Rows(0).Item("m_child") & "' GROUP BY m_child  ORDER BY Len(m_child) DESC, m_child DESC"
        If Not Cache("utm_db_conn").ToString = "OleDbConn" Then
            strAConn = GlobConn.SqlConn
            Dim objChildConn As New SqlClient.SqlConnection(strAConn)
            childAdapter = New SqlClient.SqlDataAdapter(sqlmaxchildname, objChildConn)
            objChildConn.Close()
        Else
            strAConn = GlobConn.OleConn
            Dim objChildConn As New OleDb.OleDbConnection(strAConn)
            childAdapter = New OleDb.OleDbDataAdapter(sqlmaxchildname, objChildConn)
            objChildConn.Close()
        End If
        Dim dsmaxchildname As New DataSet
        childAdapter.Fill(dsmaxchildname, "child")
        ' The current node's own m_child id becomes the parent id of the node being inserted.
        childs = dsmaxchild.Tables("parent").Rows(0).Item("m_child").ToString
        strMember = dsmaxchild.Tables("parent").Rows(0).Item("m_member").ToString
        If dsmaxchildname.Tables("child").Rows.Count > 0 Then
            Dim dsrow As DataRow = dsmaxchildname.Tables("child").Rows(0)
            Dim maxchild As String = dsrow.Item("maxchild")
            ' Only the segment after the last underscore counts. For maxchild "3_10", lastchild is
            ' "10", newInt is 11, and sql_child becomes childs & "_11". The id is expected to
            ' contain at least one underscore.
            Dim ArrayMaxchild As String() = Split(maxchild, "_")
            Dim lastchild As String
            Dim i As Integer
            For i = 1 To UBound(ArrayMaxchild)
                lastchild = ArrayMaxchild(i)
            Next
            Dim intCounter As Integer = Int32.Parse(lastchild)
            Dim cntr As Integer = 1
            Dim newInt As Integer = intCounter + cntr
            sql_child = childs & "_" & newInt
        Else
            ' With no existing children, the first child gets suffix 1, for example "3" gives
            ' "3_1".
            sql_child = childs & "_1"
        End If
        sql_parent = childs
    End Sub

    Private Sub CreateJS()
        Dim newJs As String = "<script language=javascript>"
        newJs &= "parent.menu.location.reload();"
        newJs &= "</"
        newJs &= "script>"
        ' The keyed registration adds the menu-frame reload script at most once per request. It
        ' tells the parent window to redraw the menu so the new node shows up.
        If Not IsClientScriptBlockRegistered("reload") Then
            RegisterClientScriptBlock("reload", newJs)
        End If
    End Sub

    Public Sub Node_Insert(ByVal Sender As System.Object, ByVal E As System.EventArgs)
        ' Node_Insert reads the posted form fields, builds the node text and sort position, and
        ' then writes the row through the chosen admin class.
        If Page.IsPostBack Then
            Dim DBType As String = Cache("utm_db_conn").ToString
            Dim objAdmin, sortAdapter
            Dim ds As DataSet
            Dim sql
            Dim iid, maxchild As Integer
            Dim c_text, p_id, c_id, c_image, n_text, n_image, str_css As String
            If DBType = "OleDbConn" Then
                objAdmin = New AdminOleDb
                strAConn = GlobConn.OleConn
            Else
                objAdmin = New AdminSql
                strAConn = GlobConn.SqlConn
            End If
            n_text = Request.Params("n_text")
            n_image = Request.Params("n_image")
            If Request("node") = "text" Then
                checktext = True
                If n_text = "" Then
                    Message.Text = rs.GetString("6-message")
                    show = True
                    show1 = False
                    Exit Sub
                End If
                ' A tilde is rewritten as "(~)", so user text can never begin with "~", the prefix
                ' that marks image nodes ("~img-").
                If InStr(n_text, "~") < 1 Then
                    c_text = n_text
                Else
                    c_text = Replace(n_text, "~", "(~)")
                End If
            End If
            If Request("node") = "image" Then
                checkimage = True
                If n_image = "" Then
                    c_text = "~img-"
                Else
                    c_text = "~img-" & Request.Params("n_image")
                End If
                ' The three alternatives cover every case except both m_image and m_eximage being
                ' filled. An image node therefore needs both values, or the message is shown and
                ' nothing is inserted.
                If (Request("m_image") = "" And Request("m_eximage") = "") Or (Not Request("m_image") = "" And Request("m_eximage") = "") Or (Request("m_image") = "" And Not Request("m_eximage") = "") Then
                    Message1.Text = rs.GetString("6-message1")
                    show1 = True
                    show = False
                    Exit Sub
                End If
            End If
            p_id = sql_parent
            c_id = sql_child
            iid = CInt(Session("iid"))
            ' The sort query filters on Session("child"), not on sql_parent, which was computed in
            ' ConnData.
            sql = "select max(m_sort)as maxchild from " & Session("table") & " where m_parent='" & Session("child").ToString() & "'"
            If Cache("utm_db_conn").ToString = "OleDbConn" Then
                strAConn = GlobConn.OleConn
                Dim objConn As New OleDb.OleDbConnection(strAConn)
                sortAdapter = New OleDb.OleDbDataAdapter(sql, objConn)
                objConn.Close()
            Else
                strAConn = GlobConn.SqlConn
                Dim objConn As New SqlClient.SqlConnection(strAConn)
                sortAdapter = New SqlClient.SqlDataAdapter(sql, objConn)
                objConn.Close()
            End If
            ds = New DataSet
            sortAdapter.Fill(ds, "parent")
            ' A NULL maximum (no rows) or a non-positive one gives position 0, and a positive one
            ' gives the next position. For example, a maximum m_sort of 3 gives 4.
            If IsDBNull(ds.Tables("parent").Rows(0).Item("maxchild")) Then
                maxchild = 0
            ElseIf ds.Tables("parent").Rows(0).Item("maxchild") > 0 Then
                maxchild = Int32.Parse(ds.Tables("parent").Rows(0).Item("maxchild")) + 1
            Else
                maxchild = 0
            End If
            c_image = IIf(Not Request.Params("m_image") = "", Request.Params("m_image"), "")
            Dim over_image As String = IIf(Not Request.Params("m_overimage") = "", Me.Request.Params("m_overimage"), "")
            Dim ex_image As String = IIf(Not Request.Params("m_eximage") = "", Request.Params("m_eximage"), "")
            ' Image nodes get no style. Text nodes get the stylesheet name minus its last four
            ' characters, so "menu.css" becomes "menu".
            If checkimage = True Then
                str_css = ""
            ElseIf Not str_css_g = Nothing Then
                str_css = Left(str_css_g, Len(str_css_g) - 4)
            Else
                str_css = ""
            End If
            ' The new row takes its text, parent and child ids, sort position, style, three image
            ' values and member from the values gathered above. URLUpdate then runs for the same
            ' iid.
            objAdmin.ChildInsert(Session("table"), strAConn, c_text, p_id, c_id, maxchild, Session("m_lfd"), str_css, c_image, over_image, ex_image, strMember)
            objAdmin.URLUpdate(Session("table"), strAConn, iid)
            objAdmin = Nothing
            Call CreateJS()
        End If
    End Sub

End Class
