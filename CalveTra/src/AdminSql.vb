Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI

<System.ComponentModel.LicenseProviderAttribute(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class AdminSql
Inherits System.Web.UI.Page


    Dim myDataSet As DataSet
    Dim myConnection As SqlConnection
    Dim myDataAdapter As SqlDataAdapter
    Dim myCommand As SqlCommand
    Dim sCon As SqlCommand
    Dim sReader As SqlDataReader
    Dim ssql As String
    Dim crpt As Encryptor = New Encryptor()
    Dim encryptionKey As String = "hhLpzCDGg8uCdpk/5pB/Vifrh8/Tg4on"
    Dim key As String
    Dim url As String
    Private LSC As Boolean

    Private cs As System.ComponentModel.License

    Public Sub New()
        MyBase.New()

        key = "c1oXP9BvZ2mciqqLgF7+eQ=="
        url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri.ToString()

        Me.LSC = CheckLS(url.ToString, encryptionKey, key)

        cs = Nothing
        'It is still possible to add this to the constructor.
        Me.cs = System.ComponentModel.LicenseManager.Validate(GetType(AdminSql), Me)

        Exit Sub
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not cs Is Nothing Then
            cs.Dispose()
            cs = Nothing
        End If

    End Sub

    Private Function CheckLS(ByVal url As String, ByVal encryptionKey As String, ByVal key As String)

        Dim FurlTrue As String = url.ToString
        If InStr(FurlTrue, crpt.Decrypt(encryptionKey)) < 1 Then
            Dim Furl As String = url.ToString
            Dim Fkey As String = crpt.Decrypt(key)
            If InStr(Furl, Fkey) >= 1 Then
                CheckLS = True
                Exit Function
            Else
                CheckLS = False
                Exit Function
            End If
        Else
            CheckLS = True
            Exit Function
        End If

    End Function

    'Gets the Neccessary Basic-Data of Current Menu from DB
    Private Function GetBasicData(ByVal strSQL As String, ByVal sConnection As String) As DataView

        'Connection
        Dim selectSql As String = "SELECT * FROM basics WHERE b_menu = @menu"
        myConnection = New SqlConnection(sConnection)
        myDataAdapter = New SqlDataAdapter(selectSql, myConnection)
        myDataAdapter.SelectCommand.Parameters.Add("@menu", SqlDbType.NVarChar).Value = strSQL & ""
        myDataSet = New DataSet()
        myDataAdapter.Fill(myDataSet, "Basics")

        Return myDataSet.Tables("Basics").DefaultView

    End Function

    'Gets the Actual Data from Selected DB
    'sample of call: GetData("Local.CalveTra"&params.WebConfigKey, strSQL)
    Private Function GetDataReader(ByVal strAConn As String, ByVal strASQL As String) As SqlDataReader

        myConnection = New SqlConnection(strAConn)

        'Execute the SQL sent through
        myCommand = New SqlCommand(strASQL, myConnection)
        myCommand.CommandType = CommandType.Text

        'Open Connection and Get Data
        myConnection.Open()

        sReader = myCommand.ExecuteReader(CommandBehavior.CloseConnection)

        Return sReader
    End Function

    Private Function LocalRemote(ByVal nLocalConn As String, ByVal nRemoteConn As String)

        'Get the Correct Database  
        If LSC Then

            Return nLocalConn.ToString

        Else

            Return nRemoteConn.ToString

        End If

    End Function

    Public Function Conn(ByVal strLocalConn As String, ByVal strRemoteConn As String) As String
        Conn = LocalRemote(strLocalConn, strRemoteConn)
    End Function

    Public Function GetBasics(ByVal strSQL As String, ByVal strConn As String) As DataView
        Return GetBasicData(strSQL, strConn)
    End Function

    Public Function GetData(ByVal strAConn As String, ByVal strASQL As String) As SqlDataReader
        Return GetDataReader(strAConn, strASQL)
    End Function

    Public Function GetNodes(ByVal M_strConn As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer) As MELDENORNodes
        Return GetTreeNodes(M_strConn, strMID, MenuName, CellBGColor, M_Anchor)
    End Function

    'Order of Nodes is determined by:
    '1: m_child is direct Node call
    '2: m_child is xxx_x is direct Memeber call
    '3: m_child is xxx_x is IID Lookup
    '4: m_child is xxx_x is direct append to menu name
    Private Function GetTreeNodes(ByVal M_strConn As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer)

        Dim tmen As New MELDENORTreeMenu

        Dim M_OpenNode, M_CloseImg As String
        M_CloseImg = "sys/t.gif" ' closed tree node image
        M_OpenNode = "sys/to.gif" ' opened tree node image

        Dim strSQL As String
        'A table name cannot be a parameter: the menu name goes in quoted as a name
        strSQL = "SELECT * FROM [" + Replace(MenuName, "]", "]]") + "] ORDER BY m_parent, m_sort, m_text"

        Dim dara As SqlDataReader
        dara = GetData(M_strConn, strSQL)

        Dim myNode As MELDENORNode = Nothing

        While dara.Read ' These are First Level Callbacks

            myNode = New MELDENORNode

            'TRANSFER OF NODE DATA TO MENU CLASS
            If dara.Item("m_parent") = "0" Then 'ROOT NODE
                myNode.Key = dara.Item("m_child")
            Else
                'SET PARENT NODE REL
                myNode.Relative = dara.Item("m_parent")
                myNode.Relationship = CalveTra.MELDENORTreeMenu.UTMTRelationship.Child
                myNode.Key = dara.Item("m_child") 'This is the CHILD NODE REL
            End If

            If Not DBNull.Value.Equals(dara("m_text")) Then
                myNode.Text = dara.Item("m_text")
            End If

            'Set Live Nodes Here
            If Not DBNull.Value.Equals(dara("m_image")) Then
                If Not dara("m_image") = Nothing Then
                    myNode.Image = dara.Item("m_image")
                Else
                    myNode.Image = M_CloseImg
                End If
            Else
                myNode.Image = M_CloseImg
            End If

            If Not DBNull.Value.Equals(dara("m_overimage")) Then
                If Not dara("m_overimage") = Nothing Then
                    myNode.OverImage = dara.Item("m_overimage")
                Else
                    myNode.OverImage = Nothing
                End If
            Else
                myNode.OverImage = Nothing
            End If

            ' neu 2910, definierte m_eximage anzeigen, wenn vorhanden
            ' or root node
            If Not DBNull.Value.Equals(dara("m_eximage")) Then
                If Not dara("m_eximage") = Nothing Then
                    myNode.ExpandedImage = dara.Item("m_eximage")
                Else
                    myNode.ExpandedImage = M_OpenNode
                End If
            Else
                myNode.ExpandedImage = M_OpenNode
            End If

            If Not DBNull.Value.Equals(dara("m_url")) Then
                myNode.URL = dara.Item("m_url")
            End If

            If Not DBNull.Value.Equals(dara("m_target")) Then
                myNode.Target = dara.Item("m_target")
            End If

            If Not DBNull.Value.Equals(dara("m_tooltip")) Then
                myNode.ToolTipText = dara.Item("m_tooltip")
            End If

            If Not DBNull.Value.Equals(dara("m_bg")) Then
                myNode.BgColor = dara.Item("m_bg")
            Else
                myNode.BgColor = ""
            End If

            If Not DBNull.Value.Equals(dara("m_exbg")) Then
                myNode.BgColorExpand = dara.Item("m_exbg")
            Else
                myNode.BgColorExpand = ""
            End If

            If Not DBNull.Value.Equals(dara("m_css")) Then
                myNode.CSSText = dara.Item("m_css")
            End If

            If Not DBNull.Value.Equals(dara("m_urlstring")) Then
                myNode.URLString = dara.Item("m_urlstring")
            End If

            If Not DBNull.Value.Equals(dara("m_csstd")) Then
                myNode.CSSTd = dara.Item("m_csstd") ' sub: no color change
            End If

            If Not DBNull.Value.Equals(dara("m_indexid")) Then
                myNode.IID = dara.Item("m_indexid")
            End If

            If Not DBNull.Value.Equals(dara("m_bgmover")) Then
                myNode.BgColorMouseOver = dara.Item("m_bgmover")
            Else
                myNode.BgColorMouseOver = ""
            End If

            If Not DBNull.Value.Equals(dara("m_exurl")) Then
                myNode.ExtendURL = dara.Item("m_exurl")
            End If

            If Not DBNull.Value.Equals(dara("m_member")) Then
                myNode.Member = dara.Item("m_member")
            Else
                myNode.Member = ""
            End If

            If Not DBNull.Value.Equals(dara("m_ts")) Then
                myNode.TextSize = dara.Item("m_ts")
            Else
                myNode.TextSize = 0
            End If

            If Not DBNull.Value.Equals(dara("m_rh")) Then
                myNode.RowHeight = dara.Item("m_rh")
            Else
                myNode.RowHeight = 0
            End If

            myNode.AltBgColor = CellBGColor

            If M_Anchor = 1 Then
                myNode.LinkAnchor = dara.Item("m_child")
            ElseIf M_Anchor = 2 Then
                myNode.LinkAnchor = strMID
            ElseIf M_Anchor = 3 Then
                myNode.LinkAnchor = dara.Item("m_lfd")
            ElseIf M_Anchor = 4 Then
                myNode.LinkAnchor = "utm_" + strMID
            End If

            tmen.Node = myNode
            myNode = Nothing
        End While

        dara.Close()
        dara = Nothing

        tmen.Dispose()

        'Return the member nodes
        Return tmen.Nodes

    End Function

    ' The most nodes one power insert (parent_insert_power, child_insert_power) may add.
    Public ReadOnly PI As Integer = 10

    ' New SQL takes its values as parameters @p0, @p1, ... in the order given.
    Private Function NewCommand(ByVal strConn As String, ByVal strSQL As String, ByVal values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(strSQL, New SqlConnection(strConn))
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    Private Sub Execute(ByVal strConn As String, ByVal strSQL As String, ByVal ParamArray values() As Object)
        Dim cmd As SqlCommand = NewCommand(strConn, strSQL, values)
        cmd.Connection.Open()
        Try
            cmd.ExecuteNonQuery()
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    Private Function Rows(ByVal strConn As String, ByVal strSQL As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        Dim da As New SqlDataAdapter(NewCommand(strConn, strSQL, values))
        da.Fill(dt)
        Return dt
    End Function

    ' A table name cannot be a parameter: it goes into the SQL only when it names a table of the
    ' database, the whole name, in any case, bracketed or not.
    Private Function MenuTable(ByVal strConn As String, ByVal strTable As String) As String
        If strTable <> "" Then
            For Each row As DataRow In Rows(strConn, "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES").Rows
                If String.Compare(row(0), strTable, True) = 0 OrElse String.Compare("[" & row(0) & "]", strTable, True) = 0 Then Return strTable
            Next
        End If
        Throw New ArgumentException("Unknown menu table.", "table")
    End Function

    ' A root node: parent is 0, and its own number lfd is both its key m_child and its m_lfd.
    ' parent_insert_power passes empty strings in the image places.
    Public Sub NodeInsert(ByVal table As String, ByVal strConn As String, ByVal text As String, ByVal parent As String, ByVal lfd As Integer, ByVal sort As Integer, ByVal css As String, ByVal image As String, ByVal overimage As String, ByVal eximage As String)
        Execute(strConn, "INSERT INTO " & MenuTable(strConn, table) & " (m_lfd, m_parent, m_child, m_sort, m_text, m_css, m_image, m_overimage, m_eximage) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", lfd, parent & "", CStr(lfd), sort, text & "", css & "", image & "", overimage & "", eximage & "")
    End Sub

    ' A child node: its key child is its parent's key plus "_n", lfd is its root's m_lfd, and it
    ' takes its parent's member. child_insert_power passes link, target and value (empty) as images.
    Public Sub ChildInsert(ByVal table As String, ByVal strConn As String, ByVal text As String, ByVal parent As String, ByVal child As String, ByVal sort As Integer, ByVal lfd As Integer, ByVal css As String, ByVal image As String, ByVal overimage As String, ByVal eximage As String, ByVal member As String)
        Execute(strConn, "INSERT INTO " & MenuTable(strConn, table) & " (m_lfd, m_parent, m_child, m_sort, m_text, m_css, m_image, m_overimage, m_eximage, m_member) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", lfd, parent & "", child & "", sort, text & "", css & "", image & "", overimage & "", eximage & "", member & "")
    End Sub

    ' The node m_id = iid now has children: a parent links through m_exurl, so its m_url is emptied.
    Public Sub URLUpdate(ByVal table As String, ByVal strConn As String, ByVal iid As Integer)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_url = @p0 WHERE m_id = @p1", "", iid)
    End Sub

    Public Sub UpdateData(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal indexid As String, ByVal text As String, ByVal image As String, ByVal overimage As String, ByVal eximage As String, ByVal url As String, ByVal exurl As String, ByVal target As String, ByVal tooltip As String, ByVal bg As String, ByVal exbg As String, ByVal bgmover As String, ByVal css As String, ByVal urlstring As String, ByVal csstd As String, ByVal ts As Integer, ByVal rh As Integer)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_indexid = @p0, m_text = @p1, m_image = @p2, m_overimage = @p3, m_eximage = @p4, m_url = @p5, m_exurl = @p6, m_target = @p7, m_tooltip = @p8, m_bg = @p9, m_exbg = @p10, m_bgmover = @p11, m_css = @p12, m_urlstring = @p13, m_csstd = @p14, m_ts = @p15, m_rh = @p16 WHERE m_id = @p17", _
            indexid & "", text & "", image & "", overimage & "", eximage & "", url & "", exurl & "", target & "", tooltip & "", bg & "", exbg & "", bgmover & "", css & "", urlstring & "", csstd & "", ts, rh, m_id)
    End Sub

    Public Sub UpdateBasics(ByVal strConn As String, ByVal b_id As Integer, ByVal b_path As String, ByVal b_tablebgcolor As String, ByVal b_altcellbg As String, ByVal b_tablewidth As String, ByVal b_cellspacing As Integer, ByVal b_cellpadding As Integer, ByVal b_rowheight As Integer, ByVal b_treespace As Integer, ByVal b_showimages As Boolean, ByVal b_imagewidth As Integer, ByVal b_imageheight As Integer, ByVal b_plusminus As Boolean, ByVal b_automenu As Boolean, ByVal b_autoexpand As Boolean, ByVal b_querystring As String, ByVal b_frameset As Boolean, ByVal b_contentframe As String, ByVal b_ie_dhtmlmenu As Boolean, ByVal b_allnodesvisible As Boolean, ByVal b_reserve As Boolean, ByVal b_anchor As Integer, ByVal b_cssfile As String)
        Execute(strConn, "UPDATE basics SET b_path = @p0, b_tablebgcolor = @p1, b_altcellbg = @p2, b_tablewidth = @p3, b_cellspacing = @p4, b_cellpadding = @p5, b_rowheight = @p6, b_treespace = @p7, b_showimages = @p8, b_imagewidth = @p9, b_imageheight = @p10, b_plusminus = @p11, b_automenu = @p12, b_autoexpand = @p13, b_querystring = @p14, b_frameset = @p15, b_contentframe = @p16, b_ie_dhtmlmenu = @p17, b_allnodesvisible = @p18, b_reserve = @p19, b_anchor = @p20, b_cssfile = @p21 WHERE b_id = @p22", _
            b_path & "", b_tablebgcolor & "", b_altcellbg & "", b_tablewidth & "", b_cellspacing, b_cellpadding, b_rowheight, b_treespace, b_showimages, b_imagewidth, b_imageheight, b_plusminus, b_automenu, b_autoexpand, b_querystring & "", b_frameset, b_contentframe & "", b_ie_dhtmlmenu, b_allnodesvisible, b_reserve, b_anchor, b_cssfile & "", b_id)
    End Sub

    ' The menu's images, each once, as a script's list: "a.gif","b.gif" (for #PRELOAD#).
    Public Function GetImages(ByVal strConn As String, ByVal table As String) As String
        Dim t As String = MenuTable(strConn, table)
        Dim list As String = ""
        For Each row As DataRow In Rows(strConn, "SELECT m_image AS img FROM " & t & " UNION SELECT m_overimage FROM " & t & " UNION SELECT m_eximage FROM " & t & " ORDER BY img").Rows
            If Not IsDBNull(row(0)) AndAlso row(0) <> "" Then list = list & IIf(list = "", "", ",") & """" & row(0) & """"
        Next
        Return list
    End Function

    ' One column of every node; the column comes from the pages' code.
    Public Sub ColAll(ByVal table As String, ByVal strConn As String, ByVal value As String, ByVal column As String)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET " & column & " = @p0", value & "")
    End Sub

    ' One column of the nodes whose m_id is in the list ids ("3,4").
    Public Sub ColLevel(ByVal table As String, ByVal strConn As String, ByVal value As String, ByVal column As String, ByVal ids As String)
        Dim idList() As String = Split(ids, ",")
        Dim values(idList.Length) As Object
        Dim marks As String = ""
        values(0) = value & ""
        For i As Integer = 0 To idList.Length - 1
            values(i + 1) = CInt(idList(i))
            marks = marks & IIf(i = 0, "", ", ") & "@p" & (i + 1)
        Next
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET " & column & " = @p0 WHERE m_id IN (" & marks & ")", values)
    End Sub

    Public Sub Sort_Up(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal m_sort As Integer, ByVal parent As String)
        SortSwap(table, strConn, m_id, m_sort, parent, "<", " DESC")
    End Sub

    Public Sub Sort_Down(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal m_sort As Integer, ByVal parent As String)
        SortSwap(table, strConn, m_id, m_sort, parent, ">", "")
    End Sub

    ' The node and its nearest sibling above (below) trade their m_sort. The first (last) node has
    ' none and stays where it is.
    Private Sub SortSwap(ByVal table As String, ByVal strConn As String, ByVal m_id As Integer, ByVal m_sort As Integer, ByVal parent As String, ByVal side As String, ByVal order As String)
        Dim t As String = MenuTable(strConn, table)
        Dim near As DataTable = Rows(strConn, "SELECT m_id, m_sort FROM " & t & " WHERE m_parent = @p0 AND m_sort " & side & " @p1 ORDER BY m_sort" & order, parent & "", m_sort)
        If near.Rows.Count > 0 Then
            Execute(strConn, "UPDATE " & t & " SET m_sort = @p0 WHERE m_id = @p1", m_sort, near.Rows(0)("m_id"))
            Execute(strConn, "UPDATE " & t & " SET m_sort = @p0 WHERE m_id = @p1", near.Rows(0)("m_sort"), m_id)
        End If
    End Sub

    ' The node child under parent gets the place sort (0: sorted by text).
    Public Sub Sort(ByVal table As String, ByVal strConn As String, ByVal sort As Integer, ByVal child As String, ByVal parent As String)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_sort = @p0 WHERE m_child = @p1 AND m_parent = @p2", sort, child & "", parent & "")
    End Sub

    ' The node with the key node goes, and with it every node below it (their keys begin with node & "_").
    Public Sub DropNode(ByVal strConn As String, ByVal table As String, ByVal node As String)
        Execute(strConn, "DELETE FROM " & MenuTable(strConn, table) & " WHERE m_child = @p0 OR SUBSTRING(m_child, 1, @p1) = @p2", node & "", Len(node) + 1, node & "_")
    End Sub

    ' After a node at place sort went: the nodes after it move up one place, in the level that no
    ' longer has a node at that place (the call names no parent; other levels keep their order).
    Public Sub UpdateSort(ByVal strConn As String, ByVal table As String, ByVal sort As Integer)
        Dim t As String = MenuTable(strConn, table)
        Execute(strConn, "UPDATE " & t & " SET m_sort = m_sort - 1 WHERE m_sort > @p0 AND m_parent NOT IN (SELECT m_parent FROM " & t & " WHERE m_sort = @p0)", sort)
    End Sub

    ' The node with the key parent and every node below it belong to member.
    Public Sub GoMember(ByVal strConn As String, ByVal table As String, ByVal parent As String, ByVal member As String)
        Execute(strConn, "UPDATE " & MenuTable(strConn, table) & " SET m_member = @p0 WHERE m_child = @p1 OR SUBSTRING(m_child, 1, @p2) = @p3", member & "", parent & "", Len(parent) + 1, parent & "_")
    End Sub

End Class
