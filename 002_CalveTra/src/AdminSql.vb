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
    Private Function GetBasicData3(ByVal strSQL As String, ByVal sConnection As String) As DataView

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
        Return GetBasicData3(strSQL, strConn)
    End Function

    Public Function GetData(ByVal strAConn As String, ByVal strASQL As String) As SqlDataReader
        Return GetDataReader(strAConn, strASQL)
    End Function

    Public Function GetNodes(ByVal M_strConn As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer) As MELDENORNodes
        Return GetNodesXMl(M_strConn, strMID, MenuName, CellBGColor, M_Anchor)
    End Function

    'Order of Nodes is determined by:
    '1: m_child is direct Node call
    '2: m_child is xxx_x is direct Memeber call
    '3: m_child is xxx_x is IID Lookup
    '4: m_child is xxx_x is direct append to menu name
    Private Function GetNodesXMl(ByVal M_strConn As String, ByVal strMID As String, ByVal MenuName As String, ByVal CellBGColor As String, ByVal M_Anchor As Integer)

        Dim tmen As New MELDENORTreeMenu

        Dim M_OpenNode, M_CloseImg As String
        M_CloseImg = "sys/t.gif" ' closed tree node image
        M_OpenNode = "sys/to.gif" ' opened tree node image

        Dim strSQL As String
        strSQL = "SELECT * FROM " + MenuName + " ORDER BY m_parent, m_sort, m_text"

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

End Class
