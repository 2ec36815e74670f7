<System.ComponentModel.LicenseProviderAttribute(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class AdminOleDb
    Inherits System.Web.UI.Page
    Private dsAOleDb As DataSet
    Private conAOleDb As OleDb.OleDbConnection
    Private daAom As OleDb.OleDbDataAdapter
    Private cmdOl, cmdOl2 As OleDb.OleDbCommand
    Private reAoleDb As OleDb.OleDbDataReader
    Private strAdmin As String
    Private EnCr As New Encryptor
    Private istrD As String = "hhLpzCDGg8uCdpk/5pB/Vifrh8/Tg4on"
    Private istrD2 As String = "c1oXP9BvZ2mciqqLgF7+eQ=="
    Private bIsS As String = System.Web.HttpContext.Current.Request.Url.AbsoluteUri.ToString()
    ''' <summary>
    ''' This is evaluated once per instance from the current request URL. It needs
    ''' HttpContext.Current, so the class cannot be constructed outside a request.
    ''' </summary>
    Private ddMd5 As Boolean = CBool(ddIs(bIsS.ToString(), istrD, istrD2))
    Private license As System.ComponentModel.License = Nothing

    ''' <summary>
    ''' This releases the license taken in the constructor after the page's own disposal. A second
    ''' call does nothing more because the field is cleared.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not (license Is Nothing) Then
            license.Dispose()
            license = Nothing
        End If
    End Sub
    Private Function ddIs(ByVal strUrl As String, ByVal strDom1 As String, ByVal strDom2 As String) As Object
        ' InStr returns a 1-based position, or 0 when the text is absent, so a match anywhere in
        ' the full URL counts.
        If InStr(strUrl.ToString(), EnCr.Decrypt(strDom1)) >= 1 Then
            Return True
        End If
        If InStr(strUrl.ToString(), EnCr.Decrypt(strDom2)) >= 1 Then
            Return True
        End If
        Return False
    End Function

    Sub New()
        ' LicenseManager.Validate throws when no valid license is found, so construction fails
        ' instead of giving an unlicensed instance.
        license = System.ComponentModel.LicenseManager.Validate(GetType(AdminOleDb), Me)
    End Sub
    Private Function ConnStr(ByVal strLocal As String, ByVal strRemote As String) As Object

        ' A URL that matched either value selects the local string, and any other URL gets the
        ' remote one.
        Select Case ddMd5
            Case True
                Return strLocal.ToString
            Case Else
                Return strRemote.ToString
        End Select
    End Function
    Private Function GetBasData(ByVal Sql As String, ByVal lConnStr As String) As DataView
        Dim strSql As String = "SELECT * FROM basics WHERE b_menu = ?"

        conAOleDb = New OleDb.OleDbConnection(lConnStr)
        daAom = New OleDb.OleDbDataAdapter(strSql, conAOleDb)
        ' Appending "" turns Nothing into an empty string, so the positional parameter always has
        ' a value.
        daAom.SelectCommand.Parameters.Add(New OleDb.OleDbParameter("b_menu", Sql & ""))
        dsAOleDb = New DataSet
        ' The row count is not used, and an empty result still yields an empty view.
        Dim i = daAom.Fill(dsAOleDb, "Basics")

        Return dsAOleDb.Tables("Basics").DefaultView

    End Function
    Private Function GetMData(ByVal strConn As String, ByVal strSql As String) As OleDb.OleDbDataReader
        conAOleDb = New OleDb.OleDbConnection(strConn)
        cmdOl = New OleDb.OleDbCommand(strSql, conAOleDb)
        cmdOl.CommandType = CommandType.Text
        conAOleDb.Open()
        ' CloseConnection ties the connection to the reader, so the caller must close the reader
        ' or the connection stays open.
        reAoleDb = cmdOl.ExecuteReader(CommandBehavior.CloseConnection)

        Return reAoleDb
    End Function

    ''' <summary>
    ''' A null or empty name returns False without opening a connection. The connection is closed
    ''' even when the schema query throws.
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
                    ' A bracketed name such as "[Menu]" is accepted too. The comparison ignores
                    ' case and covers the whole name, so a partial name never matches.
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

    Public Function GetNodes(ByVal M_strConn As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer) As MELDENORNodes
        Return GetTreeNodes(M_strConn, strMID, MenuName, CellBGColor, M_Anchor)
    End Function
    Private Function GetTreeNodes(ByVal ddConnectionString As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer)
        Dim Treeview As New MELDENORTreeMenu
        Dim ddImage As String
        Dim utmNode As MELDENORNode
        Dim ddDefaultImage As String = "sys/t.gif"
        Dim ddStandardImage As String = "sys/to.gif"
        Dim ltr As OleDb.OleDbDataReader
        Dim strMSQL As String

        ddImage = ddStandardImage
        ' Table names cannot be bound as OLE DB parameters, so MenuName must match a real table in
        ' the schema before it is concatenated into the query below.
        If Not IsMenuTable(ddConnectionString, MenuName) Then
            Throw New ArgumentException("Unknown menu table.", "MenuName")
        End If
        ' Rows are grouped by parent, then ordered by m_sort and m_text within each group.
        strMSQL = "SELECT * FROM " & MenuName & " ORDER BY m_parent, m_sort, m_text"

        ltr = GetData(ddConnectionString, strMSQL)
        While ltr.Read()
            utmNode = New MELDENORNode

            ' Rows with parent "0" become top-level nodes, and every other row attaches under the
            ' node whose key equals its m_parent.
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
            If IsDBNull(ltr.Item("m_image")) Then
                utmNode.Image = ddDefaultImage
            Else
                ' A non-null but empty image also falls back to the default, because VB treats ""
                ' as equal to Nothing here.
                If ltr.Item("m_image") = Nothing Then
                    utmNode.Image = ddDefaultImage
                Else
                    utmNode.Image = ltr.Item("m_image")
                End If
            End If
            If (IsDBNull(ltr.Item("m_overimage"))) Then
                utmNode.OverImage = Nothing
            Else
                If ltr.Item("m_overimage") <> Nothing Then
                    utmNode.OverImage = ltr.Item("m_overimage")
                Else
                    utmNode.OverImage = Nothing
                End If
            End If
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

            ' A null m_ts or m_rh becomes 0.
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

            utmNode.AltBgColor = CellBGColor
            ' Anchor modes are 1 for the row key, 2 for the caller id, 3 for m_lfd, and 4 for
            ' "utm_" plus the caller id. Any other value leaves LinkAnchor unset.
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
                .Node = utmNode
            End With
            utmNode = Nothing
        End While

        ltr.Close()
        ltr = Nothing
        Treeview.Dispose()
        Return Treeview.Nodes
    End Function
End Class
