Imports System.Text
Imports System.Web.SessionState

Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

#Region " Private Objects "
    'the collection of nodes 
    Private m_objNodes As MELDENORNodes
    'the top node to begin drawing from 
    Private m_objRootNode As MELDENORNode
    ''' <summary>
    ''' When True, BuildSearch skips carrying the other open keys and writes only the entry for the
    ''' clicked node.
    ''' </summary>
    Private m_blnSaveChanges As Boolean
    ''' <summary>
    ''' m_strSearch holds the query BuildSearch leaves for the link builders, and m_strParamName is
    ''' the name each key is written under.
    ''' </summary>
    Private m_strSearch, m_strQueryString, m_strParamName As String
    ''' <summary>
    ''' GetNavPage indexes this session without a null check, so it must be set before OnePageNav is
    ''' called.
    ''' </summary>
    Private m_sesCurrent As HttpSessionState
#End Region


#Region "NAV Functions.. "

    ''' <summary>
    ''' Builds the query for a link on m_objRootNode. Each open key in strCurrent is kept unless it
    ''' is the root node or one of its ancestors, or lies below a collapsed root. Then the root's
    ''' key is added if it is expanded, otherwise its parent's key. For example, with MenuID "M",
    ''' strCurrent ",A,B", B a child of A, and B flipped to expanded: both keys are dropped and the
    ''' result is "?sM=B". Since DrawMenu opens every ancestor of each key, A stays open.
    ''' </summary>
    Private Sub BuildSearch(ByVal strCurrent As String, ByVal frm As String, ByVal tClass As String)
        Dim strID As String
        Dim n As Integer
        Dim tS As Array
        Dim nk As MELDENORNode
        Dim blnFound, blnAbove As Boolean

        If m_blnSaveChanges = False Then
            If strCurrent <> "" Then
                tS = Split(strCurrent, ",")
                For n = 0 To UBound(tS)
                    If CStr(tS(n)) <> "" Then
                        blnFound = False
                        blnAbove = False
                        nk = m_objRootNode
                        Do While Not nk Is Nothing
                            If CStr(tS(n)) = nk.Key Then
                                blnFound = True
                                Exit Do
                            End If
                            nk = nk.Parent
                        Loop
                        nk = m_objNodes.Item(tS(n))
                        ' When the root is collapsed, any open key below it is dropped, so closing
                        ' a node also closes its open descendants.
                        If Not m_objRootNode.Expanded And nk.NodeDepth > m_objRootNode.NodeDepth Then
                            Do While Not nk.Parent Is Nothing
                                If nk.Parent.Key = m_objRootNode.Key Then
                                    blnAbove = True
                                    Exit Do
                                End If
                                nk = nk.Parent
                            Loop
                        End If
                        If blnFound = False And Not blnAbove Then
                            strID = strID & "&" & m_strParamName & "=" & CStr(tS(n))
                        End If
                    End If
                Next
            End If
        End If

        If m_objRootNode.Expanded Then
            strID = strID & "&" & m_strParamName & "=" & m_objRootNode.Key
        ElseIf Not m_objRootNode.Parent Is Nothing Then
            strID = strID & "&" & m_strParamName & "=" & m_objRootNode.Parent.Key
        End If

        If Len(strID) = 0 Then
            If m_objRootNode.Expanded Then
                strID = strID & "&" & m_strParamName & "=" & m_objRootNode.Key
            End If
        End If

        ' Turns the leading "&" into "?", so "&sM=A&sM=B" becomes "?sM=A&sM=B".
        If Left(strID, 1) = "&" Then
            Mid(strID, 1, 1) = "?"
        End If
        m_strSearch = strID

        ' Extra query text is appended, or becomes the whole query when there are no keys. The
        ' leading "&" is trimmed in the field itself, so the trim persists for later calls.
        If Trim(m_strQueryString) <> "" Then
            If Left(m_strQueryString, 1) = "&" Then
                m_strQueryString = Mid(m_strQueryString, 2)
            End If
            If Trim(m_strSearch) = "" Then
                m_strSearch = "?" & m_strQueryString
            Else
                m_strSearch = m_strSearch & "&" & m_strQueryString
            End If
        End If

        nk = Nothing
        tS = Nothing
    End Sub
#End Region

#Region "imagechanger function.. "
    Public Function OnePageNav(ByVal str_Var As Object, ByVal str_Val As String, ByVal str_Path As String, ByVal str_Default As String) As String
        Return GetNavPage(str_Var, str_Val, str_Path, str_Default)
    End Function

    ''' <summary>
    ''' Stores a requested page name in session under str_Var plus a fixed suffix, then returns
    ''' str_Path, the stored name and ".ascx". If nothing is stored, the check fails or reading
    ''' throws, it returns str_Path and str_Default instead. Because the stored name persists, a
    ''' later call with an empty str_Val returns the same page. For example, "ctl/" and "news" give
    ''' "ctl/news.ascx".
    ''' </summary>
    Private Function GetNavPage(ByVal str_Var As Object, ByVal str_Val As String, ByVal str_Path As String, ByVal str_Default As String) As String
        Dim strRetVal As String
        'remember the page that was asked for
        If str_Val <> "" AndAlso StaysInPath(str_Val) Then
            m_sesCurrent(str_Var.ToString & "udn5787b") = str_Val
        End If
        If Not m_sesCurrent(str_Var.ToString & "udn5787b") Is Nothing Then
            Try
                Dim strPage As String = m_sesCurrent(str_Var.ToString & "udn5787b").ToString
                If StaysInPath(strPage) Then
                    strRetVal = str_Path & strPage & ".ascx"
                Else
                    strRetVal = str_Path & str_Default
                End If
            Catch exOP As Exception
                strRetVal = str_Path & str_Default
            End Try
        Else
            strRetVal = str_Path & str_Default
        End If
        Return strRetVal
    End Function

    ''' <summary>
    ''' Rejects any segment, split on "/" or "\", that is not empty but consists only of spaces and
    ''' dots. So "a/../b" and "a/./b" fail, while "a//b" passes because empty segments are skipped.
    ''' </summary>
    Private Shared Function StaysInPath(ByVal strPage As String) As Boolean
        Dim strPart As String
        For Each strPart In strPage.Split("/"c, "\"c)
            If strPart.Length > 0 AndAlso strPart.Trim(" "c, "."c).Length = 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function SetNav(ByVal frame As String, ByVal site As String, ByVal url As String) As String
        Return BuildNav(frame, site, url)
    End Function

    ''' <summary>
    ''' A frame name ending in "#p2i" assigns location.href instead of calling location.replace. A
    ''' site starting "0-" gets "?" and url appended, and any other site is used alone once the
    ''' prefix is stripped. For example, "0-page.aspx" with "x=1" gives "page.aspx?x=1". The script
    ''' navigates only when the page is not framed or the parent has no nav.
    ''' </summary>
    Private Function BuildNav(ByVal frame As String, ByVal site As String, ByVal url As String) As String

        Dim sjs As StringBuilder = New StringBuilder

        Dim strQueryMode As String
        Dim blnPageToImage As Boolean
        If Right(frame, 4) = "#p2i" Then
            blnPageToImage = True
            frame = Replace(frame, "#p2i", "")
        Else
            blnPageToImage = False
        End If
        strQueryMode = Left(site, 1)
        If Left(site, 2) = "0-" Or Left(site, 2) = "1-" Then site = Mid(site, 3)

        sjs.Append("<script language=javascript>")
        If strQueryMode = "0" Then
            sjs.Append("var correct_frame = 0 + (parent.nav ? 1 : 0); if (parent.location.href == self.location.href || !correct_frame){")
            If blnPageToImage Then
                sjs.Append("parent." & frame & ".location.href = '" & site & "?" & url & "';")
            Else
                sjs.Append("parent." & frame & ".location.replace('" & site & "?" & url & "');")
            End If
            sjs.Append("}")
        Else
            sjs.Append("var correct_frame = 0 + (parent.nav ? 1 : 0); if (parent.location.href == self.location.href || !correct_frame){")
            If blnPageToImage Then
                sjs.Append("parent." & frame & ".location.href = '" & site & "';")
            Else
                sjs.Append("parent." & frame & ".location.replace('" & site & "');")
            End If
            sjs.Append("}")
        End If

        sjs.Append("</")
        sjs.Append("script>")
        Return sjs.ToString
    End Function

    Public Function SetIframe(ByVal devsite As String, ByVal site As String, ByVal url As String) As String
        Return BuildIframe(devsite, site, url)
    End Function

    ''' <summary>
    ''' Follows the same prefix rule but returns a bare URL. An empty site after stripping falls
    ''' back to devsite, and because the mode is read before stripping, "0-" still appends the
    ''' query.
    ''' </summary>
    Private Function BuildIframe(ByVal devsite As String, ByVal site As String, ByVal url As String) As String

        Dim sjs As StringBuilder = New StringBuilder

        Dim strQueryMode As String

        strQueryMode = Left(site, 1)
        If Left(site, 2) = "0-" Or Left(site, 2) = "1-" Then site = Mid(site, 3)
        If site = "" Then
            site = devsite
        End If

        If strQueryMode = "0" Then
            sjs.Append(site & "?" & url)
        Else
            sjs.Append(site)
        End If

        Return sjs.ToString
    End Function
#End Region

#Region "reporting working directory path "
    Public Function SetPath(ByVal path As String) As String
        Return BuildPath(path)
    End Function

    ''' <summary>
    ''' Emits a script that sets m_path and installs an error handler that returns true while m_err
    ''' is true, which stops the browser reporting script errors.
    ''' </summary>
    Private Function BuildPath(ByVal path As String) As String
        Dim sjs As StringBuilder = New StringBuilder
        With sjs
            .Append("<script language=javascript>")
            .Append("var m_path = """ & path & """; var m_design = false; var m_err = true;")
            .Append("onerror = stopError;")
            .Append("onError = stopError;")
            .Append("function stopError(){")
            .Append("if(m_err == true)")
            .Append("{")
            .Append("return true;")
            .Append("}")
            .Append("}")
            .Append("</script>")
        End With

        Return sjs.ToString
    End Function
#End Region

    ''' <summary>
    ''' DoMenuItemTxt treats None as drawing no lines, which routes parent nodes with CountLines 0
    ''' to their own branch.
    ''' </summary>
    Public Enum UTMTLineStyle
        TreeLines = 0
        RootLines = 1
        None = 2
        gcST_PERIOD = 3
    End Enum
    ''' <summary>
    ''' Only Selected is tested in the code shown; it makes DoMenuItemTxt set SelectedStyle.
    ''' </summary>
    Public Enum UTMTStyle
        PictureText = 1
        NodeMenu = 2
        gcST_CUSTOM = 3
        Selected = 4
    End Enum
    Public Enum UTMTRelationship
        Child = 4
    End Enum


End Class
