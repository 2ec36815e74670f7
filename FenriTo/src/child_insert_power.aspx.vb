Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.web.UI
Imports System.web.UI.WebControls
Imports system.resources
Imports System.ComponentModel
Imports Xheo.Licensing

''' <summary>
''' The license attribute ties the page to the license provider, and the constructor checks it on
''' every page instance. LicenseManager.Validate throws when no valid license can be granted, so the
''' page is never built without one.
''' </summary>
<LicenseProvider(GetType(ExtendedLicenseProvider))>
public Class child_insert_power
    Inherits System.Web.UI.Page

    'Form Elements
    Public ErrMess As Label
    Public Update As Button
    Public SBox As Button
    Public Boxes As Repeater
    Public GlobConn As New connections
    Public Res As New resource
    Public rs As ResourceSet = Res.rs
    ''' <summary>
    ''' PI is the upper limit on how many nodes one request may create. sql_child and sql_parent
    ''' hold the next free child key and its parent key, both computed by FindNewChildKey. str_css_g
    ''' is filled by read_struc.
    ''' </summary>
    Public PI As Integer, strAConn, strASQL, sql_child, sql_parent, strChildName, strMember, str_css_g As String

    Public BR As Object
    Private _license As License = Nothing

    Public Sub New()
        _license = LicenseManager.Validate(GetType(child_insert_power), Me)
    End Sub

    ''' <summary>
    ''' The base page is disposed first, then the license object is released and cleared so it is
    ''' not disposed twice.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
    End Sub

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Response.Redirect ends the current response by default, so an invalid login cookie stops
        ' the rest of Page_Load from running.
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        Dim dbAdmin As Object
        ' The cached value "OleDbConn" selects the OLE DB back end. Any other value selects SQL
        ' Server. The same test repeats before each database access below.
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            dbAdmin = New AdminOleDb
        Else
            dbAdmin = New AdminSql
        End If
        PI = dbAdmin.PI
        dbAdmin = Nothing
        Update.Text = rs.GetString("8-update")
        ' Page_Load runs before postback event handlers, so strMember, the child keys and
        ' str_css_g are already set when SetBox or Node_Insert runs.
        Call FindNewChildKey()
        Call read_struc()
    End Sub

    Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        ' Newlines are replaced with spaces so the whole error text travels as a single
        ' URL-encoded query value.
        Dim strerrmess As String = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(strerrmess))
    End Sub

    Private Sub read_struc()
        ' Single quotes in the session table name are doubled so the value stays inside the SQL
        ' string literal.
        Dim sql As String = "SELECT * FROM basics where b_menu='" & Replace(CStr(Session("table")), "'", "''") & "'"
        Dim objAdo As Object
        strASQL = sql
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            objAdo = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            objAdo = New AdminSql
            strAConn = GlobConn.SqlConn

        End If

        BR = objAdo.GetData(strAConn, strASQL)
        ' Only the first matching row is read, and the code expects at least one row to exist for
        ' the current menu.
        BR.Read()
        str_css_g = BR("b_cssfile")

        BR.Close()
        objAdo = Nothing
    End Sub


    ''' <summary>
    ''' Builds the next child key from the parent's key. If the parent key is "A_1" and its children
    ''' are "A_1_9" and "A_1_10", the ordering by length and then text puts "A_1_10" first. Its last
    ''' segment, 10, is incremented, giving "A_1_11". With no children the new key is "A_1_1".
    ''' </summary>
    Private Sub FindNewChildKey()
        Dim lastPart As String
        Dim objData As DataSet
        Dim MyCommand As Object
        Dim strASQL_parent As String = "select * from " & Session("table") & " where m_id=" & CInt(Session("iid"))
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            strAConn = GlobConn.OleConn
            Dim objOleConn As New OleDbConnection(strAConn)
            MyCommand = New OleDbDataAdapter(strASQL_parent, objOleConn)
            ' A data adapter opens and closes a closed connection itself during Fill, so closing
            ' it here does not affect the query.
            objOleConn.Close()
        Else
            strAConn = GlobConn.SqlConn
            Dim objSQLConn As New SqlConnection(strAConn)
            MyCommand = New SqlDataAdapter(strASQL_parent, objSQLConn)
            objSQLConn.Close()
        End If
        objData = New DataSet()
        MyCommand.Fill(objData, "parent")

        strChildName = objData.Tables("parent").Rows(0).Item("m_text")

        ' GROUP BY collapses duplicate keys. The length-first ordering makes "_10" rank above
        ' "_9", which plain text ordering would not.
        Dim sql As String = "select (m_child)as maxchild from " & Session("table") & " where m_parent='" & Replace(objData.Tables("parent").Rows(0).Item("m_child").ToString(), "'", "''") & "' GROUP BY m_child  ORDER BY Len(m_child) DESC, m_child DESC"
        Dim obcmd As Object
        Dim objChildData As DataSet
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            strAConn = GlobConn.OleConn
            Dim strVConn As New OleDbConnection(strAConn)
            obcmd = New OleDbDataAdapter(sql, strVConn)
            strVConn.Close()
        Else
            strAConn = GlobConn.SqlConn
            Dim strSQLConn As New SqlConnection(strAConn)
            obcmd = New SqlDataAdapter(sql, strSQLConn)
            strSQLConn.Close()
        End If
        objChildData = New DataSet()
        obcmd.Fill(objChildData, "child")

        Dim strParentChild As String = objData.Tables("parent").Rows(0).Item("m_child")
        strMember = objData.Tables("parent").Rows(0).Item("m_member").ToString()

        If objChildData.Tables("child").Rows.Count = 0 Then
            sql_child = strParentChild & "_1"
            sql_parent = strParentChild

        Else
            Dim nochild As String = objChildData.Tables("child").Rows(0).Item("maxchild")
            Dim keyParts As Array, newNumber As Integer, i As Integer
            keyParts = Split(nochild, "_")
            ' After the loop, lastPart holds the final underscore-separated segment. Integer.Parse
            ' needs that segment to be numeric.
            For i = 1 To UBound(keyParts)
                lastPart = keyParts(i)
            Next

            Dim num As Integer = Integer.Parse(lastPart)
            newNumber = num + 1

            sql_child = strParentChild & "_" & newNumber

            sql_parent = strParentChild


        End If
    End Sub


    ''' <summary>
    ''' Registers one script that reloads the menu frame of the parent window. Using the "reload"
    ''' key keeps the block from being registered more than once per page.
    ''' </summary>
    Private Sub reload()
        Dim script As String = "<script language=javascript>"
        script = script & "parent.menu.location.reload();"
        script = script & "</" & "script>"

        If Not IsClientScriptBlockRegistered("reload") Then
            RegisterClientScriptBlock("reload", script)
        End If

    End Sub

    ''' <summary>
    ''' Renders one text input per requested node, named n_text1 through n_textN, which Node_Insert
    ''' later reads back by those names. Counts above PI show an error, and a count of zero or less
    ''' hides the inputs and the button.
    ''' </summary>
    Sub SetBox(ByVal Sender As Object, ByVal E As EventArgs)
        Dim ArBox As New ArrayList
        Dim anz As Integer
        anz = CInt(Request.Form("anz"))

        If CInt(Request.Form("anz")) > PI Then
            ErrMess.Visible = True
            ErrMess.Text = rs.GetString("9-errmess")
            ArBox.Clear()
            Update.Visible = False
            Boxes.Visible = False
        Else
            Boxes.Visible = True
            ErrMess.Visible = False

            If CInt(Request.Form("anz")) > 0 Then
                For c As Integer = 1 To anz
                    Dim cells As String
                    Dim labelCell As String = "<tr>"
                    labelCell = labelCell & "<td width=""30%"" align=""right"" class=""tab1"">Node-Text " & c & ":</td>"
                    Dim inputCell As String = "<td width=""70%"" class=""tab2""><input name=""n_text" & c & """ type=""text"" class=""TBInput"" id=""n_text" & c & """ value="""" size=""35"" maxlength=""255""></td>"
                    cells = labelCell + inputCell
                    Dim row As String = cells & "</tr>"
                    ArBox.Add(row)
                Next
                Boxes.DataSource = ArBox
                Boxes.DataBind()
                ' The repeater has already created its items during DataBind, so clearing the list
                ' afterwards does not remove any rendered rows.
                ArBox.Clear()
                Update.Visible = True
            Else
                Update.Visible = False
                Boxes.Visible = False
                ErrMess.Visible = False
            End If
        End If


    End Sub

    Sub Node_Insert(ByVal Sender As Object, ByVal E As EventArgs)


        If Page.IsPostBack Then
            Dim objData As DataSet
            Dim MyCommand As Object
            Dim objDBAdmin As Object
            Dim sqlCheck As String
            Dim nodeText, m_parent, m_child, str_css, image, overImage, exImage As String
            Dim iid, m_sort As Integer

            ' The count is posted again with the form, so the limit is checked a second time
            ' before anything is written.
            If CInt(Request.Form("anz")) > PI Then
                ErrMess.Text = rs.GetString("8-errmess")
                Exit Sub
            End If

            ' Each pass creates a fresh admin object and recomputes the child key, so consecutive
            ' inserts get increasing keys. For example, with "A_1_2" existing, three nodes become
            ' "A_1_3", "A_1_4" and "A_1_5".
            For intAdd As Integer = 1 To CInt(Request.Form("anz"))

                If Cache("utm_db_conn").ToString = "OleDbConn" Then
                    objDBAdmin = New AdminOleDb
                    strAConn = GlobConn.OleConn
                Else
                    objDBAdmin = New AdminSql
                    strAConn = GlobConn.SqlConn
                End If

                ' A blank input falls back to "Node - n", where n is the position of that input.
                nodeText = IIf(Len(Request.Params("n_text" & intAdd & "")) > 0, Request.Params("n_text" & intAdd & ""), "Node - " & intAdd & "")
                ' Each "~" is wrapped in parentheses, so "a~b" is stored as "a(~)b".
                If InStr(nodeText, "~") < 1 Then
                Else
                    nodeText = Replace(nodeText, "~", "(~)")
                End If

                Call FindNewChildKey()
                m_parent = sql_parent
                m_child = sql_child

                iid = Session("iid")


                sqlCheck = "select max(m_sort)as maxchild from " & Session("table") & " where m_parent='" & Replace(Session("child").ToString(), "'", "''") & "'"
                If Cache("utm_db_conn").ToString = "OleDbConn" Then
                    strAConn = GlobConn.OleConn
                    Dim objOleConn As New OleDbConnection(strAConn)
                    MyCommand = New OleDbDataAdapter(sqlCheck, objOleConn)
                    objOleConn.Close()
                Else
                    strAConn = GlobConn.SqlConn
                    Dim objSQLConn As New SqlConnection(strAConn)
                    MyCommand = New SqlDataAdapter(sqlCheck, objSQLConn)
                    objSQLConn.Close()
                End If
                objData = New DataSet()
                MyCommand.Fill(objData, "parent")

                ' If there are no siblings, MAX returns NULL and the sort value is 0. A positive
                ' maximum such as 4 gives 5. A maximum of zero or less also gives 0.
                If IsDBNull(objData.Tables("parent").Rows(0).Item("maxchild")) Then
                    m_sort = 0
                ElseIf objData.Tables("parent").Rows(0).Item("maxchild") > 0 Then
                    m_sort = Integer.Parse(CStr(objData.Tables("parent").Rows(0).Item("maxchild"))) + 1
                Else
                    m_sort = 0
                End If

                image = ""
                overImage = ""
                exImage = ""
                If str_css_g <> Nothing Then

                    ' The last four characters of the stylesheet name are dropped, so "blue.css"
                    ' becomes "blue".
                    str_css = Left(str_css_g, Len(str_css_g) - 4)
                Else
                    str_css = ""
                End If

                ' New nodes are always inserted without images. The member value comes from the
                ' parent row read in FindNewChildKey.
                objDBAdmin.ChildInsert(Session("table"), strAConn, nodeText, m_parent, m_child, m_sort, Session("m_lfd"), str_css, image, overImage, exImage, strMember)
                objDBAdmin.URLUpdate(Session("table"), strAConn, iid)
                objDBAdmin = Nothing
            Next

            ' The menu reload is registered once, after every node has been inserted.
            Call reload()


        End If
    End Sub
End Class
