Option Explicit On 

Imports CalveTra
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.SessionState
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports Xheo.Licensing

<LicenseProvider(GetType(ExtendedLicenseProvider)), _
 ToolboxData("<{0}:MELDENORTreeMenu runat=server></{0}:MELDENORTreeMenu>")> _
Partial Public Class MELDENORTreeMenu
    Inherits System.Web.UI.WebControls.WebControl

    Dim _License As System.ComponentModel.License = Nothing

    Private _UserNodeIndex As Integer
    Private _Nodes As MELDENORNodes
    Private _Node As MELDENORNode
    Private _SNode As MELDENORNode
    Private _MemberString As String
    Private _WebImages As String
    Private _Separator As String

    Private _AutoMatic As Boolean
    Private _CSSClass As String
    Private _AutoExpand As Boolean
    Private _TreeMenuStyle As UTMTStyle = UTMTStyle.Standard
    Private _LineStyle As UTMTLineStyle = UTMTLineStyle.Normal
    Private _NodeStyle As UTMTLineStyle = UTMTLineStyle.Normal
    Private _CheckFirst As Boolean

    Private _Query As String
    Private _SesVariable As String
    Private _GlobalVariable As String
    Private _MenuID As String
    Private _TreeSpace As Integer
    Private _RowHeight As Integer

    Private _DHTML As Boolean
    Private _IsNN4 As Boolean
    Private _KeepMenu As Boolean
    Private _IsIE As Boolean

    Private _CellSpace As Integer
    Private _CellPad As Integer
    Private _TbWidth As String
    Private _TbHeight As String
    Private _TbColor As String
    Private _TbTotal As String
    Private _FrameSet As Boolean
    Private _Content As String
    Private _PlusMinus As Boolean
    Private _ShowImages As Boolean
    Private _ImageWidth As Integer
    Private _ImageHeight As Integer

    Private _Js As String
    Private _Level As Integer

    Private _CurrentColor As String
    Private _BackColor As String
    Private _NonLinkColor As String
    Private _HilightColor As String
    Private _Browser As String = "NN4"
    Private _ActiveClass As String = "Active"

    Private _Design As Boolean
    Private _CssFile As String
    Private _MySrc As String
    Private _AllNodesVisible As Boolean
    Private _TbAlign As String

    Private _js_E As String
    Private _im As String
    Private _furn As String
    Private _AlignMarker As String
    Private _RightEdge As Boolean
    Private _MenuTarget As String
    Private _Trans As Boolean = False
    Private _I_LPosition As String
    Private _I_Link As Boolean
    Private _Link As Boolean
    Private _TbAlignRe As String = ""

    Private _QueryFlags As String
    Private _Hilight As Boolean
    Private _DownHilight As Boolean
    Private _DownColor As Boolean
    Private _WinOpen As Boolean
    Private _UpdateTree As Boolean

    Private _w As HtmlTextWriter
    Private _Rq As HttpRequest
    ''' <summary>
    ''' Field initializers run when the control is constructed, so the context and session are
    ''' those of the request that creates it. With no current request, as when a designer
    ''' places the control, both stay Nothing.
    ''' </summary>
    Private _Ctxt As HttpContext = HttpContext.Current
    Private _Ses1 As HttpSessionState = If(_Ctxt Is Nothing, Nothing, _Ctxt.Session)

    Public Sub New()
        MyBase.New()
        ' LicenseManager.Validate raises a LicenseException when no valid licence is found, so
        ' the control cannot be constructed without one. The licence is kept so Dispose can
        ' release it.
        _License = LicenseManager.Validate(GetType(MELDENORTreeMenu), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        ' Clearing the field makes a second Dispose call leave the licence alone.
        If Not Me._License Is Nothing Then
            Me._License.Dispose()
            Me._License = Nothing
        End If
    End Sub

    'property AllNodesVisible to ask all Nodes to se visible or not 
    Public Property AllNodesVisible() As Boolean
        Get
            Return _AllNodesVisible
        End Get
        Set(ByVal Value As Boolean)
            _AllNodesVisible = Value
        End Set
    End Property

    'property contains the path to the stylesheet file if used on the parent web page
    Public Property CSSFile() As String
        Get
            Return _CssFile
        End Get

        Set(ByVal Value As String)
            _CssFile = Value
        End Set

    End Property

    'property to determine if images should be shown or not
    Public Property ShowImages() As Boolean
        Get
            Return _ShowImages
        End Get

        Set(ByVal Value As Boolean)
            _ShowImages = Value
        End Set

    End Property

    'property indicating if the rendering is under design mode or not
    Public Property DesignMode() As Boolean
        Get
            Return _Design
        End Get

        Set(ByVal Value As Boolean)
            _Design = Value
        End Set

    End Property

    'property to indicate that the pane containing the tree is a frame in a frameset
    Public Property FrameSet() As Boolean
        Get
            Return _FrameSet
        End Get

        Set(ByVal Value As Boolean)
            _FrameSet = Value
        End Set

    End Property

    'property to set image width if one has to specify some different dimension
    ' to increase the selected area for the open and close node functionality
    Public Property ImageWidth() As Integer
        Get
            Return _ImageWidth
        End Get

        Set(ByVal Value As Integer)
            _ImageWidth = Value
        End Set
    End Property

    'property to set image height if one has to specify some different dimension
    ' to increase the selected area for the open and close node functionality
    Public Property ImageHeight() As Integer
        Get
            Return _ImageHeight
        End Get

        Set(ByVal Value As Integer)
            _ImageHeight = Value
        End Set
    End Property

    'set the content container frame where the content is going to be loaded
    'when the mouse clicks one menu item. A value containing "#p2i" has the
    'marker removed and switches on the new window behaviour
    Public Property ContentFrame() As String
        Get
            Return _Content
        End Get

        Set(ByVal Value As String)
            ' The marker may stand anywhere in the value and every occurrence is removed. A
            ' later value without it does not switch _Trans off again.
            If InStr(Value, "#p2i") >= 1 Then
                _Content = Replace(Value, "#p2i", "")
                _Trans = True
            Else
                _Content = Value
            End If
        End Set
    End Property


    'property to set CellSpacing variable value used on the tree table
    ' more info about cellspacing read the HTML manual
    Public Property CellSpacing() As Integer
        Get
            Return _CellSpace
        End Get
        Set(ByVal Value As Integer)
            _CellSpace = Value
        End Set

    End Property

    'property to set CellPadding variable value used on the tree table
    ' more info about cellpadding read the HTML manual
    Public Property CellPadding() As Integer
        Get
            Return _CellPad
        End Get

        Set(ByVal Value As Integer)
            _CellPad = Value
        End Set
    End Property

    ' property to set the table width and height on the top wrapping table
    ' width_value;height_value followed by optional suffixes:
    ' #re right edge, #c center or #r right alignment, #bm or #bt base alignment
    Public Property TableWidth() As String
        Get
            Return _TbWidth
        End Get

        Set(ByVal Value As String)
            _TbWidth = Value
            Dim InValue As String = _TbWidth

            ' The suffixes are stripped in a fixed order: "#re" last in the value, then "#c"
            ' or "#r", then "#bm" or "#bt". "180;400#bt#r#re" works, but "180;400#re#r" keeps
            ' "#re" in the width.
            If Right(InValue, 3) = "#re" Then
                _RightEdge = True
                _TbWidth = Left(_TbWidth, Len(_TbWidth) - 3)
            Else
                _RightEdge = False
            End If

            If Right(_TbWidth, 2) = "#c" Then
                _TbAlign = " align=""center"" "
                _TbWidth = Left(_TbWidth, Len(_TbWidth) - 2)
            ElseIf Right(_TbWidth, 2) = "#r" Then
                _TbAlign = " align=""right"" "
                _TbWidth = Left(_TbWidth, Len(_TbWidth) - 2)
            Else
                _TbAlign = ""
            End If

            ' This is taken after the edge and alignment suffixes are removed but before the
            ' base suffix is, so "180;400#bt#r#re" stores "180;400#bt" here.
            _AlignMarker = _TbWidth

            If Right(_TbWidth, 3) = "#bm" Then
                _TbWidth = Left(_TbWidth, Len(_TbWidth) - 3)
            ElseIf Right(_TbWidth, 3) = "#bt" Then
                _TbWidth = Left(_TbWidth, Len(_TbWidth) - 3)
            End If

            Dim Twidth As String
            Dim THeight As String

            If Len(_TbWidth) > 0 And InStr(_TbWidth, ";") >= 1 Then
                Dim S As Array

                ' Split on a value that contains ";" always yields at least two elements, so
                ' GetValue(1) is in range. For "180;400" the width is "180", the height
                ' attribute is HEIGHT="400" and _TbAlignRe is "400". Any third part is
                ' ignored.
                S = Split(_TbWidth, ";")

                If Not S.GetValue(0) Is Nothing Then
                    Twidth = S.GetValue(0).ToString()
                Else
                    Twidth = "100%"
                End If

                If Not S.GetValue(1) Is Nothing Then
                    THeight = " HEIGHT=""" & S.GetValue(1).ToString & """ "
                    _TbAlignRe = S.GetValue(1).ToString
                Else
                    THeight = ""
                    _TbAlignRe = ""
                End If
            Else
                ' Without ";" the whole remaining value is the width and no height attribute
                ' is written.
                Twidth = _TbWidth
                THeight = ""
                _TbAlignRe = ""
            End If

            'convert to String
            _TbWidth = Twidth.ToString
            _TbHeight = THeight.ToString

        End Set

    End Property

    'property to set Table background color 
    ' RGB value "#489210" or named color "GREEN" to use outside CSS file
    Public Property TableBgColor() As String
        Get
            Return _TbColor
        End Get

        Set(ByVal Value As String)
            _TbColor = Value

        End Set

    End Property

    'property to set individual RowHeight size 
    Public Property RowHeight() As Integer
        Get
            Return _RowHeight
        End Get

        Set(ByVal Value As Integer)
            _RowHeight = Value
        End Set

    End Property

    'property to set Space in pixels to use when a child node is at a different
    'level in the menu
    Public Property TreeSpace() As Integer
        Get
            Return _TreeSpace
        End Get

        Set(ByVal Value As Integer)
            _TreeSpace = Value
        End Set

    End Property

    'property to set if the nodes have to be expandable or not
    Public Property PlusMinus() As Boolean
        Get
            Return _PlusMinus
        End Get

        Set(ByVal Value As Boolean)
            _PlusMinus = Value
        End Set
    End Property

    'property to determine if the menu is kept
    Public Property KeepMenu() As Boolean
        Get
            Return _KeepMenu
        End Get

        Set(ByVal Value As Boolean)
            _KeepMenu = Value
        End Set
    End Property

    Public Property IE_DHTMLMenu() As Boolean
        Get
            Return _DHTML
        End Get

        Set(ByVal Value As Boolean)
            _DHTML = Value
        End Set
    End Property

    Public Property MenuID() As String
        Get
            Return _MenuID
        End Get

        Set(ByVal Value As String)
            _MenuID = Value
        End Set
    End Property


    'property to set if the nodes are expanded automatically
    Public Property AutoExpand() As Boolean
        Get
            Return _AutoExpand
        End Get

        Set(ByVal Value As Boolean)
            _AutoExpand = Value
        End Set
    End Property

    'pathseparator is used to indicate the name of the savepath
    Public Property PathSeparator() As String
        Get
            Return _Separator
        End Get

        Set(ByVal Value As String)
            _Separator = Value
        End Set

    End Property


    Public Property QueryString() As String
        Get
            Return _GlobalVariable
        End Get

        Set(ByVal Value As String)

            '########################
            'Processing starts
            '########################
            If Trim(Value) = "" Then
                'nothing to do
            Else
                Dim QValue As String = Value

                'the last five characters of the value are switches
                _QueryFlags = Right(Value, 5)
                ' Any character other than "0" turns a switch on; the five switches are read
                ' left to right as Hilight, DownHilight, DownColor, WinOpen and UpdateTree, so
                ' "01001" leaves only DownHilight and UpdateTree on.
                If Right(_QueryFlags, 5).StartsWith("0") Then
                    _Hilight = False
                Else
                    _Hilight = True
                End If
                If Right(_QueryFlags, 4).StartsWith("0") Then
                    _DownHilight = False
                Else
                    _DownHilight = True
                End If
                If Right(_QueryFlags, 3).StartsWith("0") Then
                    _DownColor = False
                Else
                    _DownColor = True
                End If
                If Right(_QueryFlags, 2).StartsWith("0") Then
                    _WinOpen = False
                Else
                    _WinOpen = True
                End If
                If Right(_QueryFlags, 1).StartsWith("0") Then
                    _UpdateTree = False
                Else
                    _UpdateTree = True
                End If

                'remove the switches and check for the link marker
                QValue = Left(QValue, Len(QValue) - 5)
                If Right(QValue, 5) = "#link" Then
                    ' Replace drops every "#link" in the value, not only the trailing one, so
                    ' "abc#link" becomes "abc" and _Link is switched on.
                    QValue = Replace(QValue, "#link", "")
                    _Link = True
                End If

                If Len(QValue) > 0 Then
                    ' Each non-blank set appends "&" plus the remainder to what earlier sets
                    ' stored, so two sets of "a00000" and "b00000" give "&a&b". A set that is
                    ' only the five switches changes the switches but adds nothing.
                    _GlobalVariable = _GlobalVariable & "&" & QValue
                End If
            End If
        End Set
    End Property

    Public Property AutoMenu() As Boolean
        Get
            Return _AutoMatic
        End Get

        Set(ByVal Value As Boolean)
            _AutoMatic = Value
        End Set
    End Property

    'property to set the PATH variable to add to the deault web images location
    'on the server and help the location of images when instancing process
    ' this is usefull when menu trees are created using the XML file 
    ' data as source data
    Public Property Path() As String
        Get
            Return _MySrc
        End Get

        Set(ByVal Value As String)
            _MySrc = Value
            ' The images folder gets exactly one slash before "m_i/": "menus" and "menus/"
            ' both give "menus/m_i/". It is built before _MySrc gains its trailing slash,
            ' which is why both branches are needed. An empty value keeps the earlier images
            ' folder.
            If Len(_MySrc) > 0 Then
                If Right(Me._MySrc, 1) <> "/" Then
                    _WebImages = _MySrc & "/m_i/"
                Else
                    _WebImages = _MySrc & "m_i/"
                End If
                If Right(_MySrc, 1) <> "/" Then
                    _MySrc = _MySrc & "/"
                End If
            End If
        End Set
    End Property

    '########################################
    'Custom Node method to add node
    '########################################
    Public Property Node() As MELDENORNode
        Get
            Return _Node
        End Get

        Set(ByVal Value As MELDENORNode)
            ' Every assignment appends to the collection. The getter returns only the most
            ' recently added node.
            If _Nodes Is Nothing Then _Nodes = New MELDENORNodes
            _Node = Value
            _Nodes.Add(_Node)
        End Set
    End Property

    'Custom Nodes collection property
    Public Property Nodes() As MELDENORNodes
        Get
            ' The collection is created on first read, so callers never receive Nothing.
            If _Nodes Is Nothing Then _Nodes = New MELDENORNodes
            Return _Nodes
        End Get

        Set(ByVal Value As MELDENORNodes)
            _Nodes = Value

            Dim i As Long

            ' The collection is indexed from 1 to Count, and an empty one skips the loop.
            ' Every node of an assigned collection starts collapsed, unmarked and with no
            ' path. Assigning Nothing fails at Count.
            For i = 1 To _Nodes.Count

                _Nodes(i).Expanded = False

                'reset node value
                _Nodes(i).MarkCurrent = False

                _Nodes.Item(i).FullPath = ""

            Next
        End Set
    End Property

    'set the member variable into the corresponding xxMember session variable string to be used
    Public Sub SetMember(ByVal MenuName As String, ByVal Member As String)
        ' There is one session entry per menu name, under "<MenuName>_member", and a later
        ' call overwrites it.
        _Ses1(MenuName & "_member") = Member

    End Sub
    ' just removes the string from the stack
    Public Sub RemMember(ByVal MenuName As String)
        ' Removing a name that has no entry leaves the session unchanged.
        _Ses1.Remove(MenuName & "_member")

    End Sub

    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)

        'set values for the property object
        _w = output
        _Rq = System.Web.HttpContext.Current.Request
        ' CssClass returns an empty string when unset, so Trim does not fail on a control
        ' without a class.
        _CSSClass = CssClass.Trim

        'If no nodes collection added to the menu, then its just a control
        '######################################
        If _Nodes Is Nothing Then _Nodes = New MELDENORNodes
        Page_Init()

    End Sub

    ''' <summary>
    ''' Writes the menu, one table row per node whose parents are all open, after handing the
    ''' settings to the fields the drawing routines read. The links carry the open branches: every key
    ''' listed under MenuID is open with its parents, and the node named by s[MenuID] opens or closes
    ''' as [MenuID]Exp says ("Exp" alone for the MenuID "Node"). A [MenuID]_cs value the links carry
    ''' for KeepMenu is sent on to the content frame.
    ''' </summary>
    Private Sub Page_Init()
        Dim e As MELDENORNode
        Dim keys As String = ""

        m_strQueryString = _GlobalVariable
        p_uniqueKey = _MenuID
        tMenuKey = _MenuID
        mControlName = _MenuID
        clientPrefix = _MenuID
        gifpath = _WebImages
        imagePath = _WebImages
        defaultImageAlign = _TbAlign
        mRequest = _Rq
        currentRequest = _Rq
        tBaseURL = _Rq.Path
        ' encoded for RenderNode's HREF attributes; MNode encodes tBaseURL itself
        mPage = HttpUtility.HtmlAttributeEncode(_Rq.Path)
        bNewNav = _FrameSet
        mUseQueryString = _FrameSet
        bPostMenu = _KeepMenu
        mMaintainState = _KeepMenu
        bShowLinks = _PlusMinus
        m_showExpander = _PlusMinus
        mUseImages = _ShowImages
        transparentRows = _ShowImages
        fullScript = _RightEdge
        m_imageWidth = _ImageWidth
        p_iconWidth = _ImageWidth
        m_imageHeight = _ImageHeight
        imgHeight = _RowHeight
        m_imageFirst = _CheckFirst
        p_isPopUp = _WinOpen
        p_toolTip = ToolTip
        mNetscapeCSS = _Browser
        mSelectedCSS = _ActiveClass
        mMenuStyle = _TreeMenuStyle
        p_lineStyle = _LineStyle
        ' createLine draws the lines of this tree style only
        p_treeStyle = UTMTStyle.Tree

        p_selectedKey = _Rq.QueryString("s" & _MenuID) & ""
        For Each k As String In Split(_Rq.QueryString(_MenuID) & "", ",")
            If k <> "" Then
                e = _Nodes(k)
                While e IsNot Nothing
                    e.Expanded = True
                    e = e.Parent
                End While
            End If
        Next
        Select Case _Rq.QueryString(IIf(_MenuID = "Node", "", _MenuID) & "Exp")
            Case "Y"
                _Nodes(p_selectedKey).Expanded = True
            Case "N"
                _Nodes(p_selectedKey).Expanded = False
        End Select
        For Each e In _Nodes
            If e.Expanded And IsShown(e) Then keys = keys & e.Key & ","
        Next

        _w.Write("<TABLE WIDTH=""" & _TbWidth & """" & _TbHeight & _TbAlign & " BGCOLOR=""" & _TbColor & """ CELLSPACING=""" & _CellSpace & """ CELLPADDING=""" & _CellPad & """ BORDER=""0"" CLASS=""" & _CSSClass & """>")
        For Each e In _Nodes
            If IsShown(e) Then
                Dim spacerHtml As String = "", expandLink As String = "", imagesHtml As String = "", textHtml As String = "", textCloseTags As String = "", textOpenTag As String = "", textAttributes As String = ""
                m_objRootNode = e
                funWriteLink(keys, _Content, "")
                mQuery = m_strSearch
                tQueryString = mQuery
                createLine(e, spacerHtml, expandLink, imagesHtml, textHtml, textCloseTags, textOpenTag, textAttributes)
                _w.Write("<TR><TD NOWRAP>" & spacerHtml & expandLink & imagesHtml & textOpenTag & textHtml & textCloseTags & "</TD></TR>")
            End If
        Next
        _w.Write("</TABLE>")
        If Len(_Rq.QueryString(_MenuID & "_cs")) > 2 Then _w.Write(funOpenLink(_Content & IIf(_Trans, "#p2i", ""), _Rq.QueryString(_MenuID & "_cs"), _Rq.QueryString.ToString()))
    End Sub

    'a node is shown when all its parents are open, or when AllNodesVisible is set
    Private Function IsShown(ByVal e As MELDENORNode) As Boolean
        Do
            e = e.Parent
        Loop While e IsNot Nothing AndAlso (e.Expanded Or _AllNodesVisible)
        Return e Is Nothing
    End Function

End Class
