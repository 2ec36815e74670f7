Option Explicit On 
Option Strict On

Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xheo.Licensing

Partial Public Class MELDENORTreeMenu
    Inherits WebControl

    ''' <summary>
    ''' Builds the opening tag of a node's text link into MenuText and sets LinkOpened so the caller
    ''' knows a closing tag is due. LinkAttributes also receives the node's class and ID. The branch
    ''' depends on four things: a spacer URL, a URL together with a positive CountLines, a line
    ''' style other than None, or a zero CountLines on a parent node. NodeRow passes CountLines 1
    ''' and closes the result with "&lt;/A&gt;", adding "&lt;/SPAN&gt;" when MenuText starts with
    ''' "&lt;SPAN".
    ''' </summary>
    Private Sub DoMenuItemTxt(ByRef pNode As MELDENORNode, ByRef CountLines As Integer, ByRef LineStyle As UTMTLineStyle, ByRef MenuText As String, ByRef LinkOpened As Boolean, ByRef SelectedStyle As Boolean, ByRef ExtraAttributes As String, ByRef TargetAttr As String, ByRef JoinLines As String, ByRef ExtraQuery As String, ByRef ItemAttributes As String, ByRef StateSuffix As String, ByRef LinkAttributes As String, ByRef SelectedKey As String)
        Dim NodeParam As String
        Dim NClass As String
        Dim Expanded As String
        Dim IIDParam As String
        Dim QSub As String
        Dim ExtURL As String
        Dim NodeURL As String
        Dim NodePrefix As String
        Dim BrowserClass As String
        Dim KeyID As String
        Dim AppPath As String

        KeyID = pNode.Key
        ' With UseIID the "#spacer" TargetPage is cleared in the field itself, so this call and
        ' every later one build HREFs that start with the search query and stay on the current
        ' page.
        If UseIID Then
            NodePrefix = ""
            If TargetPage = "#spacer" Then
                TargetPage = ""
            End If
        Else
            NodePrefix = MenuID
        End If

        ' Netscape browsers older than version 5 get NetscapeClass appended to the class. The test
        ' compares only the first character of the version string, so "4.7" adds it and "6.2" does
        ' not.
        If Request.Browser.Browser = "Netscape" Then
            If Left(Request.Browser.Version, 1) >= "5" Then
                BrowserClass = ""
            Else
                BrowserClass = NetscapeClass
            End If
        Else
            BrowserClass = ""
        End If

        ' Without an IID, IIDParam stays Nothing, which concatenates as an empty string in the
        ' HREFs below.
        If Len(pNode.IID) <> 0 Then
            If UseIID Then
                IIDParam = "&iid=" & pNode.IID
            Else
                IIDParam = "&" & pNode.IID
            End If
        End If

        ' A menu ID of "Node" drops the prefix from the state parameter, giving "&Exp=Y" rather
        ' than "&<MenuID>Exp=Y".
        If MenuID = "Node" Then
            NodeParam = ""
        Else
            NodeParam = MenuID
        End If

        ' The parameter asks for the opposite state. Only an expanded node with children gets
        ' "Exp=N", so a leaf marked expanded still asks for "Exp=Y".
        If pNode.Expanded Then
            If pNode.Children <> 0 Then
                Expanded = "Exp=N"
            Else
                Expanded = "Exp=Y"
            End If
        Else
            Expanded = "Exp=Y"
        End If

        ' SelectedClass is appended only when this node is both the selected key and expanded,
        ' with no space between the names. For example, CSSText "item", SelectedClass "Sel" and no
        ' browser class give class "itemSel".
        If SelectedKey = pNode.Key Then
            If Len(SelectedClass) = 0 Then
                NClass = pNode.CSSText & BrowserClass
            ElseIf pNode.Expanded Then
                NClass = pNode.CSSText & SelectedClass & BrowserClass
            Else
                NClass = pNode.CSSText & BrowserClass
            End If
        Else
            NClass = pNode.CSSText & BrowserClass
        End If

        NodeURL = pNode.URL
        ExtURL = pNode.ExtendURL

        ' Root-relative URLs get the application path in front unless the application runs at the
        ' site root.
        If Request.ApplicationPath = "/" Then
            AppPath = ""
        Else
            AppPath = Request.ApplicationPath
        End If
        If Left(NodeURL, 1) = "/" Then
            NodeURL = AppPath & NodeURL
        End If
        If Left(ExtURL, 1) = "/" Then
            ExtURL = AppPath & ExtURL
        End If
        ' A "~" anywhere in the URL replaces the whole URL with the URL server variable, which is
        ' the path of the page being served.
        If InStr(NodeURL, "~") >= 1 Then
            NodeURL = Replace(NodeURL, NodeURL, Request.ServerVariables("URL"), 1)
        End If
        If InStr(ExtURL, "~") >= 1 Then
            ExtURL = Replace(ExtURL, ExtURL, Request.ServerVariables("URL"), 1)
        End If

        ' LinkAttributes is filled before any branch, so the caller receives it even when the
        ' spacer case exits early.
        LinkAttributes = "class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """"

        ' Without UseIID, a "#spacer" in either URL gives a plain SPAN in the node's class instead
        ' of a link. Exit Sub also skips the rollover wrapper at the end.
        If Not UseIID And (InStr(pNode.URL, "#spacer") >= 1 Or InStr(pNode.ExtendURL, "#spacer") >= 1) Then
            MenuText = "<SPAN class=""" & NClass & """>"
            LinkOpened = True
            Exit Sub
        End If

        ' The node has its own URL and CountLines is positive. When URLString is "true", the state
        ' query (search, IID, Exp) is kept on the link. Any other URLString links straight to
        ' NodeURL and is written into the tag as raw attributes.
        If Len(pNode.URL) <> 0 And CountLines > 0 Then

            ' With QuerySSin the HREF goes to TargetPage and carries "<MenuID>_cs=" followed by
            ' "0-" or "1-" and the URL. This is the same prefix that BuildNav and BuildIframe
            ' strip: "0" makes them append "?" and the query, any other value uses the site alone.
            If pNode.URLString = "true" Then
                If QuerySSin Then
                    MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & NodeURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & pNode.URLString & ">"
                Else
                    MenuText = "<A HREF=""" & NodeURL & m_strSearch & ExtraQuery & IIDParam & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & TargetAttr & " >"
                End If
            Else
                If QuerySSin Then
                    MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=1-" & NodeURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & pNode.URLString & ">"
                Else
                    MenuText = "<A HREF=""" & NodeURL & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & TargetAttr & " " & pNode.URLString & ">"
                End If
            End If
            LinkOpened = True

        ElseIf LineStyle <> UTMTLineStyle.None Then

            ' This branch is reached when the URL is empty or CountLines is not positive, and
            ' lines are drawn. The forms match the first branch, except that UseIID under
            ' QuerySSin targets the extend URL.
            If pNode.URLString = "true" Then
                If QuerySSin Then
                    If UseIID Then
                        MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & ExtURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """   " & ExtraAttributes & ">"
                    Else
                        MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & NodeURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """  " & ExtraAttributes & " " & pNode.URLString & ">"
                    End If
                Else
                    MenuText = "<A HREF=""" & NodeURL & m_strSearch & ExtraQuery & IIDParam & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """  " & ExtraAttributes & " " & TargetAttr & " >"
                End If
            Else
                If QuerySSin Then
                    MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=1-" & NodeURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """  " & ExtraAttributes & " " & pNode.URLString & ">"
                Else
                    MenuText = "<A HREF=""" & NodeURL & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & TargetAttr & " " & pNode.URLString & ">"
                End If
            End If
            LinkOpened = True

        ElseIf CountLines = 0 And pNode.Children > 0 Then

            ' A parent node with CountLines 0 and no lines recomputes Exp from Expanded alone.
            If pNode.Expanded Then
                Expanded = "Exp=N"
            Else
                Expanded = "Exp=Y"
            End If

            QSub = Replace(QSub, "#PAGE#", TargetPage, 1)
            QSub = Replace(QSub, "#QUERYSTRING#", QueryString & ExtraQuery & "&" & NodeParam & Expanded & StateSuffix, 1)

            ' An empty ExtendURL links back to TargetPage with the state query. An expanded node
            ' also links there but without its IID, so a click collapses it in place. In every
            ' other case the extend URL is the destination, following the same QuerySSin and
            ' URLString rules as above.
            If Len(pNode.ExtendURL) = 0 Then
                MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & "  " & TargetAttr & ">"
            ElseIf UseIID Then
                MenuText = MenuText & "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & ExtURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """   " & ExtraAttributes & ">"
            ElseIf pNode.Expanded Then
                MenuText = MenuText & "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & ">"
            ElseIf pNode.URLString = "true" Then
                If QuerySSin Then
                    MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & ExtURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & ">"
                Else
                    MenuText = "<A HREF=""" & ExtURL & m_strSearch & ExtraQuery & IIDParam & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & "  " & TargetAttr & " >"
                End If
            Else
                If QuerySSin Then
                    MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=1-" & ExtURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & ">"
                Else
                    MenuText = "<A HREF=""" & ExtURL & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & "  " & TargetAttr & ">"
                End If
            End If

            ' JoinLines is cleared here, and the Selected tree style sets SelectedStyle for the
            ' caller.
            JoinLines = ""
            LinkOpened = True
            If CStyle = UTMTStyle.Selected Then
                SelectedStyle = True
            End If

        Else

            ' These are the remaining cases with line style None, such as a positive CountLines on
            ' a node without a URL. They follow the first branch, except that UseIID under
            ' QuerySSin with URLString "true" targets the extend URL.
            If pNode.URLString = "true" Then
                If QuerySSin Then
                    If UseIID Then
                        MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & ExtURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """   " & ExtraAttributes & ">"
                    Else
                        MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=0-" & NodeURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """  " & ExtraAttributes & " " & pNode.URLString & ">"
                    End If
                Else
                    MenuText = "<A HREF=""" & NodeURL & m_strSearch & ExtraQuery & IIDParam & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & TargetAttr & " >"
                End If
            Else
                If QuerySSin Then
                    MenuText = "<A HREF=""" & TargetPage & m_strSearch & ExtraQuery & IIDParam & "&" & MenuID & "_cs=1-" & NodeURL & "&" & NodeParam & Expanded & StateSuffix & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """  " & ExtraAttributes & " " & pNode.URLString & ">"
                Else
                    MenuText = "<A HREF=""" & NodeURL & """ class=""" & NClass & """ " & ItemAttributes & " ID=""" & pNode.Key & """ " & ExtraAttributes & " " & TargetAttr & " " & pNode.URLString & ">"
                End If
            End If
            LinkOpened = True

        End If

        ' With an over image and UseOverImage, MenuText is wrapped in a SPAN whose mouse events
        ' call <MenuID>US and <MenuID>UR with the image ID Key & "i". UseImage passes both the
        ' plain and the expanded image on mouse out. An expanded node without children gets no
        ' wrapper.
        If Len(pNode.OverImage) <> 0 And UseOverImage Then
            If pNode.Expanded Then
                If pNode.Children <> 0 Then
                    If UseImage Then
                        MenuText = "<SPAN OnMouseOver=""" & MenuID & "US('" & KeyID & "i','" & pNode.OverImage & "')"" OnMouseOut=""" & MenuID & "UR('" & KeyID & "i','" & pNode.Image & "','" & pNode.ExpandedImage & "')"" >" & MenuText
                    Else
                        MenuText = "<SPAN OnMouseOver=""" & MenuID & "US('" & KeyID & "i','" & pNode.OverImage & "')"" OnMouseOut=""" & MenuID & "UR('" & KeyID & "i','" & pNode.ExpandedImage & "')"" >" & MenuText
                    End If
                End If
            ElseIf UseImage Then
                MenuText = "<SPAN OnMouseOver=""" & MenuID & "US('" & KeyID & "i','" & pNode.OverImage & "')"" OnMouseOut=""" & MenuID & "UR('" & KeyID & "i','" & pNode.Image & "','" & pNode.ExpandedImage & "')"" >" & MenuText
            Else
                MenuText = "<SPAN OnMouseOver=""" & MenuID & "US('" & KeyID & "i','" & pNode.OverImage & "')"" OnMouseOut=""" & MenuID & "UR('" & KeyID & "i','" & pNode.Image & "')"" >" & MenuText
            End If
        End If

    End Sub

End Class
