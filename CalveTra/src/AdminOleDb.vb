''' <summary>
''' Backs the menu administration pages with OLE DB access to menu tables and to the basics table.
''' Construction validates the component's license and checks the current request's URL against two
''' encrypted strings; the result, ddMd5, is what Conn uses to pick the local or the remote
''' connection string. Reads go through GetData (an open reader), GetBasics (a filled DataView) and
''' GetNodes, which turns every row of a menu table into tree nodes. Writes go through Execute with
''' positional parameters. Every method that puts a menu table name into SQL first checks it against
''' the database's table list through IsMenuTable.
''' </summary>
<System.ComponentModel.LicenseProviderAttribute(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class AdminOleDb
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' dsAOleDb, conAOleDb, daAom, cmdOl and reAoleDb are replaced by each GetBasics or GetData
    ''' call, so they only ever hold the latest call's objects.
    ''' </summary>
    Private dsAOleDb As DataSet
    Private conAOleDb As OleDb.OleDbConnection
    Private daAom As OleDb.OleDbDataAdapter
    Private cmdOl, cmdOl2 As OleDb.OleDbCommand
    Private reAoleDb As OleDb.OleDbDataReader
    Private strAdmin As String
    Private EnCr As New Encryptor
    ''' <summary>
    ''' istrD and istrD2 are stored encrypted and are decrypted only inside ddIs.
    ''' </summary>
    Private istrD As String = "hhLpzCDGg8uCdpk/5pB/Vifrh8/Tg4on"
    Private istrD2 As String = "c1oXP9BvZ2mciqqLgF7+eQ=="
    ''' <summary>
    ''' This is read while the page is being constructed, so the page can only be created while an
    ''' HTTP request is current; otherwise HttpContext.Current is Nothing and construction throws.
    ''' </summary>
    Private bIsS As String = System.Web.HttpContext.Current.Request.Url.AbsoluteUri.ToString()
    ''' <summary>
    ''' Field initializers run in declaration order, so EnCr, istrD, istrD2 and bIsS must stay
    ''' declared above this line; ddMd5 is fixed once per page instance.
    ''' </summary>
    Private ddMd5 As Boolean = CBool(ddIs(bIsS.ToString(), istrD, istrD2))
    Private license As System.ComponentModel.License = Nothing

    ''' <summary>
    ''' Disposes the page first, then releases the license obtained in New, and clears the field so
    ''' a later call does not dispose the license twice.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not (license Is Nothing) Then
            license.Dispose()
            license = Nothing
        End If
    End Sub
    Private Function ddIs(ByVal strUrl As String, ByVal strDom1 As String, ByVal strDom2 As String) As Object
        If InStr(strUrl.ToString(), EnCr.Decrypt(strDom1)) >= 1 Then
            Return True
        End If
        If InStr(strUrl.ToString(), EnCr.Decrypt(strDom2)) >= 1 Then
            Return True
        End If
        Return False
    End Function

    Sub New()
        ' LicenseManager.Validate throws when no valid license is found, so the page cannot be
        ' created without one.
        license = System.ComponentModel.LicenseManager.Validate(GetType(AdminOleDb), Me)
    End Sub
    ''' <summary>
    ''' Returns strLocal when ddMd5 is True and strRemote otherwise; a Nothing argument on the
    ''' chosen side throws on ToString.
    ''' </summary>
    Private Function ConnStr(ByVal strLocal As String, ByVal strRemote As String) As Object

        Select Case ddMd5
            Case True
                Return strLocal.ToString
            Case Else
                Return strRemote.ToString
        End Select
    End Function
    ''' <summary>
    ''' Sql is not SQL text but the b_menu value to match; appending "" turns Nothing into an empty
    ''' string. Fill opens and closes the connection itself, and the view returned sits over the
    ''' Basics table in the shared dsAOleDb.
    ''' </summary>
    Private Function GetBasData(ByVal Sql As String, ByVal lConnStr As String) As DataView
        Dim strSql As String = "SELECT * FROM basics WHERE b_menu = ?"

        conAOleDb = New OleDb.OleDbConnection(lConnStr)
        daAom = New OleDb.OleDbDataAdapter(strSql, conAOleDb)
        daAom.SelectCommand.Parameters.Add(New OleDb.OleDbParameter("b_menu", Sql & ""))
        dsAOleDb = New DataSet
        Dim i = daAom.Fill(dsAOleDb, "Basics")

        Return dsAOleDb.Tables("Basics").DefaultView

    End Function
    ''' <summary>
    ''' Returns the reader with its connection still open. CommandBehavior.CloseConnection makes
    ''' closing the reader close the connection, so the caller must close the reader. strSql runs as
    ''' given, with no parameters.
    ''' </summary>
    Private Function GetMData(ByVal strConn As String, ByVal strSql As String) As OleDb.OleDbDataReader
        conAOleDb = New OleDb.OleDbConnection(strConn)
        cmdOl = New OleDb.OleDbCommand(strSql, conAOleDb)
        cmdOl.CommandType = CommandType.Text
        conAOleDb.Open()
        reAoleDb = cmdOl.ExecuteReader(CommandBehavior.CloseConnection)

        Return reAoleDb
    End Function

    ''' <summary>
    ''' Lists every table the provider reports, since all four restrictions are Nothing, and
    ''' compares names ignoring case. A bracketed name also matches, so "Menu", "MENU" and "[menu]"
    ''' all match a table named menu. An empty or Nothing name returns False without opening a
    ''' connection, and the Finally closes the connection even when a match returns early.
    ''' </summary>
    Private Function IsMenuTable(ByVal strConn As String, ByVal strTable As String) As Boolean
        If strTable Is Nothing OrElse strTable.Length = 0 Then
            Return False
        End If
        Dim conT As New OleDb.OleDbConnection(strConn)
        Try
            conT.Open()
            Dim dtT As DataTable = conT.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, Nothing})
            Dim rowT As DataRow
            For Each rowT In dtT.Rows
                If Not IsDBNull(rowT("TABLE_NAME")) Then
                    Dim strName As String = CStr(rowT("TABLE_NAME"))
                    If String.Compare(strName, strTable, True) = 0 OrElse String.Compare("[" & strName & "]", strTable, True) = 0 Then
                        Return True
                    End If
                End If
            Next
        Finally
            conT.Close()
        End Try
        Return False
    End Function

    Public Function Conn(ByVal strLocalConn As String, ByVal strRemoteConn As String) As String

        Return ConnStr(strLocalConn, strRemoteConn)

    End Function
    Public Function GetData(ByVal strAConn As String, ByVal strASQL As String) As OleDb.OleDbDataReader

        Return GetMData(strAConn, strASQL)

    End Function
    Public Function GetBasics(ByVal strSQL As String, ByVal strConn As String) As DataView

        Return GetBasData(strSQL, strConn)

    End Function

    ''' <summary>
    ''' This is the public entry to GetTreeNodes; MenuName must name an existing table or an
    ''' ArgumentException is thrown.
    ''' </summary>
    Public Function GetNodes(ByVal M_strConn As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer) As MELDENORNodes
        Return GetTreeNodes(M_strConn, strMID, MenuName, CellBGColor, M_Anchor)
    End Function
    ''' <summary>
    ''' Reads the whole menu table through GetData, ordered by parent, then m_sort, then text, and
    ''' builds one node per row. Rows whose m_parent is "0" become roots keyed by m_child; every
    ''' other row is attached as a child of the node whose key equals its m_parent.
    ''' </summary>
    Private Function GetTreeNodes(ByVal ddConnectionString As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer)
        Dim Treeview As New MELDENORTreeMenu
        Dim ddImage As String
        Dim utmNode As MELDENORNode
        Dim ddDefaultImage As String = "sys/t.gif"
        Dim ddStandardImage As String = "sys/to.gif"
        Dim ltr As OleDb.OleDbDataReader
        Dim strMSQL As String

        ddImage = ddStandardImage
        ' MenuName goes into the SQL text itself, so it is checked against the real table list
        ' first.
        If Not IsMenuTable(ddConnectionString, MenuName) Then
            Throw New ArgumentException("Unknown menu table.", "MenuName")
        End If
        strMSQL = "SELECT * FROM " & MenuName & " ORDER BY m_parent, m_sort, m_text"

        ltr = GetData(ddConnectionString, strMSQL)
        While ltr.Read()
            utmNode = New MELDENORNode

            If ltr.Item("m_parent") = "0" Then
                With utmNode
                    .Key = ltr.Item("m_child")
                End With
            Else
                With utmNode
                    .Relative = ltr.Item("m_parent")
                    .Relationship = MELDENORTreeMenu.UTMTRelationship.Child
                    .Key = ltr.Item("m_child")
                End With
            End If

            If Not (IsDBNull(ltr.Item("m_text"))) Then
                utmNode.Text = ltr.Item("m_text")
            End If
            ' A null or empty m_image falls back to sys/t.gif; the comparison with Nothing treats
            ' an empty string as Nothing.
            If IsDBNull(ltr.Item("m_image")) Then
                utmNode.Image = ddDefaultImage
            Else
                If ltr.Item("m_image") = Nothing Then
                    utmNode.Image = ddDefaultImage
                Else
                    utmNode.Image = ltr.Item("m_image")
                End If
            End If
            ' A null or empty m_overimage leaves the node with no hover image.
            If (IsDBNull(ltr.Item("m_overimage"))) Then
                utmNode.OverImage = Nothing
            Else
                If ltr.Item("m_overimage") <> Nothing Then
                    utmNode.OverImage = ltr.Item("m_overimage")
                Else
                    utmNode.OverImage = Nothing
                End If
            End If
            ' A null or empty m_eximage falls back to ddImage, which holds sys/to.gif.
            If (IsDBNull(ltr.Item("m_eximage"))) Then
                utmNode.ExpandedImage = ddImage
            Else
                If ltr.Item("m_eximage") <> Nothing Then
                    utmNode.ExpandedImage = ltr.Item("m_eximage")
                Else
                    utmNode.ExpandedImage = ddImage
                End If
            End If
            If Not (IsDBNull(ltr.Item("m_url"))) Then
                utmNode.URL = ltr.Item("m_url")
            End If
            If Not (IsDBNull(ltr.Item("m_target"))) Then
                utmNode.Target = ltr.Item("m_target")
            End If
            If Not (IsDBNull(ltr.Item("m_tooltip"))) Then
                utmNode.ToolTipText = ltr.Item("m_tooltip")
            End If
            ' The three background colors default to empty strings rather than staying unset.
            If Not (IsDBNull(ltr.Item("m_bg"))) Then
                utmNode.BgColor = ltr.Item("m_bg")
            Else
                utmNode.BgColor = ""
            End If
            If Not (IsDBNull(ltr.Item("m_exbg"))) Then
                utmNode.BgColorExpand = ltr.Item("m_exbg")
            Else
                utmNode.BgColorExpand = ""
            End If
            If Not (IsDBNull(ltr.Item("m_css"))) Then
                utmNode.CSSText = ltr.Item("m_css")
            End If
            If Not (IsDBNull(ltr.Item("m_urlstring"))) Then
                utmNode.URLString = ltr.Item("m_urlstring")
            End If
            If Not (IsDBNull(ltr.Item("m_csstd"))) Then
                utmNode.CSSTd = ltr.Item("m_csstd")
            End If
            If Not (IsDBNull(ltr.Item("m_indexid"))) Then
                utmNode.IID = ltr.Item("m_indexid")
            End If
            If Not (IsDBNull(ltr.Item("m_bgmover"))) Then
                utmNode.BgColorMouseOver = ltr.Item("m_bgmover")
            Else
                utmNode.BgColorMouseOver = ""
            End If
            If Not (IsDBNull(ltr.Item("m_exurl"))) Then
                utmNode.ExtendURL = ltr.Item("m_exurl")
            End If
            If Not (IsDBNull(ltr.Item("m_member"))) Then
                utmNode.Member = ltr("m_member")
            Else
                utmNode.Member = ""
            End If

            ' A null text size or row height becomes 0.
            If (IsDBNull(ltr.Item("m_ts")) = True) Then
                utmNode.TextSize = 0
            Else
                utmNode.TextSize = ltr.Item("m_ts")
            End If
            Select Case IsDBNull(ltr.Item("m_rh"))
                Case False
                    utmNode.RowHeight = ltr.Item("m_rh")
                Case True
                    utmNode.RowHeight = 0
            End Select

            ' Every node gets the same alternate background, taken from CellBGColor.
            utmNode.AltBgColor = CellBGColor
            ' M_Anchor picks the link anchor: 1 gives the node's key, 2 gives strMID, 3 gives the
            ' row's m_lfd, and 4 gives "utm_" plus strMID (strMID "7" gives "utm_7"). Any other
            ' value leaves LinkAnchor unset.
            Select Case M_Anchor
                Case 1
                    utmNode.LinkAnchor = ltr.Item("m_child")
                Case 2
                    utmNode.LinkAnchor = strMID
                Case 3
                    utmNode.LinkAnchor = ltr.Item("m_lfd")
                Case 4
                    utmNode.LinkAnchor = "utm_" & strMID
            End Select

            With Treeview
                ' Each node is handed to the tree through its Node property; the local reference
                ' is then cleared so the next row starts with a fresh node.
                .Node = utmNode
            End With
            utmNode = Nothing
        End While

        ' Closing the reader also closes its connection, because GetData opened it with
        ' CloseConnection.
        ltr.Close()
        ltr = Nothing
        Treeview.Dispose()
        Return Treeview.Nodes
    End Function

    ' The most nodes one power insert (parent_insert_power, child_insert_power) may add.
    Public ReadOnly PI As Integer = 10

    ' New SQL takes its values as positional parameters (?) in the order given.
    Private Function NewCommand(ByVal strConn As String, ByVal strSql As String, ByVal values() As Object) As OleDb.OleDbCommand
        ' The connection is created closed: Execute opens it, and the adapter in Rows opens and
        ' closes it during Fill. OLE DB binds parameters by position, so every parameter is named
        ' "?" and only the order of the values matters.
        Dim cmd As New OleDb.OleDbCommand(strSql, New OleDb.OleDbConnection(strConn))
        For Each value As Object In values
            cmd.Parameters.AddWithValue("?", value)
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Opens, runs and closes in a Finally, so the connection is closed even when the statement
    ''' throws.
    ''' </summary>
    Private Sub Execute(ByVal strConn As String, ByVal strSql As String, ByVal ParamArray values() As Object)
        Dim cmd As OleDb.OleDbCommand = NewCommand(strConn, strSql, values)
        cmd.Connection.Open()
        Try
            cmd.ExecuteNonQuery()
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fills a new DataTable; the adapter opens the closed connection for the fill and closes it
    ''' again afterwards.
    ''' </summary>
    Private Function Rows(ByVal strConn As String, ByVal strSql As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        Dim da As New OleDb.OleDbDataAdapter(NewCommand(strConn, strSql, values))
        da.Fill(dt)
        Return dt
    End Function

    ' A table name cannot be a parameter: it goes into the SQL only when IsMenuTable finds it.
    Private Function MenuTable(ByVal strConn As String, ByVal strTable As String) As String
        If Not IsMenuTable(strConn, strTable) Then
            Throw New ArgumentException("Unknown menu table.", "table")
        End If
        ' The name is returned exactly as passed, so a bracketed form such as "[menu]" goes into
        ' the SQL with its brackets.
        Return strTable
    End Function

    ' A root node: parent is 0, and its own number lfd is both its key m_child and its m_lfd.
    ' parent_insert_power passes empty strings in the image places.
    Public Sub NodeInsert(ByVal table As String, ByVal strConn As String, ByVal text As String, ByVal parent As String, ByVal lfd As Integer, ByVal sort As Integer, ByVal css As String, ByVal image As String, ByVal overimage As String, ByVal eximage As String)
        ' Example: lfd 5 stores m_lfd 5 and m_child "5". Each string gets & "" so that Nothing is
        ' stored as an empty string, not NULL.
        Execute(strConn, "INSERT INTO " & MenuTable(strConn, table) & " (m_lfd, m_parent, m_child, m_sort, m_text, m_css, m_image, m_overimage, m_eximage) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", lfd, parent & "", CStr(lfd), sort, text & "", css & "", image & "", overimage & "", eximage & "")
    End Sub

    ' A child node: its key child is its parent's key plus "_n", lfd is its root's m_lfd, and it
    ' takes its parent's member. child_insert_power passes link, target and value (empty) as images.
    Public Sub ChildInsert(ByVal table As String, ByVal strConn As String, ByVal text As String, ByVal parent As String, ByVal child As String, ByVal sort As Integer, ByVal lfd As Integer, ByVal css As String, ByVal image As String, ByVal overimage As String, ByVal eximage As String, ByVal member As String)
        ' The signature takes child and sort before lfd, but the values are passed in the column
        ' order the SQL expects, from lfd first to member last.
        Execute(strConn, "INSERT INTO " & MenuTable(strConn, table) & " (m_lfd, m_parent, m_child, m_sort, m_text, m_css, m_image, m_overimage, m_eximage, m_member) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", lfd, parent & "", child & "", sort, text & "", css & "", image & "", overimage & "", eximage & "", member & "")
    End Sub

    ' The node m_id = iid now has children: a parent links through m_exurl, so its m_url is emptied.
    Public Sub URLUpdate(ByVal table As String, ByVal strConn As String, ByVal iid As Integer)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_url = ? WHERE m_id = ?", "", iid)
    End Sub

    Public Sub UpdateData(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal indexid As String, ByVal text As String, ByVal image As String, ByVal overimage As String, ByVal eximage As String, ByVal url As String, ByVal exurl As String, ByVal target As String, ByVal tooltip As String, ByVal bg As String, ByVal exbg As String, ByVal bgmover As String, ByVal css As String, ByVal urlstring As String, ByVal csstd As String, ByVal ts As Integer, ByVal rh As Integer)
        ' The values line up one-to-one with the 17 SET placeholders, and m_id comes last for the
        ' WHERE; a new column needs its value inserted at the same position.
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_indexid = ?, m_text = ?, m_image = ?, m_overimage = ?, m_eximage = ?, m_url = ?, m_exurl = ?, m_target = ?, m_tooltip = ?, m_bg = ?, m_exbg = ?, m_bgmover = ?, m_css = ?, m_urlstring = ?, m_csstd = ?, m_ts = ?, m_rh = ? WHERE m_id = ?", _
            indexid & "", text & "", image & "", overimage & "", eximage & "", url & "", exurl & "", target & "", tooltip & "", bg & "", exbg & "", bgmover & "", css & "", urlstring & "", csstd & "", ts, rh, m_id)
    End Sub

    Public Sub UpdateBasics(ByVal strConn As String, ByVal b_id As Integer, ByVal b_path As String, ByVal b_tablebgcolor As String, ByVal b_altcellbg As String, ByVal b_tablewidth As String, ByVal b_cellspacing As Integer, ByVal b_cellpadding As Integer, ByVal b_rowheight As Integer, ByVal b_treespace As Integer, ByVal b_showimages As Boolean, ByVal b_imagewidth As Integer, ByVal b_imageheight As Integer, ByVal b_plusminus As Boolean, ByVal b_automenu As Boolean, ByVal b_autoexpand As Boolean, ByVal b_querystring As String, ByVal b_frameset As Boolean, ByVal b_contentframe As String, ByVal b_ie_dhtmlmenu As Boolean, ByVal b_allnodesvisible As Boolean, ByVal b_reserve As Boolean, ByVal b_anchor As Integer, ByVal b_cssfile As String)
        ' The table name basics is fixed in the SQL, so it does not go through MenuTable; its 22
        ' SET values and the trailing b_id must keep the placeholders' order.
        Execute(strConn, "UPDATE basics SET b_path = ?, b_tablebgcolor = ?, b_altcellbg = ?, b_tablewidth = ?, b_cellspacing = ?, b_cellpadding = ?, b_rowheight = ?, b_treespace = ?, b_showimages = ?, b_imagewidth = ?, b_imageheight = ?, b_plusminus = ?, b_automenu = ?, b_autoexpand = ?, b_querystring = ?, b_frameset = ?, b_contentframe = ?, b_ie_dhtmlmenu = ?, b_allnodesvisible = ?, b_reserve = ?, b_anchor = ?, b_cssfile = ? WHERE b_id = ?", _
            b_path & "", b_tablebgcolor & "", b_altcellbg & "", b_tablewidth & "", b_cellspacing, b_cellpadding, b_rowheight, b_treespace, b_showimages, b_imagewidth, b_imageheight, b_plusminus, b_automenu, b_autoexpand, b_querystring & "", b_frameset, b_contentframe & "", b_ie_dhtmlmenu, b_allnodesvisible, b_reserve, b_anchor, b_cssfile & "", b_id)
    End Sub

    ' The menu's images, each once, as a script's list: "a.gif","b.gif" (for #PRELOAD#).
    Public Function GetImages(ByVal strConn As String, ByVal table As String) As String
        Dim t As String = MenuTable(strConn, table)
        Dim list As String = ""
        ' UNION drops duplicates across the three columns, and ORDER BY uses the first SELECT's
        ' alias img, so the list comes out sorted. Example: images a.gif, a.gif and b.gif plus an
        ' empty m_overimage give "a.gif","b.gif".
        For Each row As DataRow In Rows(strConn, "SELECT m_image AS img FROM " & t & " UNION SELECT m_overimage FROM " & t & " UNION SELECT m_eximage FROM " & t & " ORDER BY img").Rows
            ' NULLs and empty strings are skipped, and a comma goes before every name except the
            ' first.
            If Not IsDBNull(row(0)) AndAlso row(0) <> "" Then list = list & IIf(list = "", "", ",") & """" & row(0) & """"
        Next
        Return list
    End Function

    ' One column of every node; the column comes from the pages' code.
    Public Sub ColAll(ByVal table As String, ByVal strConn As String, ByVal value As String, ByVal column As String)
        ' Only value is bound as a parameter; column is placed in the SQL text as given and must
        ' name a column of the table.
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET " & column & " = ?", value & "")
    End Sub

    ' One column of the nodes whose m_id is in the list ids ("3,4").
    Public Sub ColLevel(ByVal table As String, ByVal strConn As String, ByVal value As String, ByVal column As String, ByVal ids As String)
        ' Example: ids "3,4" gives marks "?, ?" and values {value, 3, 4}, with the SET value first
        ' and then the ids in WHERE order. values has idList.Length + 1 slots because a VB array
        ' bound is the last index. A non-numeric or empty id (ids "" splits into one empty item)
        ' makes CInt throw before any SQL runs.
        Dim idList() As String = Split(ids, ",")
        Dim values(idList.Length) As Object
        Dim marks As String = ""
        values(0) = value & ""
        For i As Integer = 0 To idList.Length - 1
            values(i + 1) = CInt(idList(i))
            marks = marks & IIf(i = 0, "?", ", ?")
        Next
        ' The array is passed as the ParamArray itself, so its elements become the parameters in
        ' order.
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET " & column & " = ? WHERE m_id IN (" & marks & ")", values)
    End Sub

    Public Sub Sort_Up(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal m_sort As Integer, ByVal parent As String)
        ' Searches for smaller m_sort values, nearest first because of DESC.
        SortSwap(table, strConn, m_id, m_sort, parent, "<", " DESC")
    End Sub

    Public Sub Sort_Down(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal m_sort As Integer, ByVal parent As String)
        ' Searches for larger m_sort values, nearest first in ascending order.
        SortSwap(table, strConn, m_id, m_sort, parent, ">", "")
    End Sub

    ' The node and its nearest sibling above (below) trade their m_sort. The first (last) node has
    ' none and stays where it is.
    Private Sub SortSwap(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal m_sort As Integer, ByVal parent As String, ByVal side As String, ByVal order As String)
        Dim t As String = MenuTable(strConn, table)
        ' Only siblings with the same m_parent count, and m_sort comes from the caller, not from
        ' the table. Example: moving up a node at 3 whose siblings sit at 1, 2 and 5, the sibling
        ' at 2 gets 3 and the node gets 2.
        Dim near As DataTable = Rows(strConn, "SELECT m_id, m_sort FROM " & t & " WHERE m_parent = ? AND m_sort " & side & " ? ORDER BY m_sort" & order, parent & "", m_sort)
        If near.Rows.Count > 0 Then
            ' The sibling's m_sort was read before either update, so the two statements swap the
            ' values.
            Execute(strConn, "UPDATE " & t & " SET m_sort = ? WHERE m_id = ?", m_sort, near.Rows(0)("m_id"))
            Execute(strConn, "UPDATE " & t & " SET m_sort = ? WHERE m_id = ?", near.Rows(0)("m_sort"), m_id)
        End If
    End Sub

    ' The node child under parent gets the place sort (0: sorted by text).
    Public Sub Sort(ByVal table As String, ByVal strConn As String, ByVal sort As Integer, ByVal child As String, ByVal parent As String)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_sort = ? WHERE m_child = ? AND m_parent = ?", sort, child & "", parent & "")
    End Sub

    ' The node with the key node goes, and with it every node below it (their keys begin with node & "_").
    Public Sub DropNode(ByVal strConn As String, ByVal table As String, ByVal node As String)
        ' The underscore keeps similar keys apart: node "5_2" removes "5_2" and "5_2_1" (whose
        ' first 4 characters are "5_2_") but not "5_21".
        Execute(strConn, "DELETE FROM " & MenuTable(strConn, table) & " WHERE m_child = ? OR Left(m_child, ?) = ?", node & "", Len(node) + 1, node & "_")
    End Sub

    ' After a node at place sort went: the nodes after it move up one place, in the level that no
    ' longer has a node at that place (the call names no parent; other levels keep their order).
    Public Sub UpdateSort(ByVal strConn As String, ByVal table As String, ByVal sort As Integer)
        Dim t As String = MenuTable(strConn, table)
        ' Example: a level at 1, 3, 4 after the node at 2 went becomes 1, 2, 3, while a level that
        ' still has a node at 2 is left as it is.
        Execute(strConn, "UPDATE " & t & " SET m_sort = m_sort - 1 WHERE m_sort > ? AND m_parent NOT IN (SELECT m_parent FROM " & t & " WHERE m_sort = ?)", sort, sort)
    End Sub

    ' The node with the key parent and every node below it belong to member.
    Public Sub GoMember(ByVal strConn As String, ByVal table As String, ByVal parent As String, ByVal member As String)
        ' Uses the same key-prefix match as DropNode, so "5" covers "5", "5_1" and "5_1_3" but not
        ' "51".
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_member = ? WHERE m_child = ? OR Left(m_child, ?) = ?", member & "", parent & "", Len(parent) + 1, parent & "_")
    End Sub
End Class
