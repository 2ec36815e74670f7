Imports Xheo.Licensing

Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

    ' Settings that MELDENORTreeMenu.ItemLink.vb and MELDENORTreeMenu.NodeImages.vb read under their own names; JoinSettings gives them the main file's values.
    Private UseIID, QuerySSin, UseOverImage, UseImage, expandIcons, showFolders, fullRollover, enableTree As Boolean
    Private TargetPage, NetscapeClass, SelectedClass, impath As String
    Private CStyle As UTMTStyle
    Private imgWidth, ImgHeight, lineHeight As Integer

    ' MELDENORTreeMenu.ItemLink.vb reads the request of the page being drawn.
    Private ReadOnly Property Request() As HttpRequest
        Get
            Return HttpContext.Current.Request
        End Get
    End Property

    ' Gives every partial file the settings, request and nodes of the main file under the names it reads them.
    Private Sub JoinSettings()
        _WebsiteRequestFrontPage = _WebsiteRequest.Path
        TargetPage = _WebsiteRequestFrontPage
        linkPage = _WebsiteRequestFrontPage
        currentRequest = _WebsiteRequest
        m_txtLocalMinFileDir = _ImageFileBasePath
        impath = _ImageFileBasePath
        imagesPath = _ImageFileBasePath
        m_MELDENORTreeMenuCallLetter = _MenuID
        clientPrefix = _MenuID
        m_lTreeStyle = _TMStyle
        CStyle = _TMStyle
        m_lTreeLineStyle = _TMLStyle
        lineStyle = _TMLStyle
        m_iHorzPadding = _TreeSpace
        m_iVertPadding = _CellPadding
        m_iIconGap = _ImageWidth
        m_strImageAlign = _Align
        imageAlign = _Align
        m_strControlTemplate = _TableBgColorStyle
        layoutStyle = _TableBgColorStyle
        m_UseImages = _ShowImages
        UseOverImage = _ShowImages
        transparentImages = _ShowImages
        imgWidth = _ImageWidth
        ImgHeight = _ImageHeight
        lineHeight = _RowHeight
        expandIcons = _PlusMinus
        QuerySSin = _FrameSet
        m_bExpandingMenu = _IE_DHTMLMenu
        fullRollover = _IE_DHTMLMenu
        UseImage = _IE_DHTMLMenu
        m_HighlightOn = _QueryOption1
        m_bCreateLinksWithKeys = _HyperLink
        m_strGlobalTitle = ToolTip
        NetscapeClass = _BrowserType
        SelectedClass = _ActiveStyle
        enableTree = Not _DesignMode
        m_objNodes = _Nodes
        m_strQueryString = _QueryString
        m_strParamName = "s" & _MenuID
    End Sub

    ' A trial licence shows its notice above the menu.
    Private Sub GetLicenseInfo()
        If CType(_licence, ExtendedLicense).IsTrial Then
            _output.Write(New C_Activation().SetLicData())
        End If
    End Sub

    ' Writes the table of the visible nodes. The expand state comes from the query of the node links: every
    ' key under s<MenuID> opens its node and the nodes above it, and the last key is the selected node.
    Private Sub DrawMenu()
        JoinSettings()
        Dim nd, up As MELDENORNode
        Dim keys As String() = Split(_WebsiteRequest.QueryString(m_strParamName) & "", ",")
        Dim strSel As String = keys(UBound(keys))
        Dim strCurrent As String = ""
        For Each nd In m_objNodes
            nd.Expanded = _AutoExpand And nd.Children > 0
            nd.Selected = (nd.Key = strSel)
        Next
        For Each nd In m_objNodes
            If Array.IndexOf(keys, nd.Key) >= 0 Then
                strCurrent = strCurrent & "," & nd.Key
                up = nd
                Do While Not up Is Nothing
                    up.Expanded = True
                    up = up.Parent
                Loop
            End If
        Next
        If Len(_CSSFile) > 0 Then _output.Write("<LINK REL=""stylesheet"" HREF=""" & _CSSFile & """>")
        _output.Write("<TABLE" & _Align & IIf(Len(_TableWidth) > 0, " WIDTH=""" & _TableWidth & """", "") & _TableHightStyle & " CELLSPACING=""" & _CellSpacing & """ CELLPADDING=""" & _CellPadding & """ BORDER=""0""" & IIf(Len(_TableBgColor) > 0, " BGCOLOR=""" & _TableBgColor & """", "") & IIf(Len(_CssClass) > 0, " CLASS=""" & _CssClass & """", "") & ">")
        For Each nd In m_objNodes
            If IsShown(nd) Then _output.Write(NodeRow(nd, strCurrent, strSel))
        Next
        _output.Write("</TABLE>")
    End Sub

    ' A node shows when every node above it is open (all are with AllNodesVisible or AutoExpand) and, once
    ' SetMember gave a member, neither it nor a node above it belongs to another member.
    Private Function IsShown(ByVal nd As MELDENORNode) As Boolean
        Dim strMember As String = ""
        If Not _mySession Is Nothing Then strMember = _mySession(_MenuID & "_member") & ""
        Dim up As MELDENORNode = nd
        Do While Not up Is Nothing
            If strMember <> "" And up.Member <> "" And up.Member <> strMember Then Return False
            If Not up Is nd And Not up.Expanded And Not (_AllNodesVisible Or _AutoExpand) Then Return False
            up = up.Parent
        Loop
        Return True
    End Function

    ' One row: the indent, the node's link with the query BuildSearch builds for a click on it, its images and text.
    Private Function NodeRow(ByVal nd As MELDENORNode, ByVal strCurrent As String, ByVal strSel As String) As String
        Dim sLink As String = "", sImg As String = "", sText As String = "", sIndent As String
        Dim sTarget As String = nd.Target
        Dim sBg As String = nd.BgColor
        Dim bOpen As Boolean
        ' BuildSearch writes the state its node has into the query, so it gets the state a click asks for.
        m_objRootNode = nd
        nd.Expanded = Not nd.Expanded
        BuildSearch(strCurrent, _ContentFrame, _CssClass)
        nd.Expanded = Not nd.Expanded
        If m_strSearch = "" Then m_strSearch = "?"
        nd.ImageWidth = _ImageWidth
        nd.ImageHeight = _ImageHeight
        nd.NodeLevel = nd.NodeDepth * _TreeSpace
        nd.NodeHeight = IIf(nd.RowHeight > 0, nd.RowHeight, _RowHeight)
        sIndent = GetImgHTML(nd)
        If nd.Children > 0 Then ExpandLink(nd, 0, m_lTreeLineStyle, sLink, m_UseImages, False, "", "", "", "", "", "")
        If sLink = "" And Len(nd.URL) > 0 Then
            If Len(sTarget) = 0 Then sTarget = _ContentFrame
            DoMenuItemTxt(nd, 1, m_lTreeLineStyle, sLink, bOpen, False, "", IIf(Len(sTarget) > 0, " TARGET=""" & sTarget & """", ""), "", "", "", "", "", strSel)
        End If
        AppendNodeImages(nd, sImg, "", strSel)
        AppendNodeText(nd, sText, False, False, "", "", "", strSel)
        If sLink <> "" Then sText = sText & "</A>"
        If sLink.StartsWith("<SPAN") Then sText = sText & "</SPAN>"
        If nd.Expanded And Len(nd.BgColorExpand) > 0 Then sBg = nd.BgColorExpand
        If Len(sBg) = 0 Then sBg = nd.AltBgColor
        Return "<TR><TD NOWRAP" & IIf(nd.NodeHeight > 0, " HEIGHT=""" & nd.NodeHeight & """", "") & IIf(Len(sBg) > 0, " BGCOLOR=""" & sBg & """", "") & IIf(Len(nd.CSSTd) > 0, " CLASS=""" & nd.CSSTd & """", "") & IIf(Len(nd.ToolTipText) > 0, " TITLE=""" & nd.ToolTipText & """", "") & ">" & sIndent & sLink & sImg & sText & "</TD></TR>"
    End Function

    ' The custom style's pieces for BuildNodeCell: the node's anchor, its image cell, its text cell and the row.
    Private Sub PrepareCustomCellBeginString(ByRef eNode As MELDENORNode, ByVal iCol As Integer, ByVal iRow As Integer, ByRef sBeginString As String, ByRef bExpanded As Boolean, ByRef bSelected As Boolean, ByRef sTitle As String, ByRef sTargetString As String, ByRef sAlt As String, ByRef sKeyQuery As String, ByRef sName As String, ByRef sLinkAnchor As String)
        bExpanded = eNode.Expanded
        bSelected = eNode.Selected
        sBeginString = "<A" & sName & " HREF=""" & m_MELDENORTreeMenuCallLetterURL & sKeyQuery & sLinkAnchor & """" & sTargetString & sTitle & ">"
    End Sub

    Private Sub FillCustomCell(ByRef eNode As MELDENORNode, ByVal iCol As Integer, ByVal iRow As Integer, ByRef sCustomCell As String, ByRef bExpanded As Boolean, ByRef bSelected As Boolean, ByRef sTitle As String, ByRef sTargetString As String, ByRef sAlt As String, ByRef sKeyQuery As String, ByRef sName As String, ByRef sLinkAnchor As String, ByRef sClosingString As String, ByRef sOutput As String)
        Dim sBegin As String = ""
        PrepareCustomCellBeginString(eNode, iCol, iRow, sBegin, bExpanded, bSelected, sTitle, sTargetString, sAlt, sKeyQuery, sName, sLinkAnchor)
        sClosingString = "</A>"
        sCustomCell = "<TD>" & sBegin & "<IMG SRC=""" & m_txtLocalMinFileDir & IIf(bExpanded And Len(eNode.ExpandedImage) > 0, eNode.ExpandedImage, eNode.Image) & """" & sAlt & m_strImageAlign & " BORDER=""0"">" & sClosingString & "</TD>"
        sOutput = sOutput & sCustomCell
    End Sub

    Private Sub FillTextCell(ByRef eNode As MELDENORNode, ByRef sTextCell As String, ByRef sAlt As String, ByRef sOutput As String)
        sTextCell = "<TD CLASS=""" & eNode.CSSText & """>" & eNode.Text & "</TD>"
        sOutput = sOutput & sTextCell
    End Sub

    Private Sub FillCellString(ByRef eNode As MELDENORNode, ByRef sCellString As String, ByRef bSelected As Boolean, ByRef bExpanded As Boolean, ByRef sTitle As String, ByRef sTargetString As String, ByRef sAlt As String, ByRef sOutput As String)
        sCellString = "<TR BGCOLOR=""" & IIf(bExpanded, eNode.BgColorExpand, eNode.BgColor) & """" & IIf(bSelected, " CLASS=""" & SelectedClass & """", "") & ">"
        sOutput = sCellString & sOutput & "</TR>"
    End Sub

End Class
