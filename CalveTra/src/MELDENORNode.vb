Imports System.ComponentModel

''' <summary>
''' A tree-menu node that holds display settings (text, images, colors, CSS, link target) and its
''' links into the tree. MELDENORNodes.Add fills in Key, Index, URLString, Root, Parent, Child,
''' Children and NodeDepth as the node is inserted, so those values are only meaningful after Add.
''' </summary>
<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class MELDENORNode
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The license is obtained in the constructor and released by Dispose.
    ''' </summary>
    Private m_license As System.ComponentModel.License = Nothing
    ''' <summary>
    ''' Holds the key of the parent node. When empty, Add appends the node at the end as a top-level
    ''' node. Otherwise Add looks the parent up by this key, so the parent must already be in the
    ''' collection, or Collection.Item raises an error.
    ''' </summary>
    Private m_strRelative As String
    ''' <summary>
    ''' Add places a node that has a Relative into the collection only when this is
    ''' UTMTRelationship.Child. With any other value, the parent's Children and the node's Parent
    ''' and NodeDepth are still set, but the node itself is not added.
    ''' </summary>
    Private m_RelationShip As MELDENORTreeMenu.UTMTRelationship
    ''' <summary>
    ''' If this is blank after trimming, Add gives the node the next count as its key and keeps
    ''' adding one until the key is free. For example, with 3 nodes where key "4" is already taken,
    ''' the new key becomes "5".
    ''' </summary>
    Private m_strKey As String
    Private m_strText As String
    Private m_strImage As String
    Private m_strOverImage As String
    Private m_strExpandedImage As String
    Private m_strURL As String
    Private m_strTarget As String
    Private m_strToolTipText As String
    Private m_strBgColor, m_strBgColorExpand, m_strCSSText As String
    Private m_CssTd As String
    Private m_strIID As String
    Private m_strLinkAnchor As String
    Private m_strExtendURL As String
    Private m_strBgColorMouseOver As String
    Private m_strBackground As String
    Private m_strAltBgColor As String
    Private m_strForeColor As String
    Private m_strFullPath As String
    ''' <summary>
    ''' Counts direct children. Add increments it on the parent once per child and, for the first
    ''' child, also stores that child in Child. Add then uses it to decide placement: a sibling
    ''' found with zero children lets the new node go straight after it.
    ''' </summary>
    Private m_intChildren As Integer
    ''' <summary>
    ''' Add sets this to the parent's depth plus one, so top-level nodes stay at 0. When placing a
    ''' child after a sibling that has children, Add skips forward until it reaches a node whose
    ''' depth is no greater than the new node's, which marks the end of that sibling's subtree.
    ''' </summary>
    Private m_intNodeDepth As Integer
    Private m_blnExpanded As Boolean
    ''' <summary>
    ''' Add replaces every "#TV#" here with the node's final key. For example, "menu.aspx?n=#TV#"
    ''' for key "7" becomes "menu.aspx?n=7", so set the key before relying on the result.
    ''' </summary>
    Private m_strURLString As String
    ''' <summary>
    ''' Parent is the node named by Relative. Root is whatever was first in the collection when this
    ''' node was added, so the very first node added has no Root.
    ''' </summary>
    Private m_Parent As MELDENORNode
    Private m_Root As MELDENORNode
    ''' <summary>
    ''' Holds only the first child added, not the latest one, because Add assigns it just when the
    ''' parent's Children becomes 1.
    ''' </summary>
    Private m_Child As MELDENORNode
    Private m_Previous As MELDENORNode
    Private m_blnIsPrevious As Boolean
    Private m_lngPosition As Integer
    ''' <summary>
    ''' Add sets this to the collection count plus one. It is therefore the order of insertion, not
    ''' the node's place in the collection, since Add can insert before or after existing nodes and
    ''' Remove does not renumber.
    ''' </summary>
    Private m_intIndex As Integer
    Private m_intChildOrder, m_intOriginalChildOrder As Integer
    Private m_strMember As String
    ' Selected to NodeHeight are set by the menu as it draws the node; TextSize and RowHeight hold m_ts and m_rh.
    Public Property Selected As Boolean
    Public Property ImageWidth As Integer
    Public Property ImageHeight As Integer
    Public Property NodeLevel As Integer
    Public Property NodeHeight As Integer
    Public Property TextSize As Integer
    Public Property RowHeight As Integer

    Public Sub New()
        MyBase.New()
        ' LicenseManager.Validate throws a LicenseException when no valid license is granted, so a
        ' node cannot be constructed without one.
        m_license = LicenseManager.Validate(GetType(MELDENORNode), Me)
    End Sub

    ''' <summary>
    ''' Disposes the page base first, then releases the license. Setting the field to Nothing makes
    ''' a second call skip the license release.
    ''' </summary>
    Public Sub Dispose()
        MyBase.Dispose()
        If Not Me.m_license Is Nothing Then
            Me.m_license.Dispose()
            Me.m_license = Nothing
        End If
    End Sub

    Friend Property ChildOrder As Integer
        Get
            Return m_intChildOrder
        End Get
        Set(ByVal value As Integer)
            m_intChildOrder = value
        End Set
    End Property
    Friend Property OriginalChildOrder As Integer
        Get
            Return m_intOriginalChildOrder
        End Get
        Set(ByVal value As Integer)
            m_intOriginalChildOrder = value
        End Set
    End Property
    Public Property Member() As String
        Get
            Return m_strMember
        End Get
        Set(ByVal Value As String)
            m_strMember = Value
        End Set

    End Property
    Public Property AltBgColor() As String
        Get
            Return m_strAltBgColor
        End Get
        Set(ByVal Value As String)
            m_strAltBgColor = Value
        End Set

    End Property

    Public Property Background() As String
        Get
            Return m_strBackground
        End Get
        Set(ByVal Value As String)
            m_strBackground = Value
        End Set
    End Property

    Public Property LinkAnchor() As String
        Get
            Return m_strLinkAnchor
        End Get
        Set(ByVal Value As String)
            m_strLinkAnchor = Value
        End Set
    End Property
    Public Property IID() As String
        Get
            Return m_strIID
        End Get
        Set(ByVal Value As String)
            m_strIID = Value
        End Set

    End Property

    Public Property ExtendURL() As String
        Get
            Return m_strExtendURL
        End Get
        Set(ByVal Value As String)
            m_strExtendURL = Value
        End Set

    End Property
    Public Property BgColorMouseOver() As String
        Get
            Return m_strBgColorMouseOver
        End Get
        Set(ByVal Value As String)
            m_strBgColorMouseOver = Value
        End Set

    End Property

    Public Property BgColor() As String
        Get
            Return m_strBgColor
        End Get
        Set(ByVal Value As String)
            m_strBgColor = Value
        End Set
    End Property
    Public Property BgColorExpand() As String
        Get
            Return m_strBgColorExpand
        End Get
        Set(ByVal Value As String)
            m_strBgColorExpand = Value
        End Set
    End Property
    Public Property CSSText() As String
        Get
            Return m_strCSSText
        End Get
        Set(ByVal Value As String)
            m_strCSSText = Value
        End Set
    End Property
    Public Property URLString() As String
        Get
            Return m_strURLString
        End Get
        Set(ByVal Value As String)
            m_strURLString = Value
        End Set
    End Property
    Friend Property IsPrevious() As Boolean
        Get
            Return m_blnIsPrevious
        End Get
        Set(ByVal value As Boolean)
            m_blnIsPrevious = value
        End Set
    End Property
    Friend Property Position() As Integer
        Get
            Return m_lngPosition
        End Get
        Set(ByVal value As Integer)
            m_lngPosition = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return m_intIndex
        End Get
        Set(ByVal Value As Integer)
            m_intIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Add overwrites this only for a first child. Setting it by hand does not change Children or
    ''' the collection order.
    ''' </summary>
    Public Property Child() As MELDENORNode
        Get
            Return m_Child
        End Get
        Set(ByVal Value As MELDENORNode)
            m_Child = Value
        End Set
    End Property
    Public Property Parent() As MELDENORNode
        Get
            Return m_Parent
        End Get
        Set(ByVal Value As MELDENORNode)
            m_Parent = Value
        End Set
    End Property

    Public Property Root() As MELDENORNode
        Get
            Return m_Root
        End Get
        Set(ByVal Value As MELDENORNode)
            m_Root = Value

        End Set
    End Property

    Public Property Expanded() As Boolean
        Get
            Return m_blnExpanded
        End Get
        Set(ByVal Value As Boolean)
            m_blnExpanded = Value
        End Set
    End Property
    Public Property CSSTd() As String
        Get
            Return m_CssTd
        End Get
        Set(ByVal Value As String)
            m_CssTd = Value
        End Set
    End Property


    Public Property ExpandedImage() As String
        Get
            Return m_strExpandedImage
        End Get
        Set(ByVal Value As String)
            m_strExpandedImage = Value
        End Set
    End Property

    Public Property FullPath() As String
        Get
            Return m_strFullPath
        End Get
        Set(ByVal Value As String)
            m_strFullPath = Value
        End Set
    End Property

    Public Property ForeColor() As String
        Get
            Return m_strForeColor
        End Get
        Set(ByVal Value As String)
            m_strForeColor = Value
        End Set
    End Property
    Friend Property NodeDepth() As Integer
        Get
            Return m_intNodeDepth
        End Get
        Set(ByVal Value As Integer)

            m_intNodeDepth = Value
        End Set
    End Property
    ''' <summary>
    ''' This is only a counter. Changing it directly alters how Add positions later siblings,
    ''' without any nodes being added or removed.
    ''' </summary>
    Public Property Children() As Integer
        Get
            Return m_intChildren
        End Get
        Set(ByVal Value As Integer)
            m_intChildren = Value
        End Set
    End Property
    Public Property Target() As String
        Get
            Return m_strTarget
        End Get
        Set(ByVal Value As String)
            m_strTarget = Value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return m_strURL
        End Get
        Set(ByVal Value As String)
            m_strURL = Value
        End Set
    End Property

    Public Property Image() As String
        Get
            Return m_strImage
        End Get
        Set(ByVal Value As String)
            m_strImage = Value
        End Set
    End Property

    Public Property OverImage() As String
        Get
            Return m_strOverImage
        End Get
        Set(ByVal Value As String)
            m_strOverImage = Value
        End Set
    End Property


    Public Property Text() As String
        Get
            Return m_strText
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return m_strKey
        End Get
        Set(ByVal Value As String)
            m_strKey = Value
        End Set
    End Property
    Public Property ToolTipText() As String
        Get
            Return m_strToolTipText
        End Get
        Set(ByVal Value As String)
            m_strToolTipText = Value
        End Set
    End Property
    Public Property Relationship() As MELDENORTreeMenu.UTMTRelationship
        Get
            Return m_RelationShip
        End Get
        Set(ByVal Value As MELDENORTreeMenu.UTMTRelationship)
            m_RelationShip = Value
        End Set
    End Property

    Public Property Relative() As String
        Get
            Return m_strRelative
        End Get
        Set(ByVal Value As String)
            m_strRelative = Value
        End Set
    End Property

    'new to 6.1 need to release parent and child objects to dispose of referencing objects
    Friend Sub Dispose2()
        ' MELDENORNodes.Dispose2 calls this for each node in the collection and for the last node
        ' added. Clearing these references breaks the parent-child-root reference cycles, while
        ' leaving the node's display properties untouched.
        m_Root = Nothing
        m_Parent = Nothing
        m_Child = Nothing

    End Sub
End Class
