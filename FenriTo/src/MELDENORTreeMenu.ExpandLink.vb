' Builds the opening HTML anchor tag for one tree-menu node whose link expands or collapses it,
' and appends it to the caller's tMnu string. MNode reads the class fields below for the base URL,
' query string, menu key and mode flags, so they must be set before it runs. The node's URL and
' extended URL are resolved against the application path. The node's state then chooses which link
' form is used.
Option Explicit On

Imports Xheo.Licensing
Imports System.ComponentModel.Design
Imports System.Web.HttpUtility
Imports System.Web.UI


Partial Public Class MELDENORTreeMenu
    Inherits WebControls.WebControl

    ''' <summary>
    ''' Shared by MNode; bNewNav, bPostMenu and bShowLinks choose the link form.
    ''' </summary>
    Private tBaseURL As String
    Private tQueryString As String
    Private tMenuKey As String
    Private bPostMenu As Boolean
    Private bNewNav As Boolean
    Private bShowLinks As Boolean

#Region "Private Deisgner Functions"

    Private Sub MNode(ByRef cNode As MELDENORNode, ByRef lLevel As Integer, ByRef nLineStyle As UTMTLineStyle, ByRef tMnu As String, ByRef iLast As Boolean, ByRef bFromChild As Boolean, ByRef tAttributes As String, ByRef tImgFalse As String, ByRef tRos0 As String, ByRef tKeyQuery As String, ByRef tRSelos0 As String, ByRef tAnchor As String)
        Dim tIID As String = Nothing
        Dim tID As String
        Dim tMenuName As String
        Dim tExp As String
        Dim tExtURL As String
        Dim tURL As String
        Dim tAppPath As String
        Dim bNoImage As Boolean

        ' In new-nav mode a "#spacer" base URL is cleared in the field itself, so later calls also
        ' see it empty.
        If bNewNav Then
            tID = ""
            If tBaseURL = "#spacer" Then
                tBaseURL = ""
            End If
        Else
            tID = tMenuKey
        End If

        ' With new-nav the node id goes in as "&iid=<id>"; otherwise the raw id follows a bare
        ' "&".
        If Len(cNode.IID) <> 0 Then
            If bNewNav Then
                tIID = "&iid=" + cNode.IID
            Else
                tIID = "&" + cNode.IID
            End If
        End If

        ' A menu key of "Node" gets no prefix on the Exp parameter.
        If tMenuKey = "Node" Then
            tMenuName = ""
        Else
            tMenuName = tMenuKey
        End If

        ' The link toggles the state: an expanded node links with Exp=N, a collapsed one with
        ' Exp=Y.
        If cNode.Expanded Then
            tExp = "Exp=N"
        Else
            tExp = "Exp=Y"
        End If

        tURL = cNode.URL
        tExtURL = cNode.ExtendURL

        'GET SERVER PATH
        If _Rq.ApplicationPath = "/" Then
            tAppPath = ""
        Else
            tAppPath = _Rq.ApplicationPath
        End If
        If Left(tURL, 1) = "/" Then
            tURL = tAppPath + tURL
        End If
        If Left(tExtURL, 1) = "/" Then
            tExtURL = tAppPath + tExtURL
        End If

        ' Because the whole value is the search string, any "~" replaces the entire URL with the
        ' current request's URL.
        If InStr(tURL, "~") >= 1 Then
            tURL = Replace(tURL, tURL, _Rq.ServerVariables("URL"))
        End If
        If InStr(tExtURL, "~") >= 1 Then
            tExtURL = Replace(tExtURL, tExtURL, _Rq.ServerVariables("URL"))
        End If

        bNoImage = InStr(cNode.Text, "~img") < 1
        ' tMnu is left unchanged when the text contains "~img" or links are hidden.
        If Not bNoImage Or Not bShowLinks Then
            tMnu = tMnu
            Return
        End If

        ' Only nodes with children get an anchor, and leaf nodes add nothing.
        If cNode.Children > 0 Then
            If bNewNav Then
                ' For example, key "M" with extended URL "/x" on a collapsed node yields
                ' "...&M_cs=0-/x&MExp=Y" plus the anchor.
                tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tBaseURL + tQueryString + tKeyQuery + tIID + "&" + tMenuKey + "_cs=0-" + tExtURL + "&" + tMenuName + tExp + tAnchor) + """   " + tAttributes + ">"
            ElseIf cNode.ExtendURL <> Nothing Then
                If cNode.Expanded Then
                    tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tBaseURL + tQueryString + tKeyQuery + "&" + tMenuName + tExp + tAnchor) + """ >"
                ElseIf cNode.URLString = "true" Then
                    If bPostMenu Then
                        tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tBaseURL + tQueryString + tKeyQuery + tIID + "&" + tMenuKey + "_cs=0-" + tExtURL + "&" + tMenuName + tExp + tAnchor) + """ >"
                    Else
                        tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tExtURL + tQueryString + tKeyQuery + tIID + "&" + tMenuName + tExp + tAnchor) + """ >"
                    End If
                Else
                    If bPostMenu Then
                        tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tBaseURL + tQueryString + tKeyQuery + tIID + "&" + tMenuKey + "_cs=1-" + tExtURL + "&" + tMenuName + tExp + tAnchor) + """ >"
                    Else
                        tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tExtURL) + """ >"
                    End If
                End If
            Else
                ' A node with no extended URL links back to the base URL with only the toggle.
                tMnu = tMnu + "<A ID=""" + HtmlAttributeEncode(tMenuKey + cNode.Key) + """ HREF=""" + HtmlAttributeEncode(tBaseURL + tQueryString + tKeyQuery + tIID + "&" + tMenuName + tExp + tAnchor) + """ >"
            End If
        Else
            tMnu = tMnu
        End If
    End Sub

#End Region

End Class
