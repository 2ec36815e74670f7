Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports CalveTra
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Windows.Forms
Imports Xheo.Licensing

Partial Public Class MELDENORTreeMenu : Inherits System.Web.UI.WebControls.WebControl

    Dim p_treeStyle As UTMTStyle
    Dim p_lineStyle As UTMTLineStyle
    Dim p_uniqueKey As String
    Dim p_collapsabelTrees As Boolean
    Dim p_isPopUp As Boolean
    Dim p_autoSelect As Boolean
    Dim p_iconWidth As Integer
    Dim p_MenuAtLevel As Boolean
    Dim p_toolTip As String
    Dim p_selectedKey As String

    REM /// create line browse

    Private Sub createLine(ByRef e As MELDENORNode, ByRef spacerHtml As String, ByRef expandLink As String, _
    ByRef imagesHtml As String, ByRef textHtml As String, ByRef textCloseTags As String, ByRef textOpenTag As String, ByRef textAttributes As String)

        ' Builds the shared attribute fragments for one entry, then hands them to the line and
        ' call builders. wasClosed and NeedAddClose are passed by reference from the line builders
        ' into closeText, so those calls must keep their order.
        Dim wasClosed As Boolean
        Dim NeedAddClose As Boolean
        Dim altText As String
        Dim queryText As String
        Dim linkHref As String
        Dim nameText As String
        Dim targetText As String
        Dim titleText As String

        ' linkHref is assigned only with _Link and a non-empty LinkAnchor. Otherwise it
        ' reaches the builders unassigned.
        If _Link Then

            nameText = " NAME=""" & p_uniqueKey & e.Key & """ "

            If Len(e.LinkAnchor) <> 0 Then
                If e.LinkAnchor = "utm_" & p_uniqueKey Then
                    linkHref = "#utm_" & p_uniqueKey
                Else
                    ' These checks run in order and later ones overwrite earlier ones. For an
                    ' entry with children, no URL and an ExtendURL, the anchor set first is
                    ' cleared to "".
                    If Len(e.URL) = 0 And e.Children > 0 And Not p_isPopUp Then
                        linkHref = "#" & p_uniqueKey & e.LinkAnchor
                    End If
                    If Len(e.URL) > 0 And e.Children = 0 And Not p_isPopUp Then
                        linkHref = ""
                    End If
                    If Len(e.ExtendURL) > 0 And e.Children > 0 And Len(e.URL) = 0 And Not p_isPopUp Then
                        linkHref = ""
                    End If

                    ' Popup menus point parents at the "expcss" anchor with _DHTML.
                    ' With p_MenuAtLevel, leaves get no href.
                    If p_isPopUp Then
                        If _DHTML Then
                            If e.Children > 0 Then
                                If Len(e.ExtendURL) <> 0 Then
                                    If p_uniqueKey <> e.LinkAnchor Then
                                        linkHref = "#" & p_uniqueKey & e.LinkAnchor & "expcss"
                                    Else
                                        linkHref = "#" & p_uniqueKey & e.LinkAnchor & "expcss"
                                    End If
                                Else
                                    linkHref = "#" & p_uniqueKey & e.LinkAnchor & "expcss"
                                End If
                            ElseIf p_MenuAtLevel Then
                                linkHref = ""
                            ElseIf e.Key = e.LinkAnchor Then
                                linkHref = "#" & p_uniqueKey & e.LinkAnchor
                            Else
                                linkHref = "#" & p_uniqueKey & e.LinkAnchor & "expcss"
                            End If
                        ElseIf Not p_MenuAtLevel Then
                            linkHref = "#" & p_uniqueKey & e.LinkAnchor
                        ElseIf e.Children > 0 Then
                            linkHref = "#" & p_uniqueKey & e.LinkAnchor
                        Else
                            linkHref = ""
                        End If
                    End If
                End If
            End If

        End If

        ' With no mQuery, this parameter starts the query string; otherwise it is
        ' appended to one. For example, key "m1" and e.Key "5" give "?sm1=5" or "&sm1=5".
        If Len(mQuery) = 0 Then
            queryText = "?s" & p_uniqueKey & "=" & e.Key
        Else
            queryText = "&s" & p_uniqueKey & "=" & e.Key
        End If

        If Len(e.Target) = 0 Then
            targetText = ""
        Else
            targetText = " TARGET=""" & e.Target & """ "
        End If

        If Len(p_toolTip) = 0 Then
            altText = ""
        Else
            altText = " ALT=""" & p_toolTip & """ "
        End If

        If Len(p_toolTip) <> 0 Then
            titleText = " TITLE=""" & p_toolTip & """ "
        Else
            titleText = ""
        End If

        If _DHTML Then

            If _Hilight Then
                If e.ExtraLevels = 0 Then
                    ' The first argument is 0 for root entries and 1 for nested ones. For example,
                    ' key "m1", level 0 and key "5" give m1KD(0,'0','5');. This script text is
                    ' appended to titleText, so it travels with the title attribute.
                    titleText = titleText & " onMouseOver=""" & p_uniqueKey & "KD(0,'" & CStr(e.ExtraLevels) & "','" & e.Key & "');"" "
                Else
                    titleText = titleText & " onMouseOver=""" & p_uniqueKey & "KD(1,'" & CStr(e.ExtraLevels) & "','" & e.Key & "');"" "
                End If
            End If

            If p_treeStyle = UTMTStyle.Tree Then
                ' The spacer is appended to spacerHtml before any line builder runs.
                go_Line(e, spacerHtml, 0)
                createImagesAndOpenTag(e, 0, 0, imagesHtml, wasClosed, NeedAddClose, titleText, targetText, altText, queryText, nameText, linkHref, textOpenTag, textAttributes)
                createText(e, textHtml, altText, textAttributes)
                closeText(e, textCloseTags, NeedAddClose, wasClosed, titleText, targetText, altText, textAttributes)
            End If

        Else

            If p_treeStyle = UTMTStyle.Tree Then
                go_Line(e, spacerHtml, 0)
                ' The expand link is built only without _DHTML, and before the images and
                ' the opening tag.
                createExpandLink(e, 0, 0, expandLink, wasClosed, NeedAddClose, titleText, targetText, altText, queryText, nameText, linkHref)
                createImagesAndOpenTag(e, 0, 0, imagesHtml, wasClosed, NeedAddClose, titleText, targetText, altText, queryText, nameText, linkHref, textOpenTag, textAttributes)
                createText(e, textHtml, altText, textAttributes)
                closeText(e, textCloseTags, NeedAddClose, wasClosed, titleText, targetText, altText, textAttributes)
            End If

        End If

    End Sub

    Private Sub go_rootLine(ByRef e As MELDENORNode, ByRef tString As String)
        go_Line(e, tString, 1)
    End Sub
#Region "browse"
    ''' <summary>
    ''' Appends one transparent spacer image to tString for entry e. A level of 1 marks a root line:
    ''' the width is only the level indent, and the height is only _RowHeight, with no e.Margin
    ''' or e.Rows added. When neither width nor height is positive, nothing is appended.
    ''' </summary>
    Private Sub go_Line(ByRef e As MELDENORNode, ByRef tString As String, ByRef level As Integer)

        Dim cellWidth As Integer
        Dim cellHeight As Integer
        Dim newWidth As Integer
        Dim i As Integer
        Dim imgAlign As String

        ' Adds _TreeSpace once per level, skipping the first level unless the line style is
        ' Indented. For example, with Level 3 and _TreeSpace 10, this gives 20, or 30 when
        ' Indented. Level 0 gives 0.
        For i = 1 To e.ExtraLevels
            If i = 1 Then
                If p_lineStyle = UTMTLineStyle.Indented Then
                    cellWidth = cellWidth + _TreeSpace
                End If
            Else
                cellWidth = cellWidth + _TreeSpace
            End If
        Next

        ' An _AlignMarker ending in "#bt" or "#bm" takes _TbAlign in place of middle
        ' alignment. This alignment is used only for entries whose text holds "~img".
        If Right(_AlignMarker, 3) <> "#bt" And Right(_AlignMarker, 3) <> "#bm" Then
            imgAlign = " ALIGN=""middle"""
        Else
            imgAlign = _TbAlign
        End If

        If level = 1 Then
            newWidth = cellWidth
            cellHeight = _RowHeight
        Else
            newWidth = cellWidth + e.Margin
            cellHeight = _RowHeight + e.Rows
        End If

        ' A negative e.Margin can push the width below zero, so it is clamped here.
        If newWidth < 0 Then
            cellWidth = 0
        Else
            cellWidth = newWidth
        End If

        ' With _DHTML and _Hilight, these two steps replace the computed indent entirely.
        ' The result is 0 for "#bt" and "#bm" markers, or the raw e.Margin otherwise.
        If _DHTML And _Hilight And (Right(_AlignMarker, 3) = "#bm" Or Right(_AlignMarker, 3) = "#bt") Then
            cellWidth = 0
        End If
        If _DHTML And _Hilight And Not (Right(_AlignMarker, 3) = "#bm" Or Right(_AlignMarker, 3) = "#bt") Then
            cellWidth = e.Margin
        End If

        If cellHeight < 0 Then
            cellHeight = 0
        End If

        If cellWidth > 0 Then
            ' Entries without an image get p_iconWidth added so their text lines up with entries
            ' that have an icon. autoSelect adds one more pixel. For example, width 20 with
            ' p_iconWidth 16 and autoSelect gives 37.
            If _ShowImages Then
                If e.Image Is Nothing Then
                    If p_autoSelect Then
                        tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                            " WIDTH=""" & CStr(cellWidth + p_iconWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                    Else
                        tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                            " WIDTH=""" & CStr(cellWidth + p_iconWidth) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                    End If
                ElseIf InStr(e.Text, "~img") < 1 Then
                    tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                        " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                Else
                    tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & imgAlign & _
                        " WIDTH=""" & CStr(cellWidth) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                End If
            ElseIf InStr(e.Text, "~img") < 1 Then
                tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                    " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
            Else
                tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & imgAlign & _
                    " WIDTH=""" & CStr(cellWidth) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
            End If
        Else
            If _ShowImages Then
                If e.Image Is Nothing Then
                    If p_autoSelect Then
                        If cellHeight > 0 Then
                            tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                                " WIDTH=""" & CStr(cellWidth + p_iconWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                        Else
                            tString = tString & ""
                        End If
                    Else
                        If cellHeight > 0 Then
                            tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                                " WIDTH=""" & CStr(cellWidth + p_iconWidth) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                        Else
                            tString = tString & ""
                        End If
                    End If
                ElseIf InStr(e.Text, "~img") < 1 Then
                    If cellHeight > 0 Then
                        tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                            " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                    Else
                        tString = tString & ""
                    End If
                Else
                    ' With no positive width, "~img" entries size the spacer by e.Rows alone
                    ' rather than cellHeight, and are skipped when e.Rows is not positive.
                    If e.Rows > 0 Then
                        tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & imgAlign & _
                            " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(e.Rows) & """ BORDER=""0"">"
                    Else
                        tString = tString & ""
                    End If
                End If
            ElseIf InStr(e.Text, "~img") < 1 Then
                If cellHeight > 0 Then
                    tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                        " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
                Else
                    tString = tString & ""
                End If
            Else
                If e.Rows > 0 Then
                    tString = tString & "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & imgAlign & _
                        " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(e.Rows) & """ BORDER=""0"">"
                Else
                    tString = tString & ""
                End If
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns the spacer image for e's margin, or "n" when the width is not positive. Callers must
    ''' test for "n" rather than for an empty string.
    ''' </summary>
    Private Function getCell(ByRef e As MELDENORNode) As String

        Dim cellWidth As Integer
        Dim cellHeight As Integer

        cellWidth = e.Margin
        If cellWidth < 0 Then
            cellWidth = 0
        End If
        If _DHTML And _Hilight Then
            cellWidth = e.Margin
        End If

        ' For example, Rows 4 and _RowHeight 2 give a height of 6. The height is clamped at
        ' 0.
        cellHeight = e.Rows + _RowHeight
        If cellHeight < 0 Then
            cellHeight = 0
        End If

        If cellWidth > 0 Then
            ' The extra pixel is added only when _RowHeight is positive.
            If _RowHeight > 0 Then
                Return "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                    " WIDTH=""" & CStr(cellWidth + 1) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
            Else
                Return "<IMG SRC=""" & _WebImages & "sys/sp.gif"" " & _TbAlign & _
                    " WIDTH=""" & CStr(cellWidth) & """ HEIGHT=""" & CStr(cellHeight) & """ BORDER=""0"">"
            End If
        End If

        Return "n"

    End Function

    ''' <summary>
    ''' For a menu whose branches the server opens, starts e's line with the link that opens or closes
    ''' e; MNode writes it for nodes with children only. NeedAddClose asks createImagesAndOpenTag to close it.
    ''' </summary>
    Private Sub createExpandLink(ByRef e As MELDENORNode, ByRef lLevel As Integer, ByRef lNr As Integer, ByRef expandLink As String, ByRef wasClosed As Boolean, ByRef NeedAddClose As Boolean, _
    ByRef titleText As String, ByRef targetText As String, ByRef altText As String, ByRef queryText As String, ByRef nameText As String, ByRef linkHref As String)
        MNode(e, lLevel, p_lineStyle, expandLink, wasClosed, False, nameText & titleText, "", "", queryText, "", linkHref)
        NeedAddClose = Len(expandLink) > 0
    End Sub

    ''' <summary>
    ''' Writes e's images into imagesHtml, closing the link createExpandLink opened, and the tag that opens
    ''' e's text into textOpenTag. NeedAddClose and wasClosed then tell closeText whether that
    ''' text needs a closing A and a closing SPAN.
    ''' </summary>
    Private Sub createImagesAndOpenTag(ByRef e As MELDENORNode, ByRef lLevel As Integer, ByRef lNr As Integer, ByRef imagesHtml As String, ByRef wasClosed As Boolean, ByRef NeedAddClose As Boolean, _
    ByRef titleText As String, ByRef targetText As String, ByRef altText As String, ByRef queryText As String, ByRef nameText As String, ByRef linkHref As String, ByRef textOpenTag As String, ByRef textAttributes As String)
        Dim sOut As String = ""
        BuildNodeImage(e, imagesHtml, altText, p_selectedKey)
        If NeedAddClose Then imagesHtml = imagesHtml & "</A>"
        RenderNode(e, e.ExtraLevels, p_lineStyle, textOpenTag, NeedAddClose, wasClosed, targetText & titleText, "", sOut, queryText, nameText, linkHref, textAttributes, p_selectedKey)
        NeedAddClose = InStr(textOpenTag, "<A ") >= 1
        wasClosed = InStr(textOpenTag, "<SPAN") >= 1
    End Sub

    'writes e's text, with the pictures it names, into textHtml
    Private Sub createText(ByRef e As MELDENORNode, ByRef textHtml As String, ByRef altText As String, ByRef textAttributes As String)
        RenderNodeImage(e, textHtml, False, False, "", textAttributes, altText, p_selectedKey)
    End Sub

    'closes the tags createImagesAndOpenTag opened around e's text
    Private Sub closeText(ByRef e As MELDENORNode, ByRef textCloseTags As String, ByRef NeedAddClose As Boolean, ByRef wasClosed As Boolean, _
    ByRef titleText As String, ByRef targetText As String, ByRef altText As String, ByRef textAttributes As String)
        If NeedAddClose Then textCloseTags = textCloseTags & "</A>"
        If wasClosed Then textCloseTags = textCloseTags & "</SPAN>"
    End Sub

End Class
