' Turns one tree node's Text into HTML and appends it to the caller's html string. Root-relative
' src and href values are first rebased onto the application path, and each "[#name#]" token
' becomes an IMG tag under imagesPath. If the rewritten text contains "~img", a single icon IMG is
' emitted instead of the text. The icon is chosen from the node's expanded or selected state and
' its Image, ExpandedImage and OverImage values, with mouse handlers named clientPrefix plus OV/OT
' or US/UR. currentRequest and the option fields must be set before the call, and the call
' overwrites nodeId and, with keyed images, clears both upTreeAttr fields.
Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

    Private imagesPath As String
    Private optionFlag1 As Boolean
    Private lineStyle As UTMTLineStyle
    Private clientPrefix As String
    Private useKeyedImages As Boolean
    Private optionFlag2 As Boolean
    Private imageAlign As String
    Private transparentImages As Boolean
    Private nodeId As String
    Private upTreeAttr As String
    Private upTreeAttr1 As String
    Private layoutStyle As String
    Private alternateLink As Boolean
    Private currentRequest As System.Web.HttpRequest

    Private Sub AppendNodeText(ByRef node As MELDENORNode, ByRef html As String, ByRef renderLink As Boolean, ByRef linkOpened As Boolean, ByRef reserved1 As String, ByRef reserved2 As String, ByRef extraAttributes As String, ByRef selectedKey As String)
        Dim alignAttr As String
        Dim nodeText As String = ""
        Dim token, imageName, textHtml As String
        Dim startPos, endPos As Integer
        Dim imageExtra As String
        Dim parts As Array
        Dim suffix, nodeKey, appPath As String
        Dim index As Integer
        Dim imageAlignAttr As String

        ' A site at the root keeps "/" as is. Otherwise one slash is appended, so with
        ' ApplicationPath "/menu", src="/img/a.gif" (or SRC="/img/a.gif") becomes src="/menu/img/a.gif".
        If currentRequest.ApplicationPath = "/" Then
            appPath = "/"
        Else
            appPath = currentRequest.ApplicationPath & "/"
        End If
        nodeText = node.Text
        ' LCase only gates the rewrite, and CompareMethod.Text makes Replace match any letter
        ' case; quoted forms are handled first, and a rewritten src="/menu/ no longer contains
        ' src=/, so the unquoted pass never rebases it twice.
        If InStr(LCase(nodeText), "src=""/") >= 1 Then
            nodeText = Replace(nodeText, "src=""/", "src=""" & appPath & "", 1, -1, CompareMethod.Text)
        End If
        If InStr(LCase(nodeText), "src=/") >= 1 Then
            nodeText = Replace(nodeText, "src=/", "src=" & appPath & "", 1, -1, CompareMethod.Text)
        End If
        If InStr(LCase(nodeText), "href=""/") >= 1 Then
            nodeText = Replace(nodeText, "href=""/", "href=""" & appPath & "", 1, -1, CompareMethod.Text)
        End If
        If InStr(LCase(nodeText), "href=/") >= 1 Then
            nodeText = Replace(nodeText, "href=/", "href=" & appPath & "", 1, -1, CompareMethod.Text)
        End If

        ' parts is used only to bound the loop at one pass per "[#" plus one; each pass handles
        ' the first remaining token and stops doing work once none is left.
        parts = Split(nodeText, "[#")
        For index = 0 To UBound(parts, 1)
            If InStr(nodeText, "[#") >= 1 Then
                If currentRequest.Browser.Browser = "Netscape" Then
                    ' Only the first character of Version is compared, as a string: "4.7" gives
                    ' "4" and the attribute without a trailing space, while "5.0" keeps the space.
                    If Left(currentRequest.Browser.Version, 1) >= "5" Then
                        alignAttr = " ALIGN=""middle"" "
                    Else
                        alignAttr = " ALIGN=""middle"""
                    End If
                Else
                    ' Every browser other than Netscape gets absmiddle, and that value is
                    ' recomputed for each token before any (l) or (r) override.
                    alignAttr = " ALIGN=""absmiddle"" "
                End If
                startPos = InStr(1, nodeText, "[#")
                ' A "[#" with no later "#]" stays text. The token keeps both delimiters, so
                ' "[#logo.gif(l)#]" gives imageName "logo.gif" with left alignment.
                endPos = InStr(startPos, nodeText, "#]")
                ' Leaving the loop here also leaves every later token in place, even ones that are
                ' properly closed.
                If endPos = 0 Then Exit For
                token = Mid(nodeText, startPos, endPos - startPos + 2)
                imageName = Replace(token, "[#", "")
                imageName = Replace(imageName, "#]", "")
                If Len(token) >= 1 Then
                    If InStr(token, "(l)") >= 1 Then
                        alignAttr = " ALIGN=""left"" "
                    End If
                    ' When a token holds both flags, (r) is tested last, so right alignment wins.
                    If InStr(token, "(r)") >= 1 Then
                        alignAttr = " ALIGN=""right"" "
                    End If
                    imageName = Replace(imageName, "(l)", "")
                    imageName = Replace(imageName, "(r)", "")
                    ' Replace swaps every copy of the same token at once, so "[#a.gif#]" written
                    ' twice costs one pass, and the IMG it inserts has no "[#" to be found again.
                    nodeText = Replace(nodeText, token, "<IMG SRC=""" & imagesPath & imageName & """  " & alignAttr & "  BORDER=""0"" >")
                End If
            End If
        Next

        imageExtra = extraAttributes
        If transparentImages Then
            suffix = "_tr"
        Else
            suffix = ""
        End If
        ' With keyed images, both up-tree attribute strings are emptied for this and later calls,
        ' so every IMG built below carries none.
        If useKeyedImages Then
            upTreeAttr = ""
            upTreeAttr1 = ""
        End If
        nodeId = node.Key
        nodeKey = node.Key
        ' Element IDs carry the client prefix but the handler arguments use the bare key: prefix
        ' "m1_" and key "7" give ID "m1_7i" while OV/US receive '7i'.
        nodeId = clientPrefix & nodeId

        If renderLink Then
            html = html & ""
            If Len(node.URL) > 0 Then
                If Not alternateLink Then
                    html = html & ""
                Else
                    html = html & ""
                End If
                ' linkOpened is set only while renderLink is True; otherwise the caller's value
                ' passes through unchanged, because it is ByRef.
                linkOpened = True
            ElseIf node.URLString = "true" Then
                html = html & ""
                linkOpened = True
            Else
                linkOpened = False
            End If
        End If

        ' The "~img" marker anywhere in the rewritten text selects icon output, and nodeText
        ' itself is then not appended.
        If InStr(nodeText, "~img") >= 1 Then
            ' Layout styles ending in "#bt" or "#bm" use the configured imageAlign; every other
            ' style forces middle alignment.
            If Right(layoutStyle, 3) <> "#bt" And Right(layoutStyle, 3) <> "#bm" Then
                imageAlignAttr = " ALIGN=""middle"""
            Else
                imageAlignAttr = imageAlign
            End If

            ' An expanded node falls back to Image when ExpandedImage is empty; otherwise it shows
            ' ExpandedImage, and gets OV/OT handlers with key="true" only when keyed images are on
            ' and OverImage is set.
            If node.Expanded Then
                If Len(node.ExpandedImage) = 0 Then
                    html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
                ElseIf Not useKeyedImages Then
                    html = html & "<IMG SRC=""" & imagesPath & node.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
                ElseIf Len(node.OverImage) = 0 Then
                    html = html & "<IMG SRC=""" & imagesPath & node.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
                Else
                    html = html & "<IMG SRC=""" & imagesPath & node.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "OV('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "OT('" & nodeKey & "i','" & node.Image & "','" & node.ExpandedImage & "')"" " & upTreeAttr1 & " key=""true"">"
                End If
            ElseIf selectedKey = node.Key Then
                ' A selected node with no children always shows ExpandedImage and omits
                ' upTreeAttr1. If ExpandedImage is empty, SRC is just imagesPath.
                If node.Children <= 0 Then
                    html = html & "<IMG SRC=""" & imagesPath & node.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" >"
                ElseIf Len(node.ExpandedImage) = 0 Then
                    html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
                ElseIf Len(node.OverImage) = 0 Then
                    html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
                ElseIf Not useKeyedImages Then
                    html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "US('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "UR('" & nodeKey & "i','" & node.Image & "')"" " & upTreeAttr1 & ">"
                Else
                    html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "OV('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "OT('" & nodeKey & "i','" & node.Image & "','" & node.ExpandedImage & "')"" " & upTreeAttr1 & " key=""ex"">"
                End If
            ElseIf Len(node.ExpandedImage) = 0 Then
                html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
            ElseIf Len(node.OverImage) = 0 Then
                html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" " & upTreeAttr1 & ">"
            ElseIf Not useKeyedImages Then
                html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "US('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "UR('" & nodeKey & "i','" & node.Image & "')"" " & upTreeAttr1 & ">"
            Else
                html = html & "<IMG SRC=""" & imagesPath & node.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlignAttr & " " & imageExtra & " BORDER=""0"" OnMouseOver=""" & clientPrefix & "OV('" & nodeKey & "i','" & node.OverImage & "')"" OnMouseOut=""" & clientPrefix & "OT('" & nodeKey & "i','" & node.Image & "','" & node.ExpandedImage & "')"" " & upTreeAttr1 & " key=""ex"">"
            End If
        Else
            ' Only when ud_check is set do Netscape versions before 5 get the text wrapped in a
            ' Tahoma/Arial/Verdana size-2 font tag; every other case appends nodeText unchanged.
            If ud_check Then
                If currentRequest.Browser.Browser = "Netscape" Then
                    If Left(currentRequest.Browser.Version, 1) >= "5" Then
                        textHtml = nodeText
                    Else
                        textHtml = "<font face=""Tahoma, Arial, Verdana"" size=""2"">" & nodeText & "</font>"
                    End If
                Else
                    textHtml = nodeText
                End If
            Else
                textHtml = nodeText
            End If
            html = html & textHtml
        End If

        If linkOpened Then
            html = html
        End If
    End Sub
End Class
