Imports System.Web.HttpUtility
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports Xheo.Licensing


Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl
    Dim f0c99758da041174 As String
    Dim g As String
    Dim n As String
    Dim o As Integer
    Dim p As Boolean
    Dim y As String
    Dim z As Boolean
    Dim ak As Boolean
    Dim ar As Boolean
    Dim f5a1e47bab6b01cc As Boolean
    Dim ax As HttpRequest

    ''' <summary>
    ''' Builds the spacer image that indents a node by its level, e.g. level 3, o = 2, NodeHeight 16
    ''' gives WIDTH 4, HEIGHT 18.
    ''' </summary>
    Private Function GetImgHTML(ByRef menuNode As MELDENORNode) As String
        Dim currentheight As Integer
        Dim extean As Integer = menuNode.NodeLevel
        If extean < 0 Then extean = 0

        If p And f5a1e47bab6b01cc Then
            extean = menuNode.NodeLevel
        End If

        currentheight = menuNode.NodeHeight + o
        If currentheight < 0 Then currentheight = 0

        If extean > 0 Then
            If o > 0 Then
                Return String.Concat("<IMG SRC=""", g, "sys/sp.gif"" ", y, " WIDTH=""", CStr(extean + 1), """ HEIGHT=""", CStr(currentheight), """ BORDER=""0"">")
            Else
                Return String.Concat("<IMG SRC=""", g, "sys/sp.gif"" ", y, " WIDTH=""", CStr(extean), """ HEIGHT=""", CStr(currentheight), """ BORDER=""0"">")
            End If
        End If

        ' A level of zero or below needs no spacer.
        Return ""

    End Function


    ''' <summary>
    ''' Appends the opening anchor for menuNode to result and writes nothing else.
    ''' </summary>
    Private Sub CreateNode(ByRef menuNode As MELDENORNode, ByRef curnr As Integer, ByRef linestyle As UTMTLineStyle, ByRef result As String, ByRef UsePics As Boolean, ByRef IsLastAllowedChild As Boolean, ByRef margins As String, ByRef splmargins As String, ByRef tlmargins As String, ByRef TDTagExtraparts As String, ByRef TextBGcolor As String, ByRef LineBGcolor As String)

        Dim iidPart As String = Nothing
        Dim nameParam As String
        Dim ExpandState As String
        Dim _url As String
        Dim _exturl As String
        Dim curdir As String

        If ak Then
            If f0c99758da041174 = "#spacer" Then
                f0c99758da041174 = ""
            End If
        End If

        ' With ak the id travels as iid=; otherwise IID is appended as is after "&".
        If Len(menuNode.IID) <> 0 Then
            If ak Then
                iidPart = String.Concat("&iid=", menuNode.IID)
            Else
                iidPart = String.Concat("&", menuNode.IID)
            End If
        End If

        If n = "Node" Then
            nameParam = ""
        Else
            nameParam = n
        End If

        ' The link carries the opposite of the current state, so clicking an expanded node
        ' collapses it.
        If menuNode.Expanded Then
            ExpandState = "Exp=N"
        Else
            ExpandState = "Exp=Y"
        End If

        _url = menuNode.URL
        _exturl = menuNode.ExtendURL

        ' At the site root ApplicationPath is "/", so it is dropped to avoid "//"; an app at
        ' "/shop" turns "/a.aspx" into "/shop/a.aspx".
        If ax.ApplicationPath = "/" Then
            curdir = ""
        Else
            curdir = ax.ApplicationPath
        End If

        If Left(_url, 1) = "/" Then _url = String.Concat(curdir, _url)
        If Left(_exturl, 1) = "/" Then _exturl = String.Concat(curdir, _exturl)

        Dim pos As Integer = InStr(_url, "~")

        ' Replacing the whole string with itself swaps any URL containing "~" for the current
        ' request path.
        If pos >= 1 Then _url = Replace(_url, _url, ax.ServerVariables("URL"))
        If InStr(_exturl, "~") >= 1 Then _exturl = Replace(_exturl, _exturl, ax.ServerVariables("URL"))

        Dim hasImgTag As Boolean = InStr(menuNode.Text, "~img") >= 1

        ' A link is written only when ar is set and the text has no "~img" marker.
        If Not (hasImgTag Or Not ar) Then
            If menuNode.Children > 0 Then
                If ak Then
                    result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", f0c99758da041174, m_strSearch, TDTagExtraparts, iidPart, "&", n, "_cs=0-", _exturl, "&", nameParam, ExpandState, LineBGcolor, """   ", margins, ">")
                Else
                    ' VB treats Nothing as an empty string here, so an empty ExtendURL also takes
                    ' the Else branch.
                    If menuNode.ExtendURL <> Nothing Then
                        If menuNode.Expanded Then
                            result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", f0c99758da041174, m_strSearch, TDTagExtraparts, "&", nameParam, ExpandState, LineBGcolor, """ >")
                        Else
                            If menuNode.URLString = "true" Then
                                If z Then
                                    result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", f0c99758da041174, m_strSearch, TDTagExtraparts, iidPart, "&", n, "_cs=0-", _exturl, "&", nameParam, ExpandState, LineBGcolor, """ >")
                                Else
                                    result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", _exturl, m_strSearch, TDTagExtraparts, iidPart, "&", nameParam, ExpandState, LineBGcolor, """ >")
                                End If
                            Else
                                If z Then
                                    result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", f0c99758da041174, m_strSearch, TDTagExtraparts, iidPart, "&", n, "_cs=1-", _exturl, "&", nameParam, ExpandState, LineBGcolor, """ >")
                                Else
                                    ' This link points straight at the extend URL, with no state
                                    ' or key parameters.
                                    result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", _exturl, """ >")
                                End If
                            End If
                        End If
                    Else
                        result = String.Concat(result, "<A ID=""", n, menuNode.Key, """ HREF=""", f0c99758da041174, m_strSearch, TDTagExtraparts, iidPart, "&", nameParam, ExpandState, LineBGcolor, """ >")
                    End If
                End If
            End If
        End If

    End Sub


End Class
