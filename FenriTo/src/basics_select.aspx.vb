Imports System.Web

''' <summary>
''' Lists every row of the basics table, ordered by b_menu, in a repeater after checking a login
''' cookie. When the request carries a basicid, it stores that id and the table value in session,
''' reads the matching row's b_path, and registers a script that calls content and header with
''' basics.aspx and header.aspx. Both queries pick the OLE DB or SQL helper from the same cached
''' setting. udsel returns a row style, marking the row that matches the requested basicid.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class basics_select
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
    Public GlobConn As New connections
    Public Res As New resource
    Public rs As Resources.ResourceSet = Res.rs


    Private fi As System.ComponentModel.License = Nothing

    Public Sub New()
        MyBase.New()
        ' The license is checked while the page is built, and the Dispose below releases it.
        fi = System.ComponentModel.LicenseManager.Validate(GetType(basics_select), Me)
    End Sub

    Public Sub Dispose()
        MyBase.Dispose()
        If Not (fi Is Nothing) Then
            fi.Dispose()
            fi = Nothing
        End If
    End Sub

#End Region

    Public strAConn As String
    Public strASQL As String
    Public DataList1 As System.Web.UI.WebControls.Repeater
    Public UR

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cookies As HttpCookieCollection
        cookies = Request.Cookies
        ' Redirect ends the response here, so an invalid cookie stops the page from loading data.
        If Not LoginMark.IsValid(cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        ' A missing basicid is Nothing, and Nothing <> "" is False in VB, so nothing is stored.
        If Request("basicid") <> "" Then
            Session("basics") = Request("basicid")
            Session("table") = Request("table")
            LoadBasicPath()
        End If


        ' The goback flag lasts only while requests keep sending goback=no.
        If Request("goback") = "no" Then
            Session("goback") = "no"
        Else
            Session.Remove("goback")
        End If
        '-------------------------------------------------------------------
        BasicListGet()
        '-------------------------------------------------------------------
    End Sub
    Public Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim merror As String
        Dim lasterr As Exception = Server.GetLastError()
        ' Newlines are flattened so the whole message fits in one query parameter.
        merror = Replace(lasterr.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(merror))
    End Sub

    Private Sub BasicListGet()
        strASQL = "SELECT * FROM basics Order by b_menu"
        Dim AD As Object
        ' The cache entry must exist, or ToString on Nothing throws.
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            AD = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            AD = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        ' AD is an Object, so GetData is bound late and returns a reader.
        UR = AD.GetData(strAConn, _
                        strASQL)

        DataList1.DataSource = UR
        DataList1.DataBind()
        ' DataBind has consumed the reader, so it can be closed now.
        UR.Close()
        AD = Nothing
    End Sub
    Private Sub LoadBasicPath()
        ' Doubling single quotes keeps the table value inside the SQL string literal.
        Dim strSelect As String = "SELECT * FROM basics where b_menu ='" & Replace(CStr(Session("table")), "'", "''") & "'"
        Dim ra
        Dim AD As Object
        Dim strApath As String
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            AD = New AdminOleDb
            strAConn = GlobConn.OleConn
        Else
            AD = New AdminSql
            strAConn = GlobConn.SqlConn
        End If
        ra = AD.GetData(strAConn, strSelect)
        Try
            ' Finally still closes the reader if reading b_path fails.
            ra.Read()
            AD = Nothing
            ' A root application stores an empty prefix instead of "/".
            If Request.ApplicationPath = "/" Then
                strApath = ""
            Else
                strApath = Request.ApplicationPath
            End If
            Session("strpath") = strApath
            Session("b_path") = ra("b_path")

        Finally
            ra.Close()
        End Try
        ra = Nothing

        '-------------------------------------------------------------------
        Load_Frames("load_basics", True)
        '-------------------------------------------------------------------
    End Sub
    Private Sub Load_Frames(ByVal ScriptKey As String, ByVal WithFrames As Boolean)
        Dim strScript As String = "<script language=javascript>"
        If WithFrames Then
            strScript = strScript & "content('" & "basics.aspx" & "');" & _
            "header('" & "header.aspx" & "');" & _
            ""
        End If

        strScript = strScript & "</" & "script>"

        ' The key keeps the script from being registered twice on one page.
        If Not IsClientScriptBlockRegistered(ScriptKey) Then
            RegisterClientScriptBlock(ScriptKey, strScript)
        End If
    End Sub
    Function udsel(ByVal str As String) As String
        ' With basicid=7, the value "7" gets DataTD and all other values get AltDataTD.
        If str = Request("basicid") Then
            str = "DataTD"
        Else
            str = "AltDataTD"
        End If
        Return (str)
    End Function
End Class
