' Builds the HTML fragments for one tree-menu node. BuildNodeCell derives the link name, anchor,
' query string, target, alt and title attributes from the node and the control's settings. Then,
' for the custom tree style only, it appends an indent spacer and passes those strings to the fill
' routines in a fixed order. AppendSpacer turns the node's depth and the padding fields into a
' transparent spacer image whose size depends on the image, template and highlight settings. All
' results travel through ByRef strings, which are appended to or overwritten rather than returned.
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Drawing.Design
Imports System.Web.UI
Imports System.Drawing

Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

#Region "Variables"
    ''' <summary>
    ''' Folder prefix joined directly before "sys/sp.gif" in every spacer image, so any trailing
    ''' separator must already be part of it.
    ''' </summary>
    Private m_txtLocalMinFileDir As String
    Private m_bCreateLinksWithKeys As Boolean
    Private m_lTreeStyle As MELDENORTreeMenu.UTMTStyle
    Private m_lTreeLineStyle As MELDENORTreeMenu.UTMTLineStyle
    ''' <summary>
    ''' Only its emptiness is read here: when it is empty the node query starts with "?", otherwise
    ''' with "&amp;" so it extends an existing query.
    ''' </summary>
    Private m_MELDENORTreeMenuCallLetterURL As String
    ''' <summary>
    ''' Call letter prefixed to NAME values, anchors, the query key and the highlight handler name.
    ''' </summary>
    Private m_MELDENORTreeMenuCallLetter As String
    ''' <summary>
    ''' Horizontal indent added per depth level in AppendSpacer.
    ''' </summary>
    Private m_iHorzPadding As Integer
    Private m_iVertPadding As Integer
    Private m_bExpandingMenu As Boolean
    Private m_bUseVertDot As Boolean
    Private m_strImageAlign As String
    Private m_bCreateLinkAnchors As Boolean
    Private m_bAddSpacerPixel As Boolean
    Private m_UseImages As Boolean
    Private m_iIconGap As Integer
    ''' <summary>
    ''' Only its last three characters matter here: "#bt" or "#bm" switch spacer alignment to
    ''' m_strImageAlign and change the highlight width.
    ''' </summary>
    Private m_strControlTemplate As String
    Private m_bAnchorParentsOnly As Boolean
    ''' <summary>
    ''' When non-empty, it becomes both the ALT and the TITLE attribute for every node.
    ''' </summary>
    Private m_strGlobalTitle As String
    ''' <summary>
    ''' Read only together with m_bExpandingMenu: it then adds a mouse-over handler to the title
    ''' string and overrides the spacer width.
    ''' </summary>
    Private m_HighlightOn As Boolean
#End Region

#Region "Subs"
    ''' <summary>
    ''' Fills the ByRef output strings for eNode. sName and sLinkAnchor stay unset unless
    ''' m_bCreateLinksWithKeys is on, and sLinkAnchor can stay unset even then when no rule below
    ''' matches. bExpanded and bSelected start False and are handed ByRef to the fill routines.
    ''' </summary>
    Private Sub BuildNodeCell(ByRef eNode As MELDENORNode, ByRef sSpacer As String, ByRef sBeginString As String, ByRef sCustomCell As String, ByRef sTextCell As String, ByRef sCellString As String, ByRef sClosingString As String, ByRef sOutput As String)
        Dim bExpanded As Boolean
        Dim bSelected As Boolean
        Dim sAlt As String
        Dim sKeyQuery As String
        Dim sTargetString As String
        Dim sTitle As String
        Dim sName As String
        Dim sLinkAnchor As String

        If m_bCreateLinksWithKeys Then
            ' Example: call letter "A" and key "7" give NAME="A7", the same form the "#" anchors
            ' below point at for a node whose LinkAnchor is "7".
            sName = " NAME=""" & m_MELDENORTreeMenuCallLetter & eNode.Key & """ "
            If Len(eNode.LinkAnchor) <> 0 Then
                ' The reserved anchor "utm_" plus the call letter maps straight to "#utm_" plus
                ' the call letter, bypassing every other rule.
                If eNode.LinkAnchor = "utm_" & m_MELDENORTreeMenuCallLetter Then
                    sLinkAnchor = "#utm_" & m_MELDENORTreeMenuCallLetter
                Else
                    ' Without m_bCreateLinkAnchors the three checks run in order, and a later
                    ' match overwrites an earlier one. A parent with no URL gets its anchor, a
                    ' leaf with a URL gets none, and a parent with an ExtendURL but no URL is
                    ' reset to none. Other nodes leave sLinkAnchor unset.
                    If Len(eNode.URL) = 0 And eNode.Children > 0 And m_bCreateLinkAnchors = False Then
                        sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor
                    End If
                    If Len(eNode.URL) > 0 And eNode.Children = 0 And Not m_bCreateLinkAnchors Then
                        sLinkAnchor = ""
                    End If
                    If Len(eNode.ExtendURL) > 0 And eNode.Children > 0 And Len(eNode.URL) = 0 And Not m_bCreateLinkAnchors Then
                        sLinkAnchor = ""
                    End If
                    If m_bCreateLinkAnchors Then
                        ' In an expanding menu every parent gets the "expcss" form whatever its
                        ' ExtendURL. A leaf gets no anchor when only parents are anchored, its
                        ' plain anchor when its key equals its LinkAnchor, and otherwise the
                        ' "expcss" form.
                        If m_bExpandingMenu Then
                            If eNode.Children > 0 Then
                                If Len(eNode.ExtendURL) = 0 Then
                                    sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor & "expcss"
                                Else
                                    If m_MELDENORTreeMenuCallLetter = eNode.LinkAnchor Then
                                        sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor & "expcss"
                                    Else
                                        sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor & "expcss"
                                    End If
                                End If
                            Else
                                If m_bAnchorParentsOnly Then
                                    sLinkAnchor = ""
                                Else
                                    If eNode.Key = eNode.LinkAnchor Then
                                        sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor
                                    Else
                                        sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor & "expcss"
                                    End If
                                End If
                            End If
                        Else
                            ' Without expansion every node is anchored, unless
                            ' m_bAnchorParentsOnly is set, in which case only nodes with children
                            ' are.
                            If Not m_bAnchorParentsOnly Then
                                sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor
                            ElseIf eNode.Children > 0 Then
                                sLinkAnchor = "#" & m_MELDENORTreeMenuCallLetter & eNode.LinkAnchor
                            Else
                                sLinkAnchor = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Example: call letter "A" and key "7" yield "?sA=7" when the URL field is empty and
        ' "&sA=7" when it is not.
        If Len(m_MELDENORTreeMenuCallLetterURL) = 0 Then
            sKeyQuery = "?s" & m_MELDENORTreeMenuCallLetter & "=" & eNode.Key
        Else
            sKeyQuery = "&s" & m_MELDENORTreeMenuCallLetter & "=" & eNode.Key
        End If
        If Len(eNode.Target) = 0 Then
            sTargetString = ""
        Else
            sTargetString = " TARGET=""" & eNode.Target & """ "
        End If
        If Len(m_strGlobalTitle) = 0 Then
            sAlt = ""
        Else
            sAlt = " ALT=""" & m_strGlobalTitle & """ "
        End If
        ' ALT and TITLE both come from the same global title; the title string may then be
        ' extended below.
        If Len(m_strGlobalTitle) <> 0 Then
            sTitle = " TITLE=""" & m_strGlobalTitle & """ "
        Else
            sTitle = ""
        End If

        If m_bExpandingMenu Then
            ' The handler name is the call letter plus "KD". Its first argument is 0 for a root
            ' node (depth 0) and 1 for any deeper node, followed by the depth and the key as
            ' quoted strings.
            If m_HighlightOn Then
                If eNode.NodeDepth = 0 Then
                    sTitle = sTitle & " onMouseOver=""" & m_MELDENORTreeMenuCallLetter & "KD(0,'" & eNode.NodeDepth & "','" & eNode.Key & "');"" "
                Else
                    sTitle = sTitle & " onMouseOver=""" & m_MELDENORTreeMenuCallLetter & "KD(1,'" & eNode.NodeDepth & "','" & eNode.Key & "');"" "
                End If
            End If
            ' Only the custom tree style produces output; for any other style the ByRef strings
            ' are left as they were. Size mode 0 makes the spacer include the node's image size.
            If m_lTreeStyle = UTMTStyle.gcST_CUSTOM Then
                AppendSpacer(eNode, sSpacer, 0)
                FillCustomCell(eNode, 0, 0, sCustomCell, bExpanded, bSelected, sTitle, sTargetString, sAlt, sKeyQuery, sName, sLinkAnchor, sClosingString, sOutput)
                FillTextCell(eNode, sTextCell, sAlt, sOutput)
                FillCellString(eNode, sCellString, bSelected, bExpanded, sTitle, sTargetString, sAlt, sOutput)
            End If
        Else
            ' This path differs from the expanding one only in preparing the begin string before
            ' the custom cell is filled.
            If m_lTreeStyle = UTMTStyle.gcST_CUSTOM Then
                AppendSpacer(eNode, sSpacer, 0)
                PrepareCustomCellBeginString(eNode, 0, 0, sBeginString, bExpanded, bSelected, sTitle, sTargetString, sAlt, sKeyQuery, sName, sLinkAnchor)
                FillCustomCell(eNode, 0, 0, sCustomCell, bExpanded, bSelected, sTitle, sTargetString, sAlt, sKeyQuery, sName, sLinkAnchor, sClosingString, sOutput)
                FillTextCell(eNode, sTextCell, sAlt, sOutput)
                FillCellString(eNode, sCellString, bSelected, bExpanded, sTitle, sTargetString, sAlt, sOutput)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shorthand for size mode 1, which sizes the spacer by indent and vertical padding alone,
    ''' without the node's image size.
    ''' </summary>
    Private Sub AppendSpacer(ByRef eNode As MELDENORNode, ByRef sSpacer As String)
        AppendSpacer(eNode, sSpacer, 1)
    End Sub

    ''' <summary>
    ''' Appends an indent spacer image for eNode to sSpacer. Nothing in sSpacer is cleared first.
    ''' </summary>
    Private Sub AppendSpacer(ByRef eNode As MELDENORNode, ByRef sSpacer As String, ByRef sizeMode As Integer)
        Dim iWidth As Integer
        Dim iHeight As Integer
        Dim iTmpWidth As Integer
        Dim iLevel As Integer
        Dim sAlign As String

        ' Alignment is "middle" unless the template ends in "#bt" or "#bm", in which case the
        ' configured image alignment is used.
        If Not (Right(m_strControlTemplate, 3) = "#bt") And Not (Right(m_strControlTemplate, 3) = "#bm") Then
            sAlign = " ALIGN=""middle"""
        Else
            sAlign = m_strImageAlign
        End If

        ' Level 1 adds padding only for the period line style. Example: depth 3 with padding 10
        ' gives 20, or 30 with the period style; depth 0 leaves the width at 0.
        For iLevel = 1 To eNode.NodeDepth
            If iLevel = 1 Then
                If m_lTreeLineStyle = UTMTLineStyle.gcST_PERIOD Then
                    iWidth = iWidth + m_iHorzPadding
                End If
            Else
                iWidth = iWidth + m_iHorzPadding
            End If
        Next

        If Not (Right(m_strControlTemplate, 3) = "#bt") And Not (Right(m_strControlTemplate, 3) = "#bm") Then
            sAlign = " ALIGN=""middle"""
        Else
            sAlign = m_strImageAlign
        End If

        ' Example with sizeMode other than 1: width 20, ImageWidth 16, vertical padding 2 and
        ' ImageHeight 16 give a 36 by 18 spacer.
        If sizeMode = 1 Then
            iTmpWidth = iWidth
            iHeight = m_iVertPadding
        Else
            iTmpWidth = iWidth + eNode.ImageWidth
            iHeight = m_iVertPadding + eNode.ImageHeight
        End If
        ' Negative results, which arise only from negative padding or image sizes, are clamped to
        ' 0 for both width and height.
        If iTmpWidth < 0 Then
            iWidth = 0
        Else
            iWidth = iTmpWidth
        End If
        ' With an expanding, highlighted menu the indent computed above is discarded. The width
        ' becomes 0 for "#bm" and "#bt" templates and the node's ImageWidth otherwise.
        If m_bExpandingMenu And m_HighlightOn And (Right(m_strControlTemplate, 3) = "#bm" Or Right(m_strControlTemplate, 3) = "#bt") Then
            iWidth = 0
        End If
        If m_bExpandingMenu And m_HighlightOn And Not (Right(m_strControlTemplate, 3) = "#bm" Or Right(m_strControlTemplate, 3) = "#bt") Then
            iWidth = eNode.ImageWidth
        End If
        If iHeight < 0 Then
            iHeight = 0
        End If

        ' A positive width always emits a spacer. When images are used and the node has none, the
        ' spacer reserves the icon gap plus an optional extra pixel. Text containing "~img" uses
        ' sAlign and the exact width; other text adds one pixel and uses m_strImageAlign.
        If iWidth > 0 Then
            If m_UseImages Then
                If eNode.Image Is Nothing Then
                    If m_bAddSpacerPixel Then
                        sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + m_iIconGap + 1) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                    Else
                        sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + m_iIconGap) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                    End If
                Else
                    If InStr(eNode.Text, "~img") < 1 Then
                        sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + 1) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                    Else
                        sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & sAlign & " WIDTH=""" & iWidth & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                    End If
                End If
            Else
                ' With images off, the node's image is ignored and only the text-based rules
                ' apply.
                If InStr(eNode.Text, "~img") < 1 Then
                    sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + 1) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                Else
                    sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & sAlign & " WIDTH=""" & iWidth & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                End If
            End If
        Else
            ' At zero width a spacer is emitted only when its height is positive, so a zero-height
            ' spacer adds nothing to sSpacer. The width then comes only from the icon gap and the
            ' extra pixel, or from the single added pixel.
            If m_UseImages Then
                If eNode.Image Is Nothing Then
                    If m_bAddSpacerPixel Then
                        If iHeight > 0 Then
                            sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + m_iIconGap + 1) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                        Else
                            sSpacer = sSpacer & ""
                        End If
                    Else
                        If iHeight > 0 Then
                            sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + m_iIconGap) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                        Else
                            sSpacer = sSpacer & ""
                        End If
                    End If
                Else
                    If InStr(eNode.Text, "~img") < 1 Then
                        If iHeight > 0 Then
                            sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + 1) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                        Else
                            sSpacer = sSpacer & ""
                        End If
                    Else
                        ' For "~img" text the height comes from the node's ImageHeight rather than
                        ' the padding, and one pixel is added to the width.
                        If eNode.ImageHeight > 0 Then
                            sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & sAlign & " WIDTH=""" & (iWidth + 1) & """ HEIGHT=""" & eNode.ImageHeight & """ BORDER=""0"">"
                        Else
                            sSpacer = sSpacer & ""
                        End If
                    End If
                End If
            Else
                If InStr(eNode.Text, "~img") < 1 Then
                    If iHeight > 0 Then
                        sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & m_strImageAlign & " WIDTH=""" & (iWidth + 1) & """ HEIGHT=""" & iHeight & """ BORDER=""0"">"
                    Else
                        sSpacer = sSpacer & ""
                    End If
                Else
                    If eNode.ImageHeight > 0 Then
                        sSpacer = sSpacer & "<IMG SRC=""" & m_txtLocalMinFileDir & "sys/sp.gif"" " & sAlign & " WIDTH=""" & (iWidth + 1) & """ HEIGHT=""" & eNode.ImageHeight & """ BORDER=""0"">"
                    Else
                        sSpacer = sSpacer & ""
                    End If
                End If
            End If
        End If
    End Sub
#End Region
End Class
