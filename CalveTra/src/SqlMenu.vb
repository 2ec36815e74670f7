Imports System.Configuration

' The library's example, the code of a menu's user control menus_sql/<menu>.ascx: its markup holds a
' MELDENORTreeMenu with the ID "Menu" and the menu's name as MenuID. The menu takes its settings from its
' row in basics and its nodes from GetNodes, both kept in the cache under the names remove_cache clears.
Public Class SqlMenu
    Inherits System.Web.UI.UserControl

    Protected Menu As MELDENORTreeMenu

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim strMenu As String = Menu.MenuID
        Dim data As New AdminSql()
        Dim strConn As String = data.Conn(ConfigurationSettings.AppSettings("SqlConn"), ConfigurationSettings.AppSettings("Remote-SqlConn"))
        If Cache("CalveTraBasics" & strMenu) Is Nothing Then Cache("CalveTraBasics" & strMenu) = data.GetBasics(strMenu, strConn)
        Dim row As DataRowView = CType(Cache("CalveTraBasics" & strMenu), DataView)(0)
        If Cache("CalveTra" & strMenu) Is Nothing Then Cache("CalveTra" & strMenu) = data.GetNodes(strConn, strMenu, strMenu, row("b_altcellbg") & "", Val(row("b_anchor") & ""))
        Configure(Menu, row)
        Menu.Nodes = Cache("CalveTra" & strMenu)
    End Sub

    ' Sets a menu's properties from its row in basics (also for the designer's m_size.aspx).
    Public Shared Sub Configure(ByVal menu As MELDENORTreeMenu, ByVal row As DataRowView)
        With menu
            .Path = row("b_path") & ""
            .TableBgColor = row("b_tablebgcolor") & ""
            .TableWidth = row("b_tablewidth") & ""
            .CellSpacing = Val(row("b_cellspacing") & "")
            .CellPadding = Val(row("b_cellpadding") & "")
            .RowHeight = Val(row("b_rowheight") & "")
            .TreeSpace = Val(row("b_treespace") & "")
            .ShowImages = Flag(row("b_showimages"))
            .ImageWidth = Val(row("b_imagewidth") & "")
            .ImageHeight = Val(row("b_imageheight") & "")
            .PlusMinus = Flag(row("b_plusminus"))
            .AutoMenu = Flag(row("b_automenu"))
            .AutoExpand = Flag(row("b_autoexpand"))
            .QueryString = row("b_querystring") & ""
            .FrameSet = Flag(row("b_frameset"))
            .ContentFrame = row("b_contentframe") & ""
            .IE_DHTMLMenu = Flag(row("b_ie_dhtmlmenu"))
            .AllNodesVisible = Flag(row("b_allnodesvisible"))
            ' the menu's style sheets lie in <b_path>/styles/, where the designer's CSS tools edit them
            .CSSFile = IIf(row("b_cssfile") & "" = "", "", row("b_path") & "/styles/" & row("b_cssfile"))
        End With
    End Sub

    ' A yes/no column holds 1/0 or True/False; an empty one is no.
    Private Shared Function Flag(ByVal value As Object) As Boolean
        Return (value & "") <> "" AndAlso CBool(value)
    End Function

End Class
