' Keeps a keyed list of tree menu nodes in display order and builds the query strings and client
' script fragments that a tree menu page uses. MELDENORNodes.Add takes a MELDENORNode and fills in
' its key, index, depth, parent and first-node link. It then inserts the node after its parent's
' existing descendants, so the collection reads parent before child. funWriteLink later follows
' those Parent links up from m_objRootNode to decide which open-branch keys go into m_strSearch.
' The public SetNav, OnePageNav and SetPath wrappers return the script or control path built by
' the private helpers. Both the node and the collection check a license in their constructors and
' throw when none is valid.
Imports System.ComponentModel
Imports Xheo.Licensing
Imports System.Web

Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' The node whose expanded state funWriteLink reports, and the start of its upward walk through
    ''' Parent links.
    ''' </summary>
    Private m_objRootNode As MELDENORNode
    ''' <summary>
    ''' Output of funWriteLink: empty, or a query string that starts with "?" and may have
    ''' m_strQueryString appended.
    ''' </summary>
    Private m_strSearch As String
    ''' <summary>
    ''' Extra query text appended to m_strSearch; funWriteLink strips one leading "&amp;" from this
    ''' field in place, so the field itself changes.
    ''' </summary>
    Private m_strQueryString As String

#Region "for back compatibility"
    ''' <summary>
    ''' Builds the query string of open branch keys into m_strSearch. A listed key is dropped
    ''' when it is m_objRootNode or one of its ancestors. It is also dropped when
    ''' m_objRootNode is collapsed and the key belongs to one of its descendants. The key of
    ''' m_objRootNode is added if it is expanded; otherwise its parent's key is added.
    ''' </summary>
    Private Sub funWriteLink(ByVal KeysList As String, ByVal FrameNameVar As String, ByVal NewURL As String)
        Dim strKeyValue As String
        Dim ArKeyList As System.Array
        Dim uTemp As MELDENORNode

        ' When _AutoMatic is True the caller's list is ignored entirely, and only the key derived
        ' from m_objRootNode below is written.
        If Me._AutoMatic = False Then

            If KeysList <> "" Then

                ' Empty entries from doubled or trailing commas are skipped by the test just
                ' below, so "A,,B," yields only A and B.
                ArKeyList = Split(KeysList, ",")

                For intArrIndex As Integer = 0 To UBound(ArKeyList)
                    If CStr(ArKeyList.GetValue(intArrIndex)) <> "" Then
                        Dim bln_OnPath As Boolean
                        Dim bln_Below As Boolean

                        bln_OnPath = False
                        bln_Below = False

                        ' Any key found on the chain from m_objRootNode up to the top is dropped
                        ' here, because that branch is re-added once after the loop from the
                        ' root's own state.
                        uTemp = Me.m_objRootNode
                        While uTemp IsNot Nothing
                            If CStr(ArKeyList.GetValue(intArrIndex)) = uTemp.Key Then
                                bln_OnPath = True
                                Exit While
                            End If
                            uTemp = uTemp.Parent
                        End While

                        uTemp = Me._Nodes(ArKeyList.GetValue(intArrIndex))

                        ' This only applies when the root is collapsed and the key sits deeper
                        ' than the root. The walk compares each ancestor, starting from the
                        ' parent, with the root key. Example: with the root at depth 1, a key at
                        ' depth 3 under it is dropped, while a depth 2 key under a sibling branch
                        ' never meets the root and is kept.
                        If Not Me.m_objRootNode.Expanded And uTemp.ExtraLevels > Me.m_objRootNode.ExtraLevels Then
                            While uTemp.Parent IsNot Nothing
                                If uTemp.Parent.Key = Me.m_objRootNode.Key Then
                                    bln_Below = True
                                    Exit While
                                End If
                                uTemp = uTemp.Parent
                            End While
                        End If

                        ' Each kept key adds one pair, so KeysList "A,B" with _MenuID "m" gives
                        ' "&m=A&m=B".
                        If bln_OnPath = False And Not bln_Below Then
                            strKeyValue = strKeyValue & "&" & Me._MenuID & "=" & CStr(ArKeyList.GetValue(intArrIndex))
                        End If
                    End If
                Next
            End If
        End If

        ' An expanded root contributes its own key so it stays open. A collapsed root contributes
        ' its parent's key so the parent stays open with the root shown shut. A collapsed root
        ' with no parent contributes nothing.
        If Me.m_objRootNode.Expanded Then
            strKeyValue = strKeyValue & "&" & Me._MenuID & "=" & Me.m_objRootNode.Key
        ElseIf Me.m_objRootNode.Parent IsNot Nothing Then
            strKeyValue = strKeyValue & "&" & Me._MenuID & "=" & Me.m_objRootNode.Parent.Key
        End If

        If Len(strKeyValue) = 0 Then
            If Me.m_objRootNode.Expanded Then
                strKeyValue = strKeyValue & "&" & Me._MenuID & "=" & Me.m_objRootNode.Key
            End If
        End If

        ' The Mid statement overwrites the first character in place, turning "&m=A&m=B" into
        ' "?m=A&m=B".
        If Left(strKeyValue, 1) = "&" Then Mid(strKeyValue, 1, 1) = "?"
        Me.m_strSearch = strKeyValue

        ' Trim is used only for the emptiness tests; the untrimmed text is what gets appended.
        ' Example: search "?m=A" with query "&x=1" gives "?m=A&x=1", and an empty search gives
        ' "?x=1".
        Select Case Trim(Me.m_strQueryString)
            Case ""
            Case Else
                If Left(Me.m_strQueryString, 1) = "&" Then Me.m_strQueryString = Mid(Me.m_strQueryString, 2)
                Select Case Trim(Me.m_strSearch)
                    Case ""
                        Me.m_strSearch = "?" & Me.m_strQueryString
                    Case Else
                        Me.m_strSearch = Me.m_strSearch & "&" & Me.m_strQueryString
                End Select
        End Select

        uTemp = Nothing
        ArKeyList = Nothing
    End Sub

    ''' <summary>
    ''' Returns a script block that navigates a named frame, but only when the page is not framed or
    ''' its parent has no nav object. A frame name ending in "#p2i" is addressed through parent. The
    ''' first character of NewLocationVar picks the mode. With "0" the bare location goes to
    ''' location.replace and NewURL is ignored. Any other value sets location.href to location plus
    ''' "?" plus NewURL. Example: "main#p2i", "1-page.aspx", "id=5" gives parent.main.location.href
    ''' = 'page.aspx?id=5'.
    ''' </summary>
    Private Function funOpenLink(ByVal FrameNameVar As String, ByVal NewLocationVar As String, ByVal NewURL As String) As String
        Dim sbNavigate As New System.Text.StringBuilder
        Dim bln_P2IOpen As Boolean
        ' The suffix test looks only at the end, but Replace removes every "#p2i" in the name.
        If Right(FrameNameVar, 4) = "#p2i" Then
            bln_P2IOpen = True
            FrameNameVar = Replace(FrameNameVar, "#p2i", "")
        Else
            bln_P2IOpen = False
        End If

        Dim strMode As String
        ' The mode is read before the markers are removed, so "0-page.aspx" gives mode "0" and
        ' location "page.aspx".
        strMode = Left(NewLocationVar, 1)
        ' Replace removes every occurrence of "0-" and "1-" anywhere in the location, not only a
        ' leading marker.
        NewLocationVar = Replace(NewLocationVar, "0-", "")
        NewLocationVar = Replace(NewLocationVar, "1-", "")


        sbNavigate.Append("<script language=javascript>")
        If strMode = "0" Then
            ' correct_frame is 1 only when parent.nav exists, so the navigation runs for a
            ' top-level page or one whose parent lacks nav.
            sbNavigate.Append("var correct_frame = 0 + (parent.nav ? 1 : 0); if (parent.location.href == self.location.href || !correct_frame){")
            If bln_P2IOpen Then
                sbNavigate.Append("parent." & FrameNameVar & ".location.replace('" & NewLocationVar & "');")
            Else
                sbNavigate.Append(FrameNameVar & ".location.replace('" & NewLocationVar & "');")
            End If

            sbNavigate.Append("}")
        Else
            sbNavigate.Append("var correct_frame = 0 + (parent.nav ? 1 : 0); if (parent.location.href == self.location.href || !correct_frame){")
            If bln_P2IOpen Then
                sbNavigate.Append("parent." & FrameNameVar & ".location.href = '" & NewLocationVar & "?" & NewURL & "';")
            Else
                sbNavigate.Append(FrameNameVar & ".location.href = '" & NewLocationVar & "?" & NewURL & "';")
            End If

            sbNavigate.Append("}")
        End If
        sbNavigate.Append("</" & "script>")
        Return sbNavigate.ToString()
    End Function

    ''' <summary>
    ''' Keeps a per-session control name under the key navKey text plus a fixed suffix. A blank
    ''' strName keeps the earlier stored choice. Path "ctl/" and name "menu" give "ctl/menu.ascx".
    ''' With nothing stored, strPath &amp; strDefault is returned without ".ascx" added.
    ''' </summary>
    Private Function funSetNav(ByVal navKey As Object, ByVal strName As String, ByVal strPath As String, ByVal strDefault As String) As String
        If strName <> "" Then
            ' The chosen name is kept under navKey's text plus the fixed suffix, so a later call
            ' with the same navKey and a blank strName returns it again.
            Me._Ses1(navKey.ToString & "udn5787b") = strName
        End If

        If Me._Ses1(navKey.ToString & "udn5787b") IsNot Nothing Then
            ' If converting the stored value to text throws, the caller gets the default path,
            ' just as when nothing is stored.
            Try
                funSetNav = strPath & Me._Ses1(navKey.ToString & "udn5787b").ToString() & ".ascx"
            Catch ex As Exception
                funSetNav = strPath & strDefault
            End Try
        Else
            funSetNav = strPath & strDefault
        End If
    End Function

    ''' <summary>
    ''' strPath is not used. The script sets a stopError handler that returns true, which makes the
    ''' browser suppress its own script error reporting for the page. onError is a separate,
    ''' differently cased variable in JavaScript.
    ''' </summary>
    Private Function funSetContentPath(ByVal strPath As String) As String
        Dim sbNavigate As New System.Text.StringBuilder
        sbNavigate.Append("<script language=javascript>")
        sbNavigate.Append("onerror = stopError;")
        sbNavigate.Append("onError = stopError;")
        sbNavigate.Append("function stopError()")
        sbNavigate.Append("{")
        sbNavigate.Append("return true;")
        sbNavigate.Append("}")
        sbNavigate.Append("</" & "script>")
        Return sbNavigate.ToString()
    End Function
#End Region

    ''' <summary>
    ''' The frame, location-with-mode-marker and query arguments go straight to funOpenLink in the
    ''' same order.
    ''' </summary>
    Public Function SetNav(ByVal frame As String, ByVal site As String, ByVal url As String) As String
        Return funOpenLink(frame, site, url)
    End Function

    ''' <summary>
    ''' Returns the same control path funSetNav builds, including its session side effect when
    ''' str_Val is not blank.
    ''' </summary>
    Public Function OnePageNav(ByVal str_Var As Object, ByVal str_Val As String, ByVal str_Path As String, ByVal str_Default As String) As String
        Return funSetNav(str_Var, str_Val, str_Path, str_Default)
    End Function

    ''' <summary>
    ''' The returned script is the same for every path.
    ''' </summary>
    Public Function SetPath(ByVal path As String) As String
        Return funSetContentPath(path)
    End Function


    ''' <summary>
    ''' Add places a node with a Relative under that parent whatever its relationship.
    ''' </summary>
    Public Enum UTMTRelationship As Integer
        ''' <summary>
        ''' This is the only member, while an unset Relationship holds 0, which names no member; Add
        ''' does not read the value.
        ''' </summary>
        utmtrSiblings = 4
    End Enum

    Public Enum UTMTStyle As Integer
        ''' <summary>
        ''' The underlying numbers, not the order of declaration, identify each style, so Standard
        ''' is 0 even though it is listed second.
        ''' </summary>
        utmtsCascading1 = 1
        Standard = 0
        Tree = 2
        Explorer = 3
    End Enum

    Public Enum UTMTLineStyle As Integer
        utmtlNone = 0
        utmtlStyle1 = 1
        ''' <summary>
        ''' None has the same value as utmtlNone, so the two names are interchangeable in
        ''' comparisons.
        ''' </summary>
        None = utmtlNone
        Normal = 2
        Indented = 3
    End Enum

End Class

''' <summary>
''' Keyed, 1-based collection of MELDENORNode in display order. The license is validated on
''' construction, and LicenseManager.Validate throws when no valid license is found.
''' </summary>
<LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class MELDENORNodes
    Inherits System.Web.UI.Page
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' A VB Collection that is 1-based and keyed by each node's Key; adding a key already present
    ''' raises an error.
    ''' </summary>
    Dim mcolNodes As Collection
    ''' <summary>
    ''' Despite its name, this holds the most recently added node between calls, and Add reuses it
    ''' as a scan cursor. A node with a Relative needs its parent added first, so this is already
    ''' set when that branch reads it.
    ''' </summary>
    Dim mnodRoot As MELDENORNode
    Private m_License As License = Nothing
    ''' <summary>
    ''' The collection is created before the license check, and LicenseManager.Validate throws when
    ''' no valid license is found.
    ''' </summary>
    Sub New()
        MyBase.New()
        Class_Initialize()
        m_License = LicenseManager.Validate(GetType(MELDENORNodes), Me)
    End Sub

    ''' <summary>
    ''' Releases the license after base disposal and clears it, so a second call does not dispose it
    ''' again.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not (m_License Is Nothing) Then
            m_License.Dispose()
            m_License = Nothing
        End If
    End Sub

    Public Function Add(ByVal objNode As MELDENORNode) As MELDENORNode
        Dim intSource As Integer
        Dim intInverse As Integer
        Dim udnTest As MELDENORNode = New MELDENORNode
        Dim udnKey As MELDENORNode
        Dim nodParent As MELDENORNode

        ' udnTest now refers to the caller's own node, so every change below is visible through
        ' the caller's reference.
        udnTest = objNode
        ' A blank or all-space key becomes the 1-based position it would take when appended, so
        ' the third node gets "3". An explicit key "3" used earlier would then collide and make
        ' the Collection add fail.
        Select Case Trim(objNode.Key)
            Case ""
                udnTest.Key = CStr(mcolNodes.Count + 1)
        End Select

        ' Index records order of addition, count plus one at that moment; nodes inserted mid-list
        ' do not renumber the others.
        udnTest.Index = mcolNodes.Count + 1
        ' The "#TV#" placeholder becomes the key, so "page.aspx?id=#TV#" with key "7" turns into
        ' "page.aspx?id=7".
        udnTest.URLString = Replace(udnTest.URLString, "#TV#", udnTest.Key)
        If mcolNodes.Count > 0 Then
            ' Root points at whichever node sits at position 1; the first node added gets no Root.
            udnTest.Root = mcolNodes(1)
        End If

        ' With no Relative the node is appended at the end. With a Relative the parent must
        ' already be in the collection, or the lookup raises an error, and the node is placed
        ' under that parent whatever its relationship, so a later node can be placed after it.
        Select Case udnTest.Relative
            Case ""
                mcolNodes.Add(udnTest, udnTest.Key)
            Case Else
                nodParent = mcolNodes.Item(udnTest.Relative)

                With nodParent
                    ' Children counts direct children, while Child keeps only the first one
                    ' because it is set when the count reaches 1.
                    .Children += 1
                    ' Depth is one more than the parent's, so top-level nodes stay at 0 and their
                    ' children get 1.
                    udnTest.ExtraLevels = nodParent.ExtraLevels + 1
                    udnTest.Parent = nodParent

                    If nodParent.Children = 1 Then
                        .Child = udnTest
                    End If
                End With

                Select Case udnTest.Relationship

                    Case Else

                        ' Two fast paths compare against the last node added. A sibling of it, or
                        ' a first child of it, goes right after it. Neither case can have
                        ' descendants of that node in the way, since children are always added
                        ' after their parent.
                        If udnTest.Relative = mnodRoot.Relative Then
                            mcolNodes.Add(udnTest, udnTest.Key, , mnodRoot.Key)
                        ElseIf udnTest.Relative = mnodRoot.Key Then
                            mcolNodes.Add(udnTest, udnTest.Key, , mnodRoot.Key)
                        Else
                            ' find the last node with the same parent
                            For intInverse = mcolNodes.Count To 1 Step -1
                                mnodRoot = mcolNodes(intInverse)
                                If mnodRoot.Relative = udnTest.Relative Then
                                    Exit For
                                End If
                            Next

                            ' A For loop that runs to completion leaves its counter one step past
                            ' the end, so 0 here means no earlier sibling exists and the parent
                            ' becomes the anchor.
                            If intInverse = 0 Then
                                mnodRoot = mcolNodes.Item(udnTest.Relative)
                            End If

                            ' A childless sibling is the end of its own branch, so the new node
                            ' goes right after it; the parent itself never takes this path because
                            ' its Children was just incremented.
                            If mnodRoot.Children = 0 Then
                                mcolNodes.Add(udnTest, udnTest.Key, , mnodRoot.Key)
                            ElseIf intInverse <> 0 Then
                                ' Adds in the correct order
                                intInverse += 1
                                ' Steps past the sibling's descendants until a node no deeper than
                                ' the new one appears. Example: with order A(0), B(1 under A), C(2
                                ' under B), D(0), adding E under A stops at D, giving A, B, C, E,
                                ' D.
                                For intSource = intInverse To mcolNodes.Count
                                    mnodRoot = mcolNodes(intSource)
                                    If mnodRoot.ExtraLevels <= udnTest.ExtraLevels Then
                                        Exit For
                                    End If
                                Next

                                ' When no stopping node was found the counter ends at Count plus
                                ' one, and the cursor holds the last item, so the node is appended
                                ' after it; otherwise it goes before the node that ends the
                                ' subtree.
                                If mcolNodes.Count = intSource - 1 Then
                                    mcolNodes.Add(udnTest, udnTest.Key, , mnodRoot.Key)
                                Else
                                    mcolNodes.Add(udnTest, udnTest.Key, mnodRoot.Key)
                                End If
                            Else
                                mcolNodes.Add(udnTest, udnTest.Key, , mnodRoot.Key)
                            End If
                        End If
                End Select

        End Select

        ' Saving the new node here is what lets the next Add use the sibling and child fast paths.
        mnodRoot = udnTest
        Add = udnTest
        udnTest = Nothing
        nodParent = Nothing
        udnKey = Nothing
        ' objNode is passed ByVal, so clearing it affects only this method's copy of the
        ' reference, not the caller's.
        objNode = Nothing
    End Function

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As MELDENORNode
        Get
            ' Accepts either a 1-based position or a key; a missing key or an out-of-range
            ' position raises an error from the Collection.
            Item = mcolNodes(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mcolNodes.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mcolNodes.GetEnumerator
    End Function

    Public Sub Remove(ByRef vntIndexKey As String)
        ' Only the collection entry goes; the parent's Children and Child, the other nodes' Index
        ' values, and any children's Parent links are left unchanged.
        mcolNodes.Remove(vntIndexKey)
    End Sub

    Private Sub Class_Initialize()
        mcolNodes = New Collection
    End Sub

    ''' <summary>
    ''' Breaks the Root, Parent and Child links between nodes and drops the list, after which Add,
    ''' Count, Item and enumeration can no longer be used.
    ''' </summary>
    Friend Sub Class_Terminate()
        Dim udnTemp As MELDENORNode

        For Each udnTemp In mcolNodes
            udnTemp.Class_Terminate()
        Next
        If Not mnodRoot Is Nothing Then mnodRoot.Class_Terminate()
        mnodRoot = Nothing
        mcolNodes = Nothing
        udnTemp = Nothing

    End Sub

End Class

''' <summary>
''' Holds one menu node's display settings and its tree links (Parent, first Child, Root, depth and
''' child count), which MELDENORNodes.Add fills in; each node checks the license when constructed.
''' </summary>
<LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class MELDENORNode
    Inherits System.Web.UI.Page

    Private m_License As License = Nothing
    Sub New()
        MyBase.New()
        m_License = LicenseManager.Validate(GetType(MELDENORNode), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not (m_License Is Nothing) Then
            m_License.Dispose()
            m_License = Nothing
        End If
    End Sub

    'Code list

    '/////////////////////////////colnode///////////////////////////
    'For MELDENORNode
    'Node???unique key
    Private mstrKey As String
    'Node???text
    Private bsText As String
    'Node???image
    Private bsImage As String
    'node over image
    Private bsOverImage As String
    'Node???URL
    Private strURL As String
    'Node???target
    Private bsTarget As String
    'Node???tooltip
    Private bsToolTipText As String
    'Relationship
    Private mintRelationship As MELDENORTreeMenu.UTMTRelationship
    'Current node???relative node???key value (for child node)
    Private mstrRelative As String
    'ExpandedImage path
    Private strExpandedImage As String

    Private strBackColor As String

    Private strBackColorExpand As String

    Private StrCSSText As String

    Private strIID As String

    Private strBgColorMouseOver As String

    Private strExtendURL As String

    Private strLinkAnchor As String

    Private mstrFullPath As String

    Private strForeColor As String


    ''' <summary>
    ''' Depth below the top level, set by MELDENORNodes.Add and compared by funWriteLink to find
    ''' descendants of a collapsed node.
    ''' </summary>
    Private intExtraLevels As Int32


    ''' <summary>
    ''' Count of direct children, incremented by MELDENORNodes.Add and not reduced by Remove.
    ''' </summary>
    Private mintChildren As Integer

    Private bln_Expanded As Boolean

    ''' <summary>
    ''' Link text in which Add replaces "#TV#" with the node's key.
    ''' </summary>
    Private strReturnURL As String


    ''' <summary>
    ''' The node named by Relative, set when the node is added.
    ''' </summary>
    Private mnodParent As MELDENORNode


    ''' <summary>
    ''' The first child only; later children are reached through the collection order.
    ''' </summary>
    Private mnodChild As MELDENORNode


    Private mnodRoot As MELDENORNode


    Private mnodChildObject As MELDENORNode

    Private blnCollapsed As Boolean

    Private intTemp As Integer

    ''' <summary>
    ''' Position at the time of adding, not the current display position.
    ''' </summary>
    Private intIndex As Integer

    Private strCSSTd As String

    Private strBackground As String

    Private strAltBgColor As String

    Private strMember As String

    Dim intLevelIndex As Int32
    Dim intMouseOVerChg As Integer

    ' Margin widens the node's indent and Rows heightens its line, in pixels; the designer keeps
    ' them in m_ts and m_rh. MarkCurrent marks the node of the current page.
    Public Margin As Integer
    Public Rows As Integer
    Public MarkCurrent As Boolean

    Friend Property LevelIndex() As Integer
        Get
            LevelIndex = intLevelIndex
        End Get
        Set(ByVal Value As Integer)
            intLevelIndex = Value
        End Set
    End Property

    Friend Property MouseOverChange() As Integer
        Get
            MouseOverChange = intMouseOVerChg
        End Get
        Set(ByVal Value As Integer)
            intMouseOVerChg = Value
        End Set
    End Property
    Public Property Member() As String
        Get
            Member = strMember
        End Get
        Set(ByVal Value As String)
            strMember = Value
        End Set
    End Property

    Public Property AltBgColor() As String
        Get
            AltBgColor = strAltBgColor
        End Get
        Set(ByVal Value As String)
            strAltBgColor = Value
        End Set
    End Property

    Public Property Background() As String
        Get
            Background = strBackground
        End Get
        Set(ByVal Value As String)
            strBackground = Value
        End Set
    End Property


    Public Property LinkAnchor() As String
        Get
            LinkAnchor = strLinkAnchor
        End Get
        Set(ByVal Value As String)
            strLinkAnchor = Value
        End Set
    End Property

    Public Property IID() As String
        Get
            IID = strIID
        End Get
        Set(ByVal Value As String)
            strIID = Value
        End Set
    End Property

    Public Property ExtendURL() As String
        Get
            ExtendURL = strExtendURL
        End Get
        Set(ByVal Value As String)
            strExtendURL = Value
        End Set
    End Property


    Public Property BgColorMouseOver() As String
        Get
            BgColorMouseOver = strBgColorMouseOver
        End Get
        Set(ByVal Value As String)
            strBgColorMouseOver = Value
        End Set
    End Property


    Public Property BgColor() As String
        Get
            BgColor = strBackColor
        End Get
        Set(ByVal Value As String)
            strBackColor = Value
        End Set
    End Property

    Public Property BgColorExpand() As String
        Get
            BgColorExpand = strBackColorExpand
        End Get
        Set(ByVal Value As String)
            strBackColorExpand = Value
        End Set
    End Property

    Public Property CSSText() As String
        Get
            CSSText = StrCSSText
        End Get
        Set(ByVal Value As String)
            StrCSSText = Value
        End Set
    End Property

    Public Property URLString() As String
        Get
            URLString = strReturnURL
        End Get
        Set(ByVal Value As String)
            strReturnURL = Value
        End Set
    End Property


    Friend Property Collapsed() As Boolean
        Get
            Collapsed = blnCollapsed
        End Get
        Set(ByVal Value As Boolean)
            blnCollapsed = Value
        End Set
    End Property

    Friend Property TempIndex() As Integer
        Get
            Return intTemp
        End Get
        Set(ByVal Value As Integer)
            intTemp = Value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Index = intIndex
        End Get
        Set(ByVal Value As Integer)
            intIndex = Value
        End Set
    End Property


    Public Property Child() As MELDENORNode
        Get
            Child = mnodChild
        End Get
        Set(ByVal Value As MELDENORNode)
            mnodChild = Value
        End Set
    End Property


    Public Property Parent() As MELDENORNode
        Get
            Parent = mnodParent
        End Get
        Set(ByVal Value As MELDENORNode)
            mnodParent = Value
        End Set
    End Property


    Public Property Root() As MELDENORNode
        Get
            Root = mnodRoot
        End Get
        Set(ByVal Value As MELDENORNode)
            mnodRoot = Value
        End Set
    End Property


    Public Property Expanded() As Boolean
        Get
            Expanded = bln_Expanded
        End Get
        Set(ByVal Value As Boolean)
            bln_Expanded = Value
        End Set
    End Property

    Public Property CSSTd() As String
        Get
            CSSTd = strCSSTd
        End Get
        Set(ByVal Value As String)
            strCSSTd = Value
        End Set
    End Property


    Public Property ExpandedImage() As String
        Get
            ExpandedImage = strExpandedImage
        End Get
        Set(ByVal Value As String)
            strExpandedImage = Value
        End Set
    End Property
    Public Property FullPath() As String
        Get
            FullPath = mstrFullPath
        End Get
        Set(ByVal Value As String)
            mstrFullPath = Value
        End Set
    End Property
    Public Property ForeColor() As String
        Get
            ForeColor = strForeColor
        End Get
        Set(ByVal Value As String)
            strForeColor = Value
        End Set
    End Property


    ''' <summary>
    ''' Friend so that only code in this assembly can change the depth that Add computes.
    ''' </summary>
    Friend Property ExtraLevels() As Int32
        Get
            ExtraLevels = intExtraLevels
        End Get
        Set(ByVal Value As Int32)
            intExtraLevels = Value
        End Set
    End Property


    Public Property Children() As Integer
        Get
            Children = mintChildren
        End Get
        Set(ByVal Value As Integer)
            mintChildren = Value
        End Set
    End Property


    Public Property Target() As String
        Get
            Target = bsTarget
        End Get
        Set(ByVal Value As String)
            bsTarget = Value
        End Set
    End Property

    Public Property URL() As String
        Get
            URL = strURL
        End Get
        Set(ByVal Value As String)
            strURL = Value
        End Set
    End Property


    Public Property Image() As String
        Get
            Image = bsImage
        End Get
        Set(ByVal Value As String)
            bsImage = Value
        End Set
    End Property


    Public Property OverImage() As String
        Get
            OverImage = bsOverImage
        End Get
        Set(ByVal Value As String)
            bsOverImage = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Text = bsText
        End Get
        Set(ByVal Value As String)
            bsText = Value
        End Set
    End Property

    ''' <summary>
    ''' The Collection keeps the key given when the node was added, so changing Key afterwards does
    ''' not change how Item or Remove find the node.
    ''' </summary>
    Public Property Key() As String
        Get
            Key = mstrKey
        End Get
        Set(ByVal Value As String)
            mstrKey = Value
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            ToolTipText = bsToolTipText
        End Get
        Set(ByVal Value As String)
            bsToolTipText = Value
        End Set
    End Property

    Public Property Relationship() As MELDENORTreeMenu.UTMTRelationship
        Get
            Relationship = mintRelationship
        End Get
        Set(ByVal Value As MELDENORTreeMenu.UTMTRelationship)
            mintRelationship = Value
        End Set
    End Property

    ''' <summary>
    ''' The key of the parent node; it must already be in the collection when this node is added,
    ''' and an empty value makes the node top-level.
    ''' </summary>
    Public Property Relative() As String
        Get
            Relative = mstrRelative
        End Get
        Set(ByVal Value As String)
            mstrRelative = Value
        End Set
    End Property

    ' Setting the objects to Nothing to remove a reference
    Friend Sub Class_Terminate()
        ' Clears the node references so node objects no longer point at one another.
        mnodRoot = Nothing
        mnodParent = Nothing
        mnodChild = Nothing
    End Sub
End Class
