' Turns one tree node into HTML for a web control. RenderNodeImage rewrites root-relative src and
' href values in the node text against the application path and swaps [#file#] tokens for IMG
' tags. It then appends either that text or a node icon to the caller's html buffer. The icon
' depends on whether the node is expanded, selected and has children, and fullScript picks which
' client rollover handlers are wired in. Settings come from the private fields, which must be
' filled before the call, and the method itself writes imageId and, in fullScript mode, clears
' linkAttributes and imageAttributes.
Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' Folder prefix put directly before every image file name in generated SRC attributes; nothing
    ''' is inserted between them, so any separator must be part of this value.
    ''' </summary>
    Private imagePath As String
    Private showLines As Boolean
    Private lineStyle As UTMTLineStyle
    ''' <summary>
    ''' Prefixed to each icon's element ID and to the client script function names (OV, OT, US, UR)
    ''' used by the rollover handlers.
    ''' </summary>
    Private clientPrefix As String
    ''' <summary>
    ''' When set, rollover icons call OV/OT instead of US/UR, and the link and image attribute
    ''' strings are emptied before rendering.
    ''' </summary>
    Private fullScript As Boolean
    Private compactMode As Boolean
    Private defaultImageAlign As String
    Private transparentRows As Boolean
    Private imageId As String
    Private linkAttributes As String
    ''' <summary>
    ''' Extra markup appended inside most node IMG tags; the tag for a selected, collapsed node
    ''' without children leaves it out.
    ''' </summary>
    Private imageAttributes As String
    Private expandOnClick As Boolean
    ''' <summary>
    ''' Must be set before rendering, since its ApplicationPath and Browser values drive URL
    ''' rewriting and alignment.
    ''' </summary>
    Private currentRequest As System.Web.HttpRequest

    ''' <summary>
    ''' html is the running output buffer and only grows by appending. isLink is written only when
    ''' checkLink is True, so otherwise it keeps the caller's value. selectedKey is compared with
    ''' node.Key to pick the selected-node icon.
    ''' </summary>
    Private Sub RenderNodeImage(ByRef node As MELDENORNode, ByRef html As String, ByRef checkLink As Boolean, ByRef isLink As Boolean, ByRef targetFrame As String, ByRef cssClass As String, ByRef styleAttributes As String, ByRef selectedKey As String)
        Dim alignAttribute As String
        Dim nodeText As String = ""
        Dim imageToken As String
        Dim imageFile As String
        Dim tokenStart As Integer
        Dim tokenEnd As Integer
        Dim styleText As String
        Dim tokens As Array
        Dim transparentSuffix As String
        Dim nodeKey As String
        Dim appRoot As String
        Dim index As Integer
        Dim imageAlign As String
        ' A site at the server root gives "/" and a virtual directory such as "/shop" gives
        ' "/shop/", so appRoot always ends in one slash and stands in for the slash it replaces.
        Select Case currentRequest.ApplicationPath = "/"
            Case True
                appRoot = "/"
            Case False
                appRoot = currentRequest.ApplicationPath & "/"
        End Select
        nodeText = node.Text
        ' The test and Replace both ignore case, so SRC="/ is rewritten too. With appRoot "/shop/",
        ' src="/a.gif" becomes src="/shop/a.gif". Quoted and unquoted forms are handled separately.
        If InStr(LCase(nodeText), "src=""/") >= 1 Then
            nodeText = Replace(nodeText, "src=""/", "src=""" & appRoot & "", , , CompareMethod.Text)
        End If
        ' After the quoted rewrite, text like src="/shop/ has a quote between = and /, so this
        ' unquoted pass cannot rewrite it a second time.
        If InStr(LCase(nodeText), "src=/") >= 1 Then
            nodeText = Replace(nodeText, "src=/", "src=" & appRoot & "", , , CompareMethod.Text)
        End If
        If InStr(LCase(nodeText), "href=""/") >= 1 Then
            nodeText = Replace(nodeText, "href=""/", "href=""" & appRoot & "", , , CompareMethod.Text)
        End If
        If InStr(LCase(nodeText), "href=/") >= 1 Then
            nodeText = Replace(nodeText, "href=/", "href=" & appRoot & "", , , CompareMethod.Text)
        End If
        ' The piece count only sets how many passes run: "a[#x.gif#]b" splits into two pieces, so
        ' two passes. Each pass handles the first token still present, and Replace swaps every
        ' identical copy at once, so later passes may find nothing to do.
        tokens = Split(nodeText, "[#")
        For index = 0 To UBound(tokens)
            If InStr(nodeText, "[#") >= 1 Then
                ' Netscape whose version string starts with a character below "5" (compared as
                ' text) gets ALIGN="middle" with no trailing space, later Netscape gets middle
                ' too, and every other browser gets absmiddle.
                If currentRequest.Browser.Browser = "Netscape" Then
                    If Left(currentRequest.Browser.Version, 1) < "5" Then
                        alignAttribute = " ALIGN=""middle"""
                    Else
                        alignAttribute = " ALIGN=""middle"" "
                    End If
                Else
                    alignAttribute = " ALIGN=""absmiddle"" "
                End If
                tokenStart = InStr(1, nodeText, "[#")
                ' The search starts at the token's own start, so each "[#" needs a "#]" after it;
                ' without one there is no token and the text stays as it is.
                tokenEnd = InStr(tokenStart, nodeText, "#]")
                ' The length runs from "[#" through both characters of "#]". For "a[#x.gif(l)#]b",
                ' tokenStart is 2 and tokenEnd 12, giving the 12-character "[#x.gif(l)#]", which
                ' is later reduced to the file name x.gif.
                imageToken = If(tokenEnd = 0, "", Mid(nodeText, tokenStart, tokenEnd - tokenStart + 2))
                imageFile = Replace(imageToken, "[#", "")
                imageFile = Replace(imageFile, "#]", "")
                If Len(imageToken) >= 1 Then
                    ' The (l) and (r) flags override the browser default; if both appear, (r) wins
                    ' because it is tested last.
                    If InStr(imageToken, "(l)") >= 1 Then
                        alignAttribute = " ALIGN=""left"" "
                    End If
                    If InStr(imageToken, "(r)") >= 1 Then
                        alignAttribute = " ALIGN=""right"" "
                    End If
                    imageFile = Replace(imageFile, "(l)", "")
                    imageFile = Replace(imageFile, "(r)", "")
                    ' The whole token, flags included, becomes an IMG tag whose SRC is imagePath
                    ' plus the bare file name.
                    nodeText = Replace(nodeText, imageToken, "<IMG SRC=""" & imagePath & imageFile & """  " & alignAttribute & "  BORDER=""0"" >")
                End If
            End If
        Next
        styleText = styleAttributes
        If transparentRows = True Then
            transparentSuffix = "_tr"
        Else
            transparentSuffix = ""
        End If
        ' These are instance fields, not locals, so the cleared values remain after this call
        ' returns.
        If fullScript Then
            linkAttributes = ""
            imageAttributes = ""
        End If
        ' imageId becomes clientPrefix plus the node key and is stored in the field; every icon's
        ' ID is this value with "i" appended.
        imageId = node.Key
        nodeKey = node.Key
        imageId = clientPrefix & imageId
        If checkLink Then
            html = html & ""
            ' A node counts as a link when it has a non-empty URL or when URLString is exactly
            ' "true"; either sets isLink, and any other case clears it.
            If Len(node.URL) > 0 Then
                Select Case expandOnClick
                    Case True
                        html = html & ""
                    Case Else
                        html = html & ""
                End Select
                isLink = True
            Else
                If node.URLString = "true" Then
                    html = html & ""
                    isLink = True
                Else
                    isLink = False
                End If
            End If
        End If
        ' Text without the "~img" marker is emitted as is and no icon is drawn; text with the
        ' marker is not emitted here, only the icon.
        If InStr(nodeText, "~img") < 1 Then
            html = html & nodeText
        Else
            ' When _AlignMarker ends in "#bt" or "#bm" the icon uses defaultImageAlign; any other
            ' ending forces ALIGN="middle".
            If Right(_AlignMarker, 3) <> "#bt" And Right(_AlignMarker, 3) <> "#bm" Then
                imageAlign = " ALIGN=""middle"""
            Else
                imageAlign = defaultImageAlign
            End If
            ' An expanded node shows ExpandedImage when one is set, otherwise Image. A rollover is
            ' wired only in fullScript mode with an OverImage, using OV on hover and OT on leave,
            ' with OT receiving both the normal and expanded file names.
            If node.Expanded Then
                If Len(node.ExpandedImage) = 0 Then
                    html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                Else
                    If fullScript Then
                        If Len(node.OverImage) = 0 Then
                            html = html & "<IMG SRC=""" & imagePath & node.ExpandedImage & """ name=""eximage"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                        Else
                            html = html & "<IMG SRC=""" & imagePath & node.ExpandedImage & """ name=""eximage"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "OV('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "OT('" & nodeKey & "i','" & node.Image & "','" & node.ExpandedImage & "')"" " & imageAttributes & " key=""true"">"
                        End If
                    Else
                        html = html & "<IMG SRC=""" & imagePath & node.ExpandedImage & """ name=""eximage"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                    End If
                End If
            Else
                ' A selected, collapsed node with children shows Image and gets a rollover only
                ' when both ExpandedImage and OverImage are set: OV/OT with key="ex" in fullScript
                ' mode, US/UR otherwise.
                If selectedKey = node.Key Then
                    If node.Children > 0 Then
                        If Len(node.ExpandedImage) = 0 Then
                            html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                        Else
                            If Len(node.OverImage) = 0 Then
                                html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                            Else
                                If fullScript Then
                                    html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "OV('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "OT('" & nodeKey & "i','" & node.Image & "','" & node.ExpandedImage & "')"" " & imageAttributes & " key=""ex"">"
                                Else
                                    html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "US('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "UR('" & nodeKey & "i','" & node.Image & "')"" " & imageAttributes & ">"
                                End If
                            End If
                        End If
                    Else
                        ' A selected node without children always shows ExpandedImage, even when
                        ' it is empty, and this tag omits imageAttributes.
                        html = html & "<IMG SRC=""" & imagePath & node.ExpandedImage & """ name=""eximage"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" >"
                    End If
                Else
                    ' An unselected, collapsed node builds the same tags as the selected node with
                    ' children above, so a change to one branch needs the same change in the other
                    ' to keep them alike.
                    If Len(node.ExpandedImage) = 0 Then
                        html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                    Else
                        If Len(node.OverImage) = 0 Then
                            html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" " & imageAttributes & ">"
                        Else
                            If fullScript Then
                                html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "OV('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "OT('" & nodeKey & "i','" & node.Image & "','" & node.ExpandedImage & "')"" " & imageAttributes & " key=""ex"">"
                            Else
                                html = html & "<IMG SRC=""" & imagePath & node.Image & """ name=""image"" ID=""" & imageId & "i"" " & imageAlign & " " & styleText & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "US('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "UR('" & nodeKey & "i','" & node.Image & "')"" " & imageAttributes & ">"
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If isLink = True Then
            html = html
        End If
    End Sub

End Class
