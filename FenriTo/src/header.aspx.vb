Imports System.Resources
Imports System.ComponentModel
Imports Xheo.Licensing
Imports System.Windows.Forms


Public Class header
    Inherits System.Web.UI.Page
    Public strDBTable As String
    Public strDBTab, m_modus, status As System.Web.UI.WebControls.Label
    Public size1 As System.Web.UI.WebControls.Button
    Public size As System.Web.UI.WebControls.PlaceHolder

    Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(header), Me)
    End Sub

    Overloads Overrides Sub Dispose()
        MyBase.Dispose()

        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub
    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
    ''' <summary>
    ''' The long-lived utmcookie decides access: a missing or invalid one redirects to err.aspx. A
    ''' valid one re-issues utmlogin_ok whenever that marker is absent or invalid, so the other
    ''' pages' checks pass again.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        'Login Check
        If Request.Cookies("utmcookie") Is Nothing Then
            Response.Redirect("err.aspx")
        ElseIf LoginMark.IsValid(Request.Cookies("utmcookie")) Then
            Dim cook As System.Web.HttpCookie = Request.Cookies("utmlogin_ok")
            If Not LoginMark.IsValid(cook) Then
                Response.Cookies("utmlogin_ok").Value = LoginMark.Make("utmlogin_ok")
            End If
        Else
            Response.Redirect("err.aspx")
        End If

        'Check SqlConnection
        If Request("utm_db_conn") <> "" Then
            Cache("utm_db_conn") = Request("utm_db_conn")
            Session.RemoveAll()
            RegisterFrameScript("content('start_content.aspx');", "parent.QuickDown();menu('start_menu.aspx');", "ref_index", 1)
        Else
            If Cache("utm_db_conn") Is Nothing Then
                Cache("utm_db_conn") = "OleDbConn"
            End If
        End If
        Dim conns As New connections

        ' Only the exact value OleDbConn shows MS-Access; every other value is labelled SQL
        ' Server. In both branches conns.sgo decides whether the status shows the local machine
        ' name or the remote text.
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            m_modus.Text = "MS- Access"
            If conns.sgo = True Then
                status.Text = rs.GetString("2-status_loc") & " " & SystemInformation.ComputerName.ToString
            Else
                status.Text = rs.GetString("2-status_rem")
            End If
        Else
            m_modus.Text = "SQL Server"
            If conns.sgo = True Then
                status.Text = rs.GetString("2-status_loc") & " " & SystemInformation.ComputerName.ToString
            Else
                status.Text = rs.GetString("2-status_rem")
            End If
        End If

        ' Under VB comparison an empty string equals Nothing, so a missing table and a blank table
        ' both show the no-table text.
        If Session("table") = Nothing Then
            strDBTab.Text = rs.GetString("2-notable")
        Else
            strDBTab.Text = Session("table")
        End If

        ' Session page is start_menu.aspx without a table and basics.aspx for the table basics.
        ' Every other table gives menu.aspx and reveals the size placeholder; the third condition
        ' is simply the remaining case.
        If Session("table") = Nothing Then
            Session("page") = "start_menu.aspx"
        ElseIf Session("table") = "basics" Then
            Session("page") = "basics.aspx"
        ElseIf Not Session("table") = Nothing And Session("table") <> "basics" Then
            Session("page") = "menu.aspx"
            size.Visible = True
        End If

        ' dynamic menu 
        '****Quick Buttons
        If Request("action") = "help" Then
            size1.Enabled = False
            RegisterFrameScript("content('../help/index.aspx?help=overview');", "parent.QuickDown();menu('../help/default.aspx');", "helpindex", 1)
        End If
        If Request("action") = "quick" Then
            size1.Enabled = False
            RegisterFrameScript("parent.QuickUp('?quick=quick_index');", "", "quickindex", 0)
        End If

        'Refresh index.aspx
        If Request("refresh") = "frames" Then
            RegisterFrameScript("content('start_content.aspx');", "quick('../help/quick/index.aspx?quick=quick_index');menu('start_menu.aspx');", "refreshpage", 1)
        End If

        ' On a first request a Nothing size matches Case "" and shows a bare label; a stored size
        ' such as 2.5 kb is appended.
        If Page.IsPostBack = False Then
            Select Case Session("size")
                Case ""
                    size1.Text = "Output: "
                Case Else
                    size1.Text = "Output: " & Session("size").ToString
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The page URL without its query has header.aspx replaced by m_size.aspx and gets the session
    ''' table appended. The server then requests that page itself and counts characters, not bytes:
    ''' 2500 characters give 2500/1000 = 2.5, stored and shown as 2.5 kb.
    ''' </summary>
    Sub CheckSize(ByVal Source As Object, ByVal E As EventArgs)
        Dim uri As Uri = Request.Url
        Dim loc As String = uri.GetLeftPart(UriPartial.Path)
        Dim newloc As String = Replace(loc, "header.aspx", "m_size.aspx") & "?table=" & Server.UrlEncode(Session("table"))

        Dim req As Net.WebRequest = Net.WebRequest.Create(newloc)
        Dim resp As Net.WebResponse = req.GetResponse()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(resp.GetResponseStream)
        Dim html As String = sr.ReadToEnd()
        sr.Close()
        Session("size") = (html.Length / 1000).ToString & " kb"
        size1.Text = "Output: " & (html.Length / 1000).ToString & " kb"

    End Sub
    ''' <summary>
    ''' Only withSecond = 1 appends the second script; any other value drops it. The key is not
    ''' checked first, and RegisterClientScriptBlock keeps just the first block under a given key.
    ''' </summary>
    Private Sub RegisterFrameScript(ByVal firstScript As String, ByVal secondScript As String, ByVal key As String, ByVal withSecond As Integer)
        Dim strScript As String = "<script language=javascript>"
        strScript &= firstScript
        If withSecond = 1 Then
            strScript &= secondScript
        End If
        strScript &= "</"
        strScript &= "script>"
        RegisterClientScriptBlock(key, strScript)
    End Sub


End Class
