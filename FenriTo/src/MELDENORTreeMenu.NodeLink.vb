' Builds the opening HTML tag for one tree-menu node and hands it back through ByRef arguments
' rather than a return value. RenderNode combines the node's URL, expand state, CSS and images
' with control-wide fields that are filled in elsewhere. The caller passes in prebuilt fragments
' (key query, name, anchor, attributes, mouse-over text, selected key) and reads back sBuffer,
' sBCss, bLast, bSetLast and sOut. RenderNode may also clear mPage, and because it is a field that
' change carries over to every node rendered afterwards.
Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

    ' Set by Page_Init from the control's settings and request, mQuery for each node.
    Private mPage, mQuery, mControlName, mNetscapeCSS, mSelectedCSS As String
    ''' <summary>
    ''' mUseQueryString and mMaintainState choose which HREF form RenderNode writes, and mUseImages
    ''' enables the rollover SPAN around the tag.
    ''' </summary>
    Private mUseQueryString, mMaintainState, mUseImages As Boolean
    ''' <summary>
    ''' Only the Explorer value is checked here; with it, a root node that has children also sets
    ''' bSetLast.
    ''' </summary>
    Private mMenuStyle As MELDENORTreeMenu.UTMTStyle
    ''' <summary>
    ''' The current request, read for browser detection, the application path and the URL server
    ''' variable.
    ''' </summary>
    Private mRequest As System.Web.HttpRequest

#Region "Private Methods"
    ''' <summary>
    ''' Most ByRef arguments are outputs: sBuffer receives the tag, sBCss the class/name/ID
    ''' attribute text, and bLast is set True on every path, including the early spacer exits.
    ''' bSetLast and sOut are written only for a root node with children under line style None. Two
    ''' branches append to the sBuffer passed in instead of overwriting it, so the caller's prior
    ''' contents matter there.
    ''' </summary>
    Private Sub RenderNode(ByRef xNode As MELDENORNode, ByRef Level As Integer, ByRef Style As MELDENORTreeMenu.UTMTLineStyle, ByRef sBuffer As String, ByRef bLast As Boolean, ByRef bSetLast As Boolean, ByRef sAttributes As String, ByRef sOver As String, ByRef sOut As String, ByRef sKeyQuery As String, ByRef sName As String, ByRef sAnchor As String, ByRef sBCss As String, ByRef sSelectedKey As String)
        ' When the node has no IID this stays Nothing, and VB concatenation treats Nothing as an
        ' empty string, so the HREFs simply omit the IID part.
        Dim sIIDQuery As String
        Dim sSHREF As String
        Dim sInQuery As String
        Dim sInClass As String
        Dim sExpand As String
        Dim sExtendURL As String
        Dim sUse As String
        Dim sNodeName As String
        Dim sBrowserCss As String
        Dim sAppPath As String

        ' The key is captured once for the rollover script, where it becomes the image id (key
        ' "n3" gives "n3i").
        Dim sKey As String = xNode.Key

        With Me

            'Any queries?
            If mUseQueryString Then
                sNodeName = ""
                ' mPage is a field, so blanking "#spacer" here also affects every node rendered
                ' after this one.
                If mPage = "#spacer" Then
                    mPage = ""
                End If
            Else
                sNodeName = mControlName
            End If

            'Old Netscape browsers get their own css
            If mRequest.Browser.Browser = "Netscape" Then
                ' The check is a string comparison on the first character of the version: "4.7"
                ' gives "4", which is below "5", so the Netscape CSS is appended.
                If Left(mRequest.Browser.Version, 1) >= "5" Then
                    sBrowserCss = ""
                Else
                    sBrowserCss = mNetscapeCSS
                End If
            Else
                sBrowserCss = ""
            End If

            'Build the node id part of the querystring
            If Len(xNode.IID) <> 0 Then
                If mUseQueryString Then
                    ' In query-string mode the IID is a named parameter. Otherwise it is appended
                    ' raw after "&".
                    sIIDQuery = "&iid=" & xNode.IID
                Else
                    sIIDQuery = "&" & xNode.IID
                End If
            End If

            ' The control name is used as a prefix on the Exp parameter, e.g. "Menu1" gives
            ' "Menu1Exp=Y", while "Node" gives a bare "Exp=Y".
            If mControlName = "Node" Then
                sInQuery = ""
            Else
                sInQuery = mControlName
            End If

            'Is it expandable?
            If xNode.Expanded Then
                ' The link asks for the opposite of the current state: an expanded node with
                ' children links with Exp=N to collapse. Collapsed nodes and expanded leaves link
                ' with Exp=Y.
                If xNode.Children = 0 Then
                    sExpand = "Exp=Y"
                Else
                    sExpand = "Exp=N"
                End If
            Else
                sExpand = "Exp=Y"
            End If

            'Check to see which CSS settings to use for the current node...
            If sSelectedKey = xNode.Key Then
                ' Selected CSS is added only when the node is the selected key, a selected class
                ' is configured, and the node is expanded. Class strings are joined with no
                ' separator, so any space between class names must come from the values
                ' themselves.
                If Len(mSelectedCSS) = 0 Then
                    sInClass = xNode.CSSText & sBrowserCss
                ElseIf xNode.Expanded Then
                    'Use "Selected Css"
                    sInClass = xNode.CSSText & mSelectedCSS & sBrowserCss
                Else
                    sInClass = xNode.CSSText & sBrowserCss
                End If
            Else
                'Use "Normal Css"
                sInClass = xNode.CSSText & sBrowserCss
            End If

            sUse = xNode.URL
            sExtendURL = xNode.ExtendURL

            'Resolve application relative urls
            If mRequest.ApplicationPath = "/" Then
                ' A root application path is dropped to avoid a doubled slash. With "/shop", a URL
                ' "/a.aspx" becomes "/shop/a.aspx".
                sAppPath = ""
            Else
                sAppPath = mRequest.ApplicationPath
            End If

            If Left(sUse, 1) = "/" Then sUse = sAppPath & sUse
            If Left(sExtendURL, 1) = "/" Then sExtendURL = sAppPath & sExtendURL

            ' A "~" anywhere swaps the whole URL for the current request's URL, not just the
            ' tilde, encoded for the HREF attribute it is written into.
            If InStr(sUse, "~") >= 1 Then
                sUse = Replace(sUse, sUse, System.Web.HttpUtility.HtmlAttributeEncode(mRequest.ServerVariables("URL")))
            End If
            If InStr(sExtendURL, "~") >= 1 Then
                sExtendURL = Replace(sExtendURL, sExtendURL, System.Web.HttpUtility.HtmlAttributeEncode(mRequest.ServerVariables("URL")))
            End If

            ' This attribute string is handed back to the caller separately from sBuffer, built
            ' from the same class, name and key.
            sBCss = "class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """"

            'Spacers only get a span
            If Not mUseQueryString And (InStr(xNode.URL, "#spacer") >= 1 Or InStr(xNode.ExtendURL, "#spacer") >= 1) Then
                ' These early exits skip the image wrapping below, so spacer SPANs never get
                ' rollover script.
                sBuffer = "<SPAN class=""" & sInClass & """>"
                bLast = True
                Exit Sub
            End If

            ' In query-string mode a spacer becomes a SPAN only with _RightEdge;
            ' otherwise it renders as a link.
            If mUseQueryString And _RightEdge And (InStr(xNode.URL, "#spacer") >= 1 Or InStr(xNode.ExtendURL, "#spacer") >= 1) Then
                sBuffer = "<SPAN class=""" & sInClass & """>"
                bLast = True
                Exit Sub
            End If

            'Build the HTML to display in the DHTML browser to the end user
            If Not (Len(xNode.URL) = 0) And Level > 0 Then
                If xNode.URLString = "true" Then
                    If mMaintainState Then
                        sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sUse & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & xNode.URLString & ">"
                    Else
                        sBuffer = "<A HREF=""" & sUse & mQuery & sKeyQuery & sIIDQuery & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & sOver & " >"
                    End If
                Else
                    If mMaintainState Then
                        sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=1-" & sUse & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & xNode.URLString & ">"
                    Else
                        sBuffer = "<A HREF=""" & sUse & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & sOver & " " & xNode.URLString & ">"
                    End If
                End If
                bLast = True

            ElseIf Style = MELDENORTreeMenu.UTMTLineStyle.None Then
                If Level = 0 And xNode.Children > 0 Then
                    If xNode.Expanded Then
                        ' Children are known to be above zero here, so Exp simply flips the
                        ' expanded state.
                        sExpand = "Exp=N"
                    Else
                        sExpand = "Exp=Y"
                    End If

                    sSHREF = Replace(sSHREF, "#PAGE#", mPage)
                    sSHREF = Replace(sSHREF, "#QUERYSTRING#", mQuery & sKeyQuery & "&" & sInQuery & sExpand & sAnchor)

                    ' Without an ExtendURL the toggle link returns to mPage with the expand query.
                    If Len(xNode.ExtendURL) = 0 Then
                        sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & "  " & sOver & ">"
                    ElseIf mUseQueryString Then
                        ' This form and the expanded form below append to whatever sBuffer held on
                        ' entry, unlike the other assignments.
                        sBuffer = sBuffer & "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sExtendURL & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """   " & sAttributes & ">"
                    ElseIf xNode.Expanded Then
                        ' An expanded root links back to mPage without the IID or a "_cs"
                        ' parameter.
                        sBuffer = sBuffer & "<A HREF=""" & mPage & mQuery & sKeyQuery & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & ">"
                    ElseIf xNode.URLString = "true" Then
                        If mMaintainState Then
                            sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sExtendURL & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & ">"
                        Else
                            sBuffer = "<A HREF=""" & sExtendURL & mQuery & sKeyQuery & sIIDQuery & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & "  " & sOver & " >"
                        End If
                    Else
                        If mMaintainState Then
                            sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=1-" & sExtendURL & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & ">"
                        Else
                            sBuffer = "<A HREF=""" & sExtendURL & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & "  " & sOver & ">"
                        End If
                    End If

                    ' sOut is cleared for these root toggle links, which drops the caller's
                    ' mouse-out text.
                    sOut = ""
                    bLast = True
                    If mMenuStyle = MELDENORTreeMenu.UTMTStyle.Explorer Then
                        bSetLast = True
                    End If
                Else
                    If xNode.URLString = "true" Then
                        If mMaintainState Then
                            If mUseQueryString Then
                                ' In query-string mode the "_cs" target is the ExtendURL.
                                ' Otherwise it is the resolved node URL.
                                sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sExtendURL & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """   " & sAttributes & ">"
                            Else
                                sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sUse & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """  " & sAttributes & " " & xNode.URLString & ">"
                            End If
                        Else
                            sBuffer = "<A HREF=""" & sUse & mQuery & sKeyQuery & sIIDQuery & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & sOver & " >"
                        End If
                    Else
                        If mMaintainState Then
                            sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=1-" & sUse & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """  " & sAttributes & " " & xNode.URLString & ">"
                        Else
                            sBuffer = "<A HREF=""" & sUse & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & sOver & " " & xNode.URLString & ">"
                        End If
                    End If
                    bLast = True
                End If

            Else
                ' The line styles other than None produce the same link forms as the non-root None
                ' branch above.
                If xNode.URLString = "true" Then
                    If mMaintainState Then
                        If mUseQueryString Then
                            sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sExtendURL & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """   " & sAttributes & ">"
                        Else
                            sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=0-" & sUse & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """  " & sAttributes & " " & xNode.URLString & ">"
                        End If
                    Else
                        sBuffer = "<A HREF=""" & sUse & mQuery & sKeyQuery & sIIDQuery & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """  " & sAttributes & " " & sOver & " >"
                    End If
                Else
                    If mMaintainState Then
                        sBuffer = "<A HREF=""" & mPage & mQuery & sKeyQuery & sIIDQuery & "&" & mControlName & "_cs=1-" & sUse & "&" & sInQuery & sExpand & sAnchor & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """  " & sAttributes & " " & xNode.URLString & ">"
                    Else
                        sBuffer = "<A HREF=""" & sUse & """ class=""" & sInClass & """ " & sName & " ID=""" & xNode.Key & """ " & sAttributes & " " & sOver & " " & xNode.URLString & ">"
                    End If
                End If
                bLast = True
            End If

            'Are we using images in the node? If so wrap it with the rollover javascript
            If Not (Len(xNode.OverImage) = 0) And mUseImages Then
                If xNode.Expanded Then
                    ' An expanded node with no children is left unwrapped, so it gets no rollover.
                    If xNode.Children = 0 Then
                        sBuffer = sBuffer
                    ElseIf _RightEdge Then
                        sBuffer = "<SPAN OnMouseOver=""" & mControlName & "US('" & sKey & "i','" & xNode.OverImage & "')"" OnMouseOut=""" & mControlName & "UR('" & sKey & "i','" & xNode.Image & "','" & xNode.ExpandedImage & "')"" >" & sBuffer
                    Else
                        sBuffer = "<SPAN OnMouseOver=""" & mControlName & "US('" & sKey & "i','" & xNode.OverImage & "')"" OnMouseOut=""" & mControlName & "UR('" & sKey & "i','" & xNode.ExpandedImage & "')"" >" & sBuffer
                    End If
                ElseIf _RightEdge Then
                    sBuffer = "<SPAN OnMouseOver=""" & mControlName & "US('" & sKey & "i','" & xNode.OverImage & "')"" OnMouseOut=""" & mControlName & "UR('" & sKey & "i','" & xNode.Image & "','" & xNode.ExpandedImage & "')"" >" & sBuffer
                Else
                    sBuffer = "<SPAN OnMouseOver=""" & mControlName & "US('" & sKey & "i','" & xNode.OverImage & "')"" OnMouseOut=""" & mControlName & "UR('" & sKey & "i','" & xNode.Image & "')"" >" & sBuffer
                End If
            Else
                sBuffer = sBuffer
            End If

        End With

    End Sub
#End Region

End Class
