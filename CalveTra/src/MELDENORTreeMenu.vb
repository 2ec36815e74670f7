Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Web
Imports Xheo.Licensing

<ToolboxData("<{0}:MELDENORTreeMenu runat=server></{0}:MELDENORTreeMenu>"), LicenseProvider(GetType(ExtendedLicenseProvider))> _
Partial Public Class MELDENORTreeMenu
    Inherits WebControls.WebControl

#Region " Component Designer generated code "

    Private _licence As System.ComponentModel.License = Nothing

    Public Shadows Sub Dispose()
        ' Shadows means this runs only when called through a MELDENORTreeMenu reference, not
        ' through Control. Clearing the field keeps a second call from disposing the licence
        ' twice.
        MyBase.Dispose()
        If Not (_licence Is Nothing) Then
            _licence.Dispose()
            _licence = Nothing
        End If
    End Sub

#End Region

#Region " Defaults "
    Private _Count As Integer
    Private _Nodes As MELDENORNodes
    Private _Node As MELDENORNode
    Private _Childs As MELDENORNode
    Private _PathSeparatorStyle As String
    Private _ImageFileBasePath As String
    Private _PathSeparator As String
    Private _AutoMenu As Boolean
    Private _CssClass As String
    Private _AutoExpand As Boolean

    Private _TMStyle As UTMTStyle = UTMTStyle.NodeMenu
    Private _TMLStyle As UTMTLineStyle = 0
    Private _TMLStyle2 As UTMTLineStyle = 0

    Private _Scroller As Boolean
    Private _TMJavascript As String
    Private _TMJavascript2 As String
    Private _QueryString As String
    Private _MenuID As String

    'In CharBorderMenu = Abstand zwischen Text und Rahmen... 
    'In NodeMenu == Abstand zwischen rechtem Raster und erstem Knoten!
    Private _TreeSpace As Integer
    Private _RowHeight As Integer

    Private _IE_DHTMLMenu As Boolean
    Private _Focus As Boolean
    Private _KeepMenu As Boolean
    Private _ScrollbarPos As Boolean
    Private _CellSpacing As Integer
    Private _CellPadding As Integer
    Private _TableWidth As String
    Private _TableHightStyle As String
    Private _TableBgColor As String
    Private _TableImageStyle As String
    Private _FrameSet As Boolean
    Private _ContentFrame As String
    Private _PlusMinus As Boolean
    Private _ShowImages As Boolean
    Private _ImageWidth As Integer
    Private _ImageHeight As Integer
    Private _ImageWidthStyle As String
    Private _NodeLevel As Integer
    Private _SpacePadding As String
    Private _ImageSource As String
    Private _IconOpenStyle As String
    Private _IconClosedStyle As String
    Private _BrowserType As String = "NN4"
    Private _ActiveStyle As String = "Active"

    Private _DesignMode As Boolean

    'CSSFile
    Private _CSSFile As String

    Private _Path As String
    Private _AllNodesVisible As Boolean
    Private _Align As String

    'Overflow
    Private _TMWidth As String
    Private _TMHeight As String
    Private _TMOverflow As String

    Private _TableBgColorStyle As String
    Private _ResetWidth As Boolean
    Private _AutoPageToImageName As Boolean = False

    'ScrollSpeed
    Private _TMScrollSpeed As String

    Private _HyperLink As Boolean
    Public ud_check As Boolean
    Private _TableHeight As String = ""
    Private _QueryFlags As String
    Private _QueryOption1 As Boolean
    Private _QueryOption2 As Boolean
    Private _QueryOption3 As Boolean
    Private _QueryOption4 As Boolean
    Private _QueryOption5 As Boolean

    Private _output As System.Web.UI.HtmlTextWriter

    'WebsiteRequest
    Private _WebsiteRequest As HttpRequest
    Private _WebsiteRequestFrontPage As String
    ''' <summary>
    ''' These initializers run before the constructor body. The session is captured at that moment,
    ''' not at render time; a control created outside a request (the page designer) has none.
    ''' </summary>
    Private _myContext As HttpContext = System.Web.HttpContext.Current
    Private _mySession As System.Web.SessionState.HttpSessionState = If(_myContext Is Nothing, Nothing, _myContext.Session)

#End Region

    Public Sub New()
        ' LicenseManager.Validate throws a LicenseException when no valid licence is granted, so
        ' construction fails rather than producing an unlicensed control.
        _licence = LicenseManager.Validate(GetType(MELDENORTreeMenu), Me)
        m_sesCurrent = _mySession
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Show all nodes
    ''' </summary>
    Public Property AllNodesVisible() As Boolean
        Get
            Return _AllNodesVisible
        End Get
        Set(ByVal Value As Boolean)
            _AllNodesVisible = Value
        End Set
    End Property
    ''' <summary>
    ''' Path and Name of the CSSFile
    ''' </summary>
    Public Property CSSFile() As String
        Get
            Return _CSSFile
        End Get
        Set(ByVal Value As String)
            _CSSFile = Value
        End Set
    End Property
    ''' <summary>
    ''' Show bullets or plus/minus images at the nodes
    ''' </summary>
    Public Property ShowImages() As Boolean
        Get
            Return _ShowImages
        End Get
        Set(ByVal Value As Boolean)
            _ShowImages = Value
        End Set
    End Property
    ''' <summary>
    ''' Set Designmode
    ''' </summary>
    Public Shadows Property DesignMode() As Boolean
        Get
            Return _DesignMode
        End Get
        Set(ByVal Value As Boolean)
            _DesignMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Are the menu and content realy in a frameset
    ''' </summary>
    Public Property FrameSet() As Boolean
        Get
            Return _FrameSet
        End Get
        Set(ByVal Value As Boolean)
            _FrameSet = Value
        End Set
    End Property
    ''' <summary>
    ''' Width of the images
    ''' </summary>
    Public Property ImageWidth() As Integer
        Get
            Return _ImageWidth
        End Get
        Set(ByVal Value As Integer)
            _ImageWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Height of the image
    ''' </summary>
    Public Property ImageHeight() As Integer
        Get
            Return _ImageHeight
        End Get
        Set(ByVal Value As Integer)
            _ImageHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' The name of the content frame. If the menu and content are not in a frameset just use "_self"
    ''' </summary>
    ''' <remarks>
    ''' By usung "#p2i" at the end of your string all pages which links will end with "#p2i" will be handled as images. This is usefull in case you
    ''' have page with page2image name. Sample "Main_Page#p2i". To prevent this handling just skip "#p2i" at the end of your string.
    ''' </remarks>
    Public Property ContentFrame() As String
        Get
            Return _ContentFrame
        End Get
        Set(ByVal Value As String)
            ' The "#p2i" marker may appear anywhere in the value and every occurrence is removed.
            ' A later value without the marker does not switch the page-to-image handling off
            ' again.
            If InStr(Value, "#p2i") >= 1 Then
                _ContentFrame = Replace(Value, "#p2i", "")
                _AutoPageToImageName = True
            Else
                _ContentFrame = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Cellspacing
    ''' </summary>
    Public Property CellSpacing() As Integer
        Get
            Return _CellSpacing
        End Get
        Set(ByVal Value As Integer)
            _CellSpacing = Value
        End Set
    End Property
    ''' <summary>
    ''' The Cellpadding of the menu
    ''' </summary>
    Public Property CellPadding() As Integer
        Get
            Return _CellPadding
        End Get
        Set(ByVal Value As Integer)
            _CellPadding = Value
        End Set
    End Property
    ''' <summary>
    ''' The width of the menu table
    ''' </summary>
    Public Property TableWidth() As String
        Get
            Return _TableWidth
        End Get
        Set(ByVal Value As String)
            _TableWidth = Value
            Dim tempWidth As String
            Dim tempHeight As String
            ' Suffixes are removed from the end in a fixed order: "#re", then "#c" or "#r", then
            ' "#bm" or "#bt". So "100%;300#r#re" gives reset on, right alignment, width "100%" and
            ' height "300".
            If Right(_TableWidth, 3) = "#re" Then
                'Reset to standard width in NodeMenu
                _ResetWidth = True
                _TableWidth = Left(_TableWidth, Len(_TableWidth) - 3)
            Else
                _ResetWidth = False
            End If

            Select Case Right(_TableWidth, 2)
                Case "#c"
                    _Align = " align=""center"" "
                    _TableWidth = Left(_TableWidth, Len(_TableWidth) - 2)
                Case "#r"
                    _Align = " align=""right"" "
                    _TableWidth = Left(_TableWidth, Len(_TableWidth) - 2)
                Case Else
                    _Align = ""
            End Select

            ' This keeps the value before the "#bm" or "#bt" marker is stripped, so the marker is
            ' still readable later.
            _TableBgColorStyle = _TableWidth
            Select Case Right(_TableWidth, 3)
                Case "#bm"
                    _TableWidth = Left(_TableWidth, Len(_TableWidth) - 3)
                Case "#bt"
                    _TableWidth = Left(_TableWidth, Len(_TableWidth) - 3)
                Case Else
            End Select

            ' Only a ";" splits width from height. Without one, the whole remaining text is the
            ' width and no height is written.
            If Len(_TableWidth) > 0 And InStr(_TableWidth, ";") >= 1 Then
                Dim splittedWidth As String() = Split(_TableWidth, ";")

                If Not splittedWidth.GetValue(0) Is Nothing Then
                    tempWidth = splittedWidth.GetValue(0).ToString
                Else
                    tempWidth = "100%"
                End If

                If Not splittedWidth.GetValue(1) Is Nothing Then
                    ' For example, "100%;300" gives width "100%" and the attribute HEIGHT="300".
                    tempHeight = " HEIGHT=""" & splittedWidth.GetValue(1).ToString & """ "
                    _TableHeight = splittedWidth.GetValue(1).ToString
                Else
                    tempHeight = ""
                    _TableHeight = ""
                End If
            Else
                tempWidth = _TableWidth
                tempHeight = ""
                _TableHeight = ""
            End If

            _TableWidth = tempWidth.ToString
            _TableHightStyle = tempHeight.ToString
        End Set
    End Property
    ''' <summary>
    ''' The background color of the menu table
    ''' </summary>
    Public Property TableBgColor() As String
        Get
            Return _TableBgColor
        End Get
        Set(ByVal Value As String)
            _TableBgColor = Value
        End Set
    End Property
    ''' <summary>
    ''' The height of the table rows
    ''' </summary>
    ''' <remarks>I would not recommend this because this would be only one way of customization. If size
    ''' of the text/images change then the menu looks worse. It's better to specify the height of the
    ''' text/images inside
    ''' </remarks>
    Public Property RowHeight() As Integer
        Get
            Return _RowHeight
        End Get
        Set(ByVal Value As Integer)
            _RowHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' The space between one node to another depending on its deepness
    ''' </summary>
    Public Property TreeSpace() As Integer
        Get
            Return _TreeSpace
        End Get
        Set(ByVal Value As Integer)
            _TreeSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Show plus and minus images for the nodes
    ''' </summary>
    Public Property PlusMinus() As Boolean
        Get
            Return _PlusMinus
        End Get
        Set(ByVal Value As Boolean)
            _PlusMinus = Value
        End Set
    End Property

    ''' <summary>
    ''' Keep the menu open after second click
    ''' </summary>
    Public Property KeepMenu() As Boolean
        Get
            Return _KeepMenu
        End Get
        Set(ByVal Value As Boolean)
            _KeepMenu = Value
        End Set
    End Property

    ''' <summary>
    ''' Brings the Dynamic HTML portion back if a popup menu was selected.
    ''' </summary>
    ''' <remarks>Internet Explorer 4.0 or higher should be installed.</remarks>
    Public Property IE_DHTMLMenu() As Boolean
        Get
            Return _IE_DHTMLMenu
        End Get
        Set(ByVal Value As Boolean)
            _IE_DHTMLMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' The ID of the menu. Only needed for the dhtml menus
    ''' </summary>
    Public Property MenuID() As String
        Get
            Return _MenuID
        End Get
        Set(ByVal Value As String)
            _MenuID = Value
        End Set
    End Property
    ''' <summary>
    ''' Expands the nodes when page is requested
    ''' </summary>
    ''' <remarks>In CharBorderMenu all nodes will be expanded</remarks>
    Public Property AutoExpand() As Boolean
        Get
            Return _AutoExpand
        End Get
        Set(ByVal Value As Boolean)
            _AutoExpand = Value
        End Set
    End Property
    ''' <summary>
    ''' Separator for the structure of the Path
    ''' </summary>
    ''' <remarks>Has to be a UNC-Name like ~ / \. It is used for the Path and FileName. Therefore it should
    ''' be a name which is not allowed for Filename. If this is not set then the default Window separator \ + /
    ''' is used</remarks>
    Public Property PathSeparator() As String
        Get
            Return _PathSeparator
        End Get
        Set(ByVal Value As String)
            _PathSeparator = Value
        End Set
    End Property
    ''' <summary>
    ''' Querystring for the link. This is one way to give other values of the selected node to the page
    ''' </summary>
    ''' <remarks>In imagebasedmenu you can specify for each entry the correct QueryString
    ''' In NodeMenu give the name of the users with appended "#link".
    ''' Setting the member could help you if you use fullpath</remarks>
    Public Property QueryString() As String
        Get
            Return _QueryString
        End Get
        Set(ByVal Value As String)
            ' A blank or whitespace-only value leaves the query string, the flags and the
            ' hyperlink setting unchanged.
            If Trim(Value) = "" Then
                'Do nothing
            Else
                Dim helpString As String = Value
                ' The last five characters are option flags, one per option in order: a "0" turns
                ' that option off and any other character turns it on. For example,
                ' "name#link10100" sets options 1 and 3 on and 2, 4 and 5 off.
                _QueryFlags = Right(Value, 5)
                If Right(_QueryFlags, 5).StartsWith("0") = True Then
                    _QueryOption1 = False
                Else
                    _QueryOption1 = True
                End If
                If Right(_QueryFlags, 4).StartsWith("0") = True Then
                    _QueryOption2 = False
                Else
                    _QueryOption2 = True
                End If
                If Right(_QueryFlags, 3).StartsWith("0") = True Then
                    _QueryOption3 = False
                Else
                    _QueryOption3 = True
                End If
                If Right(_QueryFlags, 2).StartsWith("0") = True Then
                    _QueryOption4 = False
                Else
                    _QueryOption4 = True
                End If
                If Right(_QueryFlags, 1).StartsWith("0") = True Then
                    _QueryOption5 = False
                Else
                    _QueryOption5 = True
                End If
                ' With the flags removed, "name#link10100" leaves "name#link". A value of five
                ' characters or fewer is flags only.
                helpString = Left(helpString, Math.Max(Len(helpString) - 5, 0))
                'If only one QueryString is given
                If Right(helpString, 5) = "#link" Then
                    helpString = Replace(helpString, "#link", "")
                    _HyperLink = True
                End If
                If Len(helpString) > 0 Then
                    ' Each set appends to the existing query string, so two assignments give
                    ' "&a&b" rather than replacing it.
                    _QueryString = _QueryString & "&" & helpString
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and builds the automatic menu
    ''' </summary>
    Public Property AutoMenu() As Boolean
        Get
            Return _AutoMenu
        End Get
        Set(ByVal Value As Boolean)
            _AutoMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' Complete local path where the image can be found
    ''' </summary>
    ''' <remarks>If not given full path of the website will be used. This is usefull for using images from
    ''' imagemap</remarks>
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
            ' Both paths get a trailing slash. For example, "/site" gives "/site/" and the image
            ' base "/site/m_i/". An empty value leaves the image base path as it was.
            If Len(_Path) > 0 Then
                If Right(Me._Path, 1) <> "/" Then
                    _ImageFileBasePath = _Path & "/m_i/"
                Else
                    _ImageFileBasePath = _Path & "m_i/"
                End If

                If Right(_Path, 1) <> "/" Then
                    _Path = _Path & "/"
                Else
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Adds a node to the menu
    ''' </summary>
    Public Property Node() As MELDENORNode
        Get
            Return _Node
        End Get
        Set(ByVal Value As MELDENORNode)
            If _Nodes Is Nothing Then
                _Nodes = New MELDENORNodes
            End If
            _Node = Value
            ' Every assignment appends to the collection, so setting this twice adds two nodes.
            ' The getter returns only the last one assigned.
            _Nodes.Add(_Node)
        End Set
    End Property
    ''' <summary>
    ''' The nodes of the menu
    ''' </summary>
    Public Property Nodes() As MELDENORNodes
        Get
            ' Created on first read so callers can add nodes without assigning a collection first.
            If _Nodes Is Nothing Then
                _Nodes = New MELDENORNodes
            End If
            Return _Nodes
        End Get
        Set(ByVal Value As MELDENORNodes)
            _Nodes = Value
            ' The collection is indexed from 1 here. Replacing it clears the expanded, selected
            ' and full-path state of every node, so no earlier state carries over.
            For i As Long = 1 To _Nodes.Count
                _Nodes(i).Expanded = False
                _Nodes(i).Selected = False
                _Nodes(i).FullPath = ""
            Next
        End Set
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <value>The name of the menu</value>
    ''' <remarks>To reset the member. If you use fullpath it's good to do this so you are not in two different
    ''' branches</remarks>
    Sub SetMember(ByVal MenuName As String, ByVal Member As String)
        ' The session key is the menu name plus "_member", so "Main" uses "Main_member". Menus
        ' with different names keep separate entries.
        _mySession(MenuName & "_member") = Member
    End Sub
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <value>The name of the menu</value>
    ''' <remarks>Just removes the Session object and so member menus will be not in use</remarks>
    Sub RemMember(ByVal MenuName As String)
        ' Removing the key, rather than storing an empty value, is what turns member menus off for
        ' this menu name.
        _mySession.Remove(MenuName & "_member")
    End Sub


    Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
        ' The writer and request are kept in fields so GetLicenseInfo can write and read them
        ' without parameters.
        _output = output
        _WebsiteRequest = System.Web.HttpContext.Current.Request

        'Get CssClass from HTML Page.
        _CssClass = Me.CssClass.Trim
        'Set _Nodes to new Array
        If _Nodes Is Nothing Then
            ' Guarantees a collection exists, so a menu with no nodes still renders instead of
            ' failing on a missing collection.
            _Nodes = New MELDENORNodes
        Else
        End If

        GetLicenseInfo()
        DrawMenu()
    End Sub

#End Region

End Class
