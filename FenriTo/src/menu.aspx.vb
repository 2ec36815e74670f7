Imports System.Resources
Imports System.ComponentModel
Imports Xheo.Licensing

' menu.aspx: the designer's menu frame. The chosen menu (Session("table")) as a tree drawn by the
' designer's own tree control; each node's link opens content.aspx for that node in the content
' frame (iid = its m_id, s<menu> = its key, as content.ItemLoad reads them).
<LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class menu
    Inherits System.Web.UI.Page
    Public Tree As System.Web.UI.WebControls.PlaceHolder
    Public GlobConn As New connections
    Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(menu), Me)
    End Sub

    Overloads Overrides Sub Dispose()
        MyBase.Dispose()
        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        ' basics and content load the frame again with this query (its open branches)
        Session(Session("table") & "_cs") = Request.QueryString.ToString()
        Dim AD As Object
        Dim strAConn As String
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            AD = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            AD = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        Dim basics As DataView = AD.GetBasics(Session("table") & "", strAConn)
        Dim tm As New MELDENORTreeMenu With {.MenuID = Session("table"), .FrameSet = True, .PlusMinus = True, .Path = Session("b_path"), .ContentFrame = "content", .TreeSpace = Val(basics(0)("b_treespace") & "")}
        ' parents come before their children: a parent's key is the start of its children's m_parent
        Dim dr = AD.GetData(strAConn, "SELECT * FROM " & Session("table") & " ORDER BY m_parent, m_sort, m_text")
        While dr.Read()
            Dim nd As New MELDENORNode With {.Key = dr("m_child"), .Text = dr("m_text") & "", .IID = dr("m_id"), .URL = "content.aspx", .URLString = "true", .Target = "content", .Image = dr("m_image") & "", .OverImage = dr("m_overimage") & "", .ExpandedImage = dr("m_eximage") & ""}
            If dr("m_parent") <> "0" Then nd.Relative = dr("m_parent") : nd.Relationship = MELDENORTreeMenu.UTMTRelationship.utmtrSiblings
            tm.Node = nd
        End While
        dr.Close()
        Tree.Controls.Add(tm)
    End Sub

    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
End Class
