' Builds HTML pieces for one node of a tree menu: a spacer image that indents the node by its
' level, and the opening anchor tag of the link that expands or collapses it. ExpandLink puts
' together the link's address from the linkPage field, the current request's application path and
' URL, the node's own URLs and flags, and the menu id. It appends its output to the caller's
' result string instead of returning it. Both methods read control-wide fields such as
' _CellPadding, _MenuID and _WebsiteRequest.
Imports System.Web.HttpUtility
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports Xheo.Licensing


Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl
    ''' <summary>
    ''' Base page for expand links; ExpandLink empties it for good when it holds "#spacer" and
    ''' UseIID is on.
    ''' </summary>
    Dim linkPage As String
    ''' <summary>
    ''' GetImgHTML uses the node's level without the lower bound of zero only when this and
    ''' rawLevelOn are both true.
    ''' </summary>
    Dim rawLevelAllowed As Boolean
    Dim rawLevelOn As Boolean

    ''' <summary>
    ''' Builds the spacer image that indents a node by its level, e.g. level 3, CellPadding 2, NodeHeight 16
    ''' gives WIDTH 4, HEIGHT 18.
    ''' </summary>
    Private Function GetImgHTML(ByRef menuNode As MELDENORNode) As String
        Dim currentheight As Integer
        Dim level As Integer = menuNode.NodeLevel
        If level < 0 Then level = 0

        ' The raw level may be negative, but any level of zero or below still yields no spacer.
        If rawLevelAllowed And rawLevelOn Then
            level = menuNode.NodeLevel
        End If

        ' For example, NodeHeight 16 with CellPadding -20 gives -4, which is raised to 0.
        currentheight = menuNode.NodeHeight + _CellPadding
        If currentheight < 0 Then currentheight = 0

        If level > 0 Then
            ' Positive padding adds one pixel of width: level 2, CellPadding 0, NodeHeight 16
            ' gives WIDTH 2, HEIGHT 16.
            If _CellPadding > 0 Then
                Return String.Concat("<IMG SRC=""", _ImageFileBasePath, "sys/sp.gif"" ", _Align, " WIDTH=""", CStr(level + 1), """ HEIGHT=""", CStr(currentheight), """ BORDER=""0"">")
            Else
                Return String.Concat("<IMG SRC=""", _ImageFileBasePath, "sys/sp.gif"" ", _Align, " WIDTH=""", CStr(level), """ HEIGHT=""", CStr(currentheight), """ BORDER=""0"">")
            End If
        End If

        ' A level of zero or below needs no spacer.
        Return ""

    End Function


    ''' <summary>
    ''' Appends to result and writes nothing when the node has no children. All arguments are passed
    ''' ByRef.
    ''' </summary>
    Private Sub ExpandLink(ByRef menuNode As MELDENORNode, ByRef curnr As Integer, ByRef linestyle As UTMTLineStyle, ByRef result As String, ByRef UsePics As Boolean, ByRef IsLastAllowedChild As Boolean, ByRef extraAttributes As String, ByRef splmargins As String, ByRef tlmargins As String, ByRef extraQuery As String, ByRef TextBGcolor As String, ByRef stateSuffix As String)

        Dim iidPart As String = Nothing
        Dim nameParam As String
        Dim ExpandState As String
        Dim _url As String
        Dim _exturl As String
        Dim appPath As String

        If UseIID Then
            If linkPage = "#spacer" Then
                linkPage = ""
            End If
        End If

        ' With UseIID the id travels as iid=; otherwise IID is appended as is after "&".
        If Len(menuNode.IID) <> 0 Then
            If UseIID Then
                iidPart = String.Concat("&iid=", menuNode.IID)
            Else
                iidPart = String.Concat("&", menuNode.IID)
            End If
        End If

        ' The query key is nameParam followed by ExpandState, so MenuID "Side" gives "SideExp=Y",
        ' and MenuID "Node" gives just "Exp=Y".
        If _MenuID = "Node" Then
            nameParam = ""
        Else
            nameParam = _MenuID
        End If

        ' The link asks for the opposite of the current state, so clicking an expanded node
        ' collapses it.
        If menuNode.Expanded Then
            ExpandState = "Exp=N"
        Else
            ExpandState = "Exp=Y"
        End If

        _url = menuNode.URL
        _exturl = menuNode.ExtendURL

        ' A root application path becomes empty so that "/" + "/page.aspx" does not become
        ' "//page.aspx". Under "/shop" the result is "/shop/page.aspx".
        If _WebsiteRequest.ApplicationPath = "/" Then
            appPath = ""
        Else
            appPath = _WebsiteRequest.ApplicationPath
        End If

        If Left(_url, 1) = "/" Then _url = String.Concat(appPath, _url)
        If Left(_exturl, 1) = "/" Then _exturl = String.Concat(appPath, _exturl)

        ' Replacing the string with itself swaps the whole URL for the current request's URL
        ' whenever it holds a "~".
        If InStr(_url, "~") >= 1 Then _url = Replace(_url, _url, _WebsiteRequest.ServerVariables("URL"))
        If InStr(_exturl, "~") >= 1 Then _exturl = Replace(_exturl, _exturl, _WebsiteRequest.ServerVariables("URL"))

        Dim hasImgTag As Boolean = InStr(menuNode.Text, "~img") >= 1

        ' A link is written only when PlusMinus is set and the text has no "~img" marker.
        If Not (hasImgTag Or Not _PlusMinus) Then
            If menuNode.Children > 0 Then
                If UseIID Then
                    result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", linkPage, m_strSearch, extraQuery, iidPart, "&", _MenuID, "_cs=0-", _exturl, "&", nameParam, ExpandState, stateSuffix, """   ", extraAttributes, ">")
                Else
                    ' In VB an empty string also equals Nothing, so an empty ExtendURL takes the
                    ' Else branch too.
                    If menuNode.ExtendURL <> Nothing Then
                        If menuNode.Expanded Then
                            result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", linkPage, m_strSearch, extraQuery, "&", nameParam, ExpandState, stateSuffix, """ >")
                        Else
                            ' URLString "true" gives the _cs=0- prefix in frameset mode, and any
                            ' other value gives _cs=1-.
                            If menuNode.URLString = "true" Then
                                If _FrameSet Then
                                    result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", linkPage, m_strSearch, extraQuery, iidPart, "&", _MenuID, "_cs=0-", _exturl, "&", nameParam, ExpandState, stateSuffix, """ >")
                                Else
                                    result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", _exturl, m_strSearch, extraQuery, iidPart, "&", nameParam, ExpandState, stateSuffix, """ >")
                                End If
                            Else
                                If _FrameSet Then
                                    result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", linkPage, m_strSearch, extraQuery, iidPart, "&", _MenuID, "_cs=1-", _exturl, "&", nameParam, ExpandState, stateSuffix, """ >")
                                Else
                                    ' Outside a frameset, the link goes straight to the extended
                                    ' URL with no expand state or query added.
                                    result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", _exturl, """ >")
                                End If
                            End If
                        End If
                    Else
                        result = String.Concat(result, "<A ID=""", _MenuID, menuNode.Key, """ HREF=""", linkPage, m_strSearch, extraQuery, iidPart, "&", nameParam, ExpandState, stateSuffix, """ >")
                    End If
                End If
            End If
        End If

    End Sub


End Class
