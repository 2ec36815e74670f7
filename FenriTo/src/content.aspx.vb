Imports System.Web
Imports System.Web.UI
Imports System.configuration
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Web.UI.WebControls

Imports CalveTra

''' <summary>
''' Edits one item of a menu stored in the database table named by Session("table"), and applies
''' single properties to many items at once. Page_Load checks the login cookie, then ItemLoad reads
''' the selected row, chacksort and set_var query the item's siblings and children, and Set_Table
''' reads the menu's basics row to choose which alignment inputs to show. Each button handler picks
''' AdminOleDb or AdminSql by the cached "utm_db_conn" setting and calls the matching data method.
''' Most handlers then call Col_Layer, which redirects to content.aspx?reload=ok, so the same load
''' sequence runs again and the frames refresh. Session("iid"), Session("child") and
''' Session("parent") tie every handler to the current item, and the open reader UR carries that
''' item's columns to the markup.
''' </summary>
<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class content
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shows the image check message from Menu_Update; a successful update clears it.
    ''' </summary>
    Public strErr As System.Web.UI.WebControls.Label
    Public GlobConn As New connections
    Public Res as New resource
    ''' <summary>
    ''' Taken from Res when the page object is built; every button caption in Page_Load is looked up
    ''' in it by key.
    ''' </summary>
    public rs as System.Resources.ResourceSet = Res.rs
    Public OneDropTab As System.Web.UI.WebControls.Button
    Public DropTab As System.Web.UI.WebControls.Button
    Public DropCancel As System.Web.UI.WebControls.Button
    Public Up As System.Web.UI.WebControls.Button
    Public Down As System.Web.UI.WebControls.Button
    Public Mem As System.Web.UI.WebControls.Button
    Public imagelevel As System.Web.UI.WebControls.Button
    Public imagelevel_p As System.Web.UI.WebControls.Button
    Public imagelevel_c As System.Web.UI.WebControls.Button
    Public overimagelevel As System.Web.UI.WebControls.Button
    Public overimagelevel_p As System.Web.UI.WebControls.Button
    Public overimagelevel_c As System.Web.UI.WebControls.Button
    Public eximagelevel As System.Web.UI.WebControls.Button
    Public eximagelevel_p As System.Web.UI.WebControls.Button
    Public eximagelevel_c As System.Web.UI.WebControls.Button
    Public bgall as System.Web.UI.WebControls.Button
    Public bglevel as System.Web.UI.WebControls.Button
    Public exbgall as System.Web.UI.WebControls.Button
    Public exbglevel as System.Web.UI.WebControls.Button
    Public bgmoverall as System.Web.UI.WebControls.Button
    Public bgmoverlevel as System.Web.UI.WebControls.Button
    Public cssall as System.Web.UI.WebControls.Button
    Public csslevel as System.Web.UI.WebControls.Button
    Public csstdall as System.Web.UI.WebControls.Button
    Public csstdlevel as System.Web.UI.WebControls.Button
    Public update As System.Web.UI.WebControls.Button
    Public p_mbga As System.Web.UI.WebControls.PlaceHolder
    Public p_exmbga As System.Web.UI.WebControls.PlaceHolder
    Public p_ovmbga As System.Web.UI.WebControls.PlaceHolder
    Public ts_align As System.Web.UI.WebControls.PlaceHolder
    Public tsall as System.Web.UI.WebControls.Button
    Public tslevel as System.Web.UI.WebControls.Button
    Public rhall as System.Web.UI.WebControls.Button
    Public rhlevel as System.Web.UI.WebControls.Button
    Public urlstrall as System.Web.UI.WebControls.Button
    Public urlstrlevel as System.Web.UI.WebControls.Button
    Public parentall as System.Web.UI.WebControls.Button
    Public parentlevel as System.Web.UI.WebControls.Button
    Public childall as System.Web.UI.WebControls.Button
    Public childlevel as System.Web.UI.WebControls.Button
    Public Sort As System.Web.UI.WebControls.Button
    Public DelS As System.Web.UI.WebControls.Button
    Public strAConn As String
    Public strASQL As String
    ''' <summary>
    ''' Late-bound reader that holds the current item row after ItemLoad; Col_Level reuses it for a
    ''' scan of the whole table, so each reassignment first closes the reader it replaces.
    ''' </summary>
    Public UR
    ''' <summary>
    ''' Reader over the menu's basics row, used and closed inside Set_Table.
    ''' </summary>
    Public BR
    Public strBSQL As String
    Public strCSQL As String
    ''' <summary>
    ''' The str_ fields hold the current row's values after ItemLoad splits them for the markup: for
    ''' example, m_bg "#cccccc,left" gives str_mbg "#cccccc" and str_mbga "left".
    ''' </summary>
    Public str_mbga as String
    Public str_mbg as String
    Public str_exmbg as String
    Public str_exmbga as String
    Public str_ovmbg as String
    Public str_ovmbga as String
    Public str_ts_align as String
    Public str_m_tooltip as String
    ''' <summary>
    ''' Reader from chacksort over the highest m_sort among the current item's siblings.
    ''' </summary>
    Public MaxS
    ''' <summary>
    ''' Number of rows whose m_parent equals Session("child"), counted by set_var; it is 0 when the
    ''' current item has no children.
    ''' </summary>
    Public strCheck as Integer
    ''' <summary>
    ''' Joined from three parts, giving "colorsystem/picker_site.gif".
    ''' </summary>
    Public picker as String = "colorsystem"+"/"+"picker_site"+".gif"
    Private objLicense As System.ComponentModel.License = Nothing

    ''' <summary>
    ''' LicenseManager.Validate throws a LicenseException when no valid license is granted, so the
    ''' page is never created without one; the returned license is kept so Dispose can release it.
    ''' </summary>
    Public Sub New()
        objLicense = LicenseManager.Validate(GetType(content), Me)
    End Sub

    Public Shadows Sub Dispose()
        ' The base page is released first, and then the license; setting the field to Nothing
        ' makes a second call skip the license step.
        MyBase.Dispose()
        If Not objLicense Is Nothing Then
            objLicense.Dispose()
            objLicense = Nothing
        End If
    End Sub

    Sub Page_Load (ByVal sender As Object, ByVal e As EventArgs)
        Dim Cook As HttpCookieCollection = Request.Cookies
        ' Response.Redirect ends the response by default, so for a visitor without a valid login
        ' cookie no later line of Page_Load runs.
        If Not LoginMark.IsValid(Cook("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        Dim at As String = Request("reload")
        ' "ok" arrives from Col_Layer's redirect; this path also registers script that reloads the
        ' header and menu frames. ItemLoad must run first because it sets Session("parent") for
        ' chacksort and Session("child") for set_var.
        Select Case at
            Case "ok"
                Reload_Frames("child_new_load", True)
                ItemLoad()
                chacksort()
                set_var()
                Set_Table()
        End Select
        ' Request("reload") is Nothing when the parameter is absent, and VB compares Nothing as
        ' equal to "", so a plain first visit also loads the item. Any reload value other than
        ' "ok" or empty skips loading altogether.
        If Request("reload") = "" Then
            ItemLoad()
            chacksort()
            set_var()
            Set_Table()
        End If
        ' Captions are set on every request, postbacks included, so a language change in the
        ' resource set shows at once.
        Up.Text=rs.GetString("4-up")
        Down.Text=rs.GetString("4-down")
        OneDropTab.Text=rs.GetString("4-onedroptab")
        DropTab.Text=rs.GetString("4-droptab")
        DropCancel.Text=rs.GetString("4-dropcancel")
        Mem.Text=rs.GetString("4-buttsetmember")
        imagelevel.Text=rs.GetString("4-level")
        imagelevel_p.Text=rs.GetString("4-parent")
        imagelevel_c.Text=rs.GetString("4-children")
        overimagelevel.Text=rs.GetString("4-level")
        overimagelevel_p.Text=rs.GetString("4-parent")
        overimagelevel_c.Text=rs.GetString("4-children")
        eximagelevel.Text=rs.GetString("4-level")
        eximagelevel_p.Text=rs.GetString("4-parent")
        eximagelevel_c.Text=rs.GetString("4-children")
        bgall.Text=rs.GetString("4-all")
        bglevel.Text=rs.GetString("4-level")
        exbgall.Text=rs.GetString("4-all")
        exbglevel.Text=rs.GetString("4-level")
        bgmoverall.Text=rs.GetString("4-all")
        bgmoverlevel.Text=rs.GetString("4-level")
        cssall.Text=rs.GetString("4-all")
        csslevel.Text=rs.GetString("4-level")
        csstdall.Text=rs.GetString("4-all")
        csstdlevel.Text=rs.GetString("4-level")
        tsall.Text=rs.GetString("4-all")
        tslevel.Text=rs.GetString("4-level")
        rhall.Text=rs.GetString("4-all")
        rhlevel.Text=rs.GetString("4-level")
        urlstrall.Text=rs.GetString("4-all")
        urlstrlevel.Text=rs.GetString("4-level")
        parentall.Text=rs.GetString("4-all")
        parentlevel.Text=rs.GetString("4-level")
        childall.Text=rs.GetString("4-all")
        childlevel.Text=rs.GetString("4-level")
        update.Text=rs.GetString("4-update")
    End Sub
    Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim errorMsg as String
        ' Newlines become spaces so the whole exception text fits into one query-string value,
        ' which UrlEncode then escapes.
        errorMsg = Replace(Server.GetLastError().ToString(), Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(errorMsg))
    End Sub
    ' The view reads UR while it is drawn: its reader (and connection) is closed when the page unloads.
    Sub Page_Unload(ByVal Source As Object, ByVal E As EventArgs)
        If Not UR Is Nothing Then UR.Close()
    End Sub
    Private Sub Set_Table()
        ' Reads the basics row whose b_menu equals the current menu table name.
        strASQL="SELECT * FROM basics where b_menu='" & Session("table") & "'"
        Dim Vseg
        ' The same backend choice repeats in every method: "OleDbConn" selects the OleDb data
        ' class and connection string, and any other cached value selects the SQL Server pair.
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            Vseg=New AdminOleDb()
            strAConn=GlobConn.OleConn
        Else
            Vseg=New AdminSql
            strAConn=GlobConn.SqlConn
        End If
        BR=Vseg.GetData(strAConn,strASQL)
        ' Only the first row is read, and the row is assumed to exist.
        BR.Read()
        Vseg=Nothing
        ' A "#bm" or "#bt" marker anywhere in b_tablewidth turns on the four alignment
        ' placeholders; without one they keep the visibility set in the markup.
        If InStr(BR("b_tablewidth"),"#bm")>=1 Or InStr(BR("b_tablewidth"),"#bt")>=1 Then
            p_mbga.Visible=True
            p_exmbga.Visible=True
            p_ovmbga.Visible=True
            ts_align.Visible=True
        End if
        BR.Close()
    End Sub
    Private Sub chacksort()
        ' Single quotes in the parent value are doubled, so a parent such as O'Neil stays inside
        ' the SQL string literal.
        strBSQL="select max(m_sort) as mx from "  & Session("table") & " where m_parent='" & Replace(Session("parent").ToString, "'", "''") & "'"
        Dim Vser
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            Vser=New AdminOleDb()
            strAConn=GlobConn.OleConn
        Else
            Vser=New AdminSql
            strAConn=GlobConn.SqlConn
        End If
        MaxS=Vser.GetData(strAConn,strBSQL)
        ' The reader is advanced to its single aggregate row and then closed before the method
        ' returns.
        MaxS.Read()
        MaxS.Close()
        Vser=Nothing
    End Sub
    Private Sub set_var()
        ' Selects the children of the item named by Session("child") so that set_var can count
        ' them.
        strASQL="select * from "  & Session("table") & " where m_parent='" & Replace(Session("child"), "'", "''") & "'"
        Dim ConnAdapter
        dim dsnew As System.Data.DataSet
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            strAConn=GlobConn.OleConn
            dim AConnOle As New System.Data.OleDb.OleDbConnection(strAConn)
            ConnAdapter= New System.Data.OleDb.OleDbDataAdapter(strASQL,AConnOle)
            AConnOle.Close()
        Else
            strAConn=GlobConn.SqlConn
            dim AConnSql As New System.Data.SqlClient.SqlConnection(strAConn)
            ConnAdapter = New System.Data.SqlClient.SqlDataAdapter(strASQL, AConnSql)
            AConnSql.Close()
        End If
        dsnew = New System.Data.DataSet
        ' Fill opens the connection itself and closes it again when it finds the connection
        ' closed, so the earlier Close calls on never-opened connections do not stop it.
        ConnAdapter.Fill(dsnew, "par")
        strCheck=dsnew.Tables("par").Rows.Count
    End Sub
    ''' <summary>
    ''' Applies one posted property to every row of the menu table; CommandName selects both the
    ''' column and how the posted value is formed.
    ''' </summary>
    Sub Col_All(Src As object, Args As CommandEventArgs)
        Dim Col_Param As String
        Dim Col_Table As String
        Dim ConnAll
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            ConnAll=New AdminOleDb()
            strAConn=GlobConn.OleConn
        Else
            ConnAll=New AdminSql
            strAConn=GlobConn.SqlConn
        End if
        If Args.CommandName="bgall" Then
            Col_Table="m_bg"
            ' Colour and alignment are stored together: m_bg "#ff0000" with m_bga "center" gives
            ' "#ff0000,center", and with an empty m_bga gives just "#ff0000". ItemLoad splits the
            ' value at the comma again.
            Col_Param=Request.Params("m_bg") & IIf(Len(Request.Params("m_bga"))>0,","+Request.Params("m_bga"),"")
        End If
        If Args.CommandName="exbgall" Then
            Col_Table="m_exbg"
            Col_Param=Request.Params("m_exbg") & IIf(Len(Request.Params("m_exbga"))>0,","+Request.Params("m_exbga"),"")
        End If
        If Args.CommandName="bgmoverall" Then
            Col_Table="m_bgmover"
            Col_Param=Request.Params("m_bgmover") & IIf(Len(Request.Params("m_ovbga"))>0,","+Request.Params("m_ovbga"),"")
        End If
        If Args.CommandName="csstdall" Then
            Col_Table="m_csstd"
            Col_Param=Request.Params("m_csstd")
        End If
        If Args.CommandName="cssall" Then
            Col_Table="m_css"
            Col_Param=Request.Params("m_css")
        End If
        If Args.CommandName="tsall" Then
            Col_Table="m_ts"
            ' CInt turns the posted text into a number, which is stored back as text: "12" gives
            ' "12". Text that is not numeric throws, and Page_Error handles it.
            Col_Param=CInt(Request.Params("m_ts"))
        End If
        If Args.CommandName="rhall" Then
            Col_Table="m_rh"
            Col_Param=CInt(Request.Params("m_rh"))
        End If
        If Args.CommandName="urlstrall" Then
            Col_Table="m_urlstring"
            ' An empty URL-string choice is stored as the text "false".
            Col_Param=IIf(Request.Params("m_urlstring") <>"",Request.Params("m_urlstring"),"false")
        End If
        If Args.CommandName="parentall" Then
            Col_Table="m_exurl"
            ' The "#spacer" choice is stored as an empty string, so no parent URL is kept;
            ' Menu_Update applies the same rule.
            Col_Param=IIf(Request.Params("m_exurl").ToString="#spacer","",Request.Params("m_exurl"))
        End If
        If Args.CommandName="childall" Then
            Col_Table="m_url"
            Col_Param=Request.Params("m_url")
        End If
        ' Col_Param and Col_Table stay Nothing when no branch matched the CommandName.
        ConnAll.ColAll(Session("table"),strAConn,Col_Param,Col_Table)
        ConnAll=Nothing
        ' The redirect ends this response, so the page reloads with reload=ok and shows the
        ' changed data.
        Col_Layer()
    End Sub
    ''' <summary>
    ''' Works like Col_All, but only on the rows whose m_parent equals the posted strparent, so one
    ''' level of the menu changes.
    ''' </summary>
    Sub Col_Level(Src As object, Args As CommandEventArgs)
        Dim Col_Param As String
        Dim Col_Table As String
        Dim Col_Param_ch As String
        strASQL="SELECT * FROM " & Session("table")
        Dim ConnRead
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            ConnRead=new AdminOleDb
            strAConn=GlobConn.OleConn
        Else
            ConnRead=new AdminSql
            strAConn=GlobConn.SqlConn
        End if
        ' Any reader left open by ItemLoad is closed before UR is reused for the full table scan.
        If Not UR Is Nothing Then UR.Close()
        UR=ConnRead.GetData(strAConn,strASQL)
        Dim ConnAdminOle
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            ConnAdminOle=new AdminOleDb
            strAConn=GlobConn.OleConn
        Else
            ConnAdminOle=new AdminSql
            strAConn=GlobConn.SqlConn
        End if
        If Args.CommandName="eximagelevel" Then
            Col_Table="m_eximage"
            Col_Param=Request.Params("m_eximage")
        End If
        If Args.CommandName="imagelevel" Then
            Col_Table="m_image"
            Col_Param=Request.Params("m_image")
        End If
        If Args.CommandName="overimagelevel" Then
            Col_Table="m_overimage"
            Col_Param=Request.Params("m_overimage")
        End If
        If Args.CommandName="bglevel" Then
            Col_Table="m_bg"
            Col_Param=Request.Params("m_bg") & IIf(Len(Request.Params("m_bga"))>0,","+Request.Params("m_bga"),"")
        End If
        If Args.CommandName="exbglevel" Then
            Col_Table="m_exbg"
            Col_Param=Request.Params("m_exbg") & IIf(Len(Request.Params("m_exbga"))>0,","+Request.Params("m_exbga"),"")
        End If
        If Args.CommandName="bgmoverlevel" Then
            Col_Table="m_bgmover"
            Col_Param=Request.Params("m_bgmover") & IIf(Len(Request.Params("m_ovbga"))>0,","+Request.Params("m_ovbga"),"")
        End If
        If Args.CommandName="csstdlevel" Then
            Col_Table="m_csstd"
            Col_Param=Request.Params("m_csstd")
        End If
        If Args.CommandName="csslevel" Then
            Col_Table="m_css"
            Col_Param=Request.Params("m_css")
        End If
        If Args.CommandName="tslevel" Then
            Col_Table="m_ts"
            Col_Param=CInt(Request.Params("m_ts"))
        End If
        If Args.CommandName="rhlevel" Then
            Col_Table="m_rh"
            Col_Param=CInt(Request.Params("m_rh"))
        End If
        If Args.CommandName="urlstrlevel" Then
            Col_Table="m_urlstring"
            Col_Param=IIf(Request.Params("m_urlstring") <>"",Request.Params("m_urlstring"),"false")
        End If
        If Args.CommandName="parentlevel" Then
            Col_Table="m_exurl"
            Col_Param=IIf(Request.Params("m_exurl").ToString="#spacer","",Request.Params("m_exurl"))
        End If
        If Args.CommandName="childlevel" Then
            Col_Table="m_url"
            Col_Param=Request.Params("m_url")
        End If
        ' Collects the ids of matching rows as a comma list: rows 4, 7 and 9 under strparent give
        ' "4,7,9," before the trim below.
        Do While UR.Read()
            If UR("m_parent")=Request.Params("strparent") Then
                Col_Param_ch=Col_Param_ch & UR("m_id") & ","
            End If
        Loop
        ' The trailing comma is cut off, so ColLevel receives "4,7,9".
        Col_Param_ch=Left(Col_Param_ch,Len(Col_Param_ch)-1)
        ConnAdminOle.ColLevel(Session("table"),strAConn,Col_Param,Col_Table,Col_Param_ch)
        ConnAdminOle=Nothing
        UR.Close()
        Col_Layer()
    End Sub
    ''' <summary>
    ''' Sets an image column either on every item that has children ("parent_" commands) or on every
    ''' item that has none ("child_" commands). It works by checking each row's m_child against the
    ''' set of all m_parent values.
    ''' </summary>
    Sub Image_Level(Src As object, Args As CommandEventArgs)
        Dim Col_Param As String
        Dim Col_Table As String
        Dim Col_Param_ch As String
        Dim result_bach As String
        strASQL="SELECT * FROM " & Session("table")
        Dim ConnAdapter
        Dim converData As System.Data.DataSet
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            strAConn=GlobConn.OleConn
            dim AConnOle As New System.Data.OleDb.OleDbConnection(strAConn)
            ConnAdapter= New System.Data.OleDb.OleDbDataAdapter(strASQL,AConnOle)
            AConnOle.Close()
        Else
            strAConn=GlobConn.SqlConn
            dim AConnSql As New System.Data.SqlClient.SqlConnection(strAConn)
            ConnAdapter = New System.Data.SqlClient.SqlDataAdapter(strASQL, AConnSql)
            AConnSql.Close()
        End If
        converData = New System.Data.DataSet
        ConnAdapter.Fill(converData, "Menu")
        Dim ConnAdminOle
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            ConnAdminOle=new AdminOleDb
            strAConn=GlobConn.OleConn
        Else
            ConnAdminOle=new AdminSql
            strAConn=GlobConn.SqlConn
        End if
        If Args.CommandName="parent_image" Then
            Col_Table="m_image"
            Col_Param=Request.Params("m_image")
        End If
        If Args.CommandName="child_image" Then
            Col_Table="m_image"
            Col_Param=Request.Params("m_image")
        End If
        If Args.CommandName="parent_overimage" Then
            Col_Table="m_overimage"
            Col_Param=Request.Params("m_overimage")
        End If
        If Args.CommandName="child_overimage" Then
            Col_Table="m_overimage"
            Col_Param=Request.Params("m_overimage")
        End If
        If Args.CommandName="parent_eximage" Then
            Col_Table="m_eximage"
            Col_Param=Request.Params("m_eximage")
        End If
        If Args.CommandName="child_eximage" Then
            Col_Table="m_eximage"
            Col_Param=Request.Params("m_eximage")
        End If
        ' Each row's m_parent is appended, so the list holds every node that has at least one
        ' child.
        For each TheRow as DataRow In converData.Tables(0).Rows
            Col_Param_ch = Col_Param_ch & TheRow("m_parent") & ","
        Next
        ' The leading comma makes each value comma-wrapped, so a search for ",a," cannot match
        ' inside "ba" or "a_1". Example: rows with parents "root" and "a" give ",root,a,".
        Col_Param_ch="," & Col_Param_ch
        For each TheRow as DataRow In converData.Tables(0).Rows
            ' A row counts as a parent when its m_child occurs in the parent list: with
            ' ",root,a,", a row whose m_child is "a" matches and one whose m_child is "a_1" does
            ' not.
            If (Args.CommandName="parent_image" Or Args.CommandName="parent_eximage" Or Args.CommandName="parent_overimage") AndAlso InStr(Col_Param_ch,"," & TheRow("m_child") & ",")>=1 Then
                result_bach=result_bach & TheRow("m_id") & ","
            End If
            ' The opposite test: rows whose m_child never appears as anyone's m_parent are the
            ' leaves.
            If (Args.CommandName="child_image" Or Args.CommandName="child_eximage" Or Args.CommandName="child_overimage") AndAlso InStr(Col_Param_ch,"," & TheRow("m_child") & ",")<1 Then
                result_bach=result_bach & TheRow("m_id") & ","
            End If
        Next
        ' When no row qualifies, nothing is written, but Col_Layer still reloads the page.
        If result_bach<>"" Then
            result_bach=Left(result_bach,Len(result_bach)-1)
            ConnAdminOle.ColLevel(Session("table"),strAConn,Col_Param,Col_Table,result_bach)
        End If
        ConnAdminOle=Nothing
        Col_Layer()
    End Sub
    ''' <summary>
    ''' Moves the posted item one place up among the siblings of Session("parent"); only a postback
    ''' acts.
    ''' </summary>
    Sub Sort_Up(sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            Dim M_id As Integer
            Dim M_sort As Integer
            Dim VserUp
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                VserUp=New AdminOleDb()
                strAConn=GlobConn.OleConn
            Else
                VserUp=New AdminSql
                strAConn=GlobConn.SqlConn
            End if
            ' The posted strings are converted to Integer implicitly, so text that is not numeric
            ' throws and is handled by Page_Error.
            M_id=Request.Params("m_id")
            M_sort=Request.Params("m_sort")
            VserUp.Sort_Up(Session("table"),strAConn,M_id,M_sort,Session("parent").ToString)
            VserUp=Nothing
            Col_Layer()
        End If
    End Sub
    Sub Sort_Down(sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            Dim M_id As Integer
            Dim M_sort As Integer
            Dim VserDown
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                VserDown=New AdminOleDb()
                strAConn=GlobConn.OleConn
            Else
                VserDown=New AdminSql
                strAConn=GlobConn.SqlConn
            End if
            M_id=Request.Params("m_id")
            M_sort=Request.Params("m_sort")
            VserDown.Sort_Down(Session("table"),strAConn,M_id,M_sort,Session("parent").ToString)
            VserDown=Nothing
            Col_Layer()
        End If
    End Sub
    ''' <summary>
    ''' Sets a manual sort number for each child of the current parent, taken from the digits after
    ''' the last underscore of its m_child.
    ''' </summary>
    Sub SetSort(sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            Dim M_sort As String
            Dim VserSort,Urst
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                VserSort=New AdminOleDb()
                strAConn=GlobConn.OleConn
            Else
                VserSort=New AdminSql
                strAConn=GlobConn.SqlConn
            End if
            strASQL="select m_child from " & Session("table") & " where m_parent='" & Replace(Session("parent").ToString, "'", "''") & "'"
            Urst=VserSort.GetData(strAConn,strASQL)
            Do While Urst.Read()
                M_sort=""
                ' Suffix rules: "menu_5" gives "5", "menu_12" gives "12", and a tail with no
                ' underscore in its last three characters, such as "menu123", gives "123". A tail
                ' like "ab_" matches none of the rules and leaves M_sort empty.
                If Right(Urst("m_child"),2).StartsWith("_") Then
                    M_sort=Right(Urst("m_child"),1)
                ElseIf Right(Urst("m_child"),3).StartsWith("_") Then
                    M_sort=Right(Urst("m_child"),2)
                ElseIf InStr(Right(Urst("m_child"),3),"_")<1 Then
                    M_sort=Right(Urst("m_child"),3)
                End If
                ' Each child's sort value is written while the reader is still on that row.
                VserSort.Sort(Session("table"),strAConn,M_sort,Urst("m_child"),Session("parent").ToString)
            Loop
            VserSort=Nothing
            Urst.Close()
            Col_Layer()
        End If
    End Sub
    ''' <summary>
    ''' Writes 0 as the sort value for every child of the current parent; ItemLoad treats 0 as
    ''' automatic ordering.
    ''' </summary>
    Sub DelSort(sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            Dim TheConn
            Dim DelRs
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                TheConn=new AdminOleDb
                strAConn=GlobConn.OleConn
            Else
                TheConn=new AdminSql
                strAConn=GlobConn.SqlConn
            End if
            strASQL="select m_child from " & Session("table") & " where m_parent='" & Replace(Session("parent").ToString, "'", "''") & "'"
            DelRs=TheConn.GetData(strAConn,strASQL)
            Do while DelRs.Read()
                TheConn.Sort(Session("table"),strAConn,0,DelRs("m_child"),Session("parent").ToString)
            Loop
            TheConn=Nothing
            DelRs.Close()
            Col_Layer()
        End If
    End Sub
    ''' <summary>
    ''' Loads the current item into UR and the session, and sets the sort buttons and the split
    ''' colour and tooltip fields that the markup shows.
    ''' </summary>
    Private Sub ItemLoad()
        If Request("iid") <> Nothing Then
            Session("iid")=Request("iid")
            ' The child key comes from a parameter named "s" plus the table name: for table
            ' "menu1", that is "smenu1".
            Session("child")=Request("s" & Session("table"))
        End If
        ' With no item chosen, m_id=0 is queried.
        If Session("iid")="" Then
            strASQL="SELECT * FROM " & Session("table") & " where m_id=0"
        Else
            ' Val reads only the leading number, so "12abc" gives 12 and "abc" gives 0, which
            ' keeps the SQL numeric.
            strASQL="SELECT * FROM " & Session("table") & " where m_id=" & Val(Session("iid"))
        End If
        Dim ConnItem
        If Cache("utm_db_conn").ToString = "OleDbConn" then
            ConnItem=New AdminOleDb()
            strAConn=GlobConn.OleConn
        Else
            ConnItem=New AdminSql
            strAConn=GlobConn.SqlConn
        End If
        If Not UR Is Nothing Then UR.Close()
        UR=ConnItem.GetData(strAConn,strASQL)
        ' Only the first row is read, and UR stays open on it for the markup until Page_Unload
        ' closes it.
        UR.Read()
        Session("m_lfd")=UR("m_lfd")
        ' Session("parent") set here scopes chacksort, Sort_Up, Sort_Down, SetSort and DelSort to
        ' this item's siblings.
        Session("parent")=UR("m_parent")
        ConnItem=Nothing
        ' m_sort 0 means automatic ordering: the automatic button is then shown as active and
        ' disabled; otherwise the manual button is.
        If UR("m_sort")=0 Then
            DelS.CssClass="buttonup"
            DelS.Enabled=False
            DelS.Text=rs.GetString("4-m_sort_auto")
            Sort.Text=rs.GetString("4-m_sort_man")
        Else
            Sort.CssClass="buttonup"
            Sort.Enabled=False
            Sort.Text=rs.GetString("4-m_sort_man")
            DelS.Text=rs.GetString("4-m_sort_auto")
        End If
        Dim arrBg As System.Array
        Dim arrExBg As System.Array
        Dim arrOvBg As System.Array
        str_mbg=""
        str_mbga=""
        If IsDBNull(UR("m_bg")) Then
            str_mbg=""
            str_mbga=""
        ElseIf Len(UR("m_bg"))>0 And Not InStr(UR("m_bg").ToString,",")<1 Then
            arrBg=Split(UR("m_bg"),",")
            If Not arrBg.GetValue(0) Is Nothing Then
                str_mbg=arrBg.GetValue(0).ToString
            Else
                str_mbg=""
            End If
            If Not arrBg.GetValue(1) Is Nothing Then
                str_mbga=arrBg.GetValue(1).ToString
            Else
                str_mbga=""
            End If
        Else
            str_mbg=UR("m_bg").ToString
        End If
        str_exmbg=""
        str_exmbga=""
        If IsDBNull(UR("m_exbg")) Then
            str_exmbg=""
            str_exmbga=""
        ElseIf Len(UR("m_exbg"))>0 And (InStr(UR("m_exbg").ToString,",")<1)=False Then
            arrExBg=Split(UR("m_exbg"),",")
            If Not arrExBg.GetValue(0) Is Nothing Then
                str_exmbg=arrExBg.GetValue(0).ToString
            Else
                str_exmbg=""
            End If
            If Not arrExBg.GetValue(1) Is Nothing Then
                str_exmbga=arrExBg.GetValue(1).ToString
            Else
                str_exmbga=""
            End If
        Else
            str_exmbg=UR("m_exbg").ToString
        End If
        str_ovmbg=""
        str_ovmbga=""
        If IsDBNull(UR("m_bgmover")) Then
            str_ovmbg=""
            str_ovmbga=""
        ElseIf Len(UR("m_bgmover"))>0 And InStr(UR("m_bgmover").ToString,",")>=1 Then
            arrOvBg=Split(UR("m_bgmover"),",")
            If Not arrOvBg.GetValue(0) Is Nothing Then
                str_ovmbg=arrOvBg.GetValue(0).ToString
            Else
                str_ovmbg=""
            End If
            If Not arrOvBg.GetValue(1) Is Nothing Then
                str_ovmbga=arrOvBg.GetValue(1).ToString
            Else
                str_ovmbga=""
            End If
        Else
            str_ovmbg=UR("m_bgmover").ToString
        End If
        str_m_tooltip=""
        str_ts_align=""
        If IsDBNull(UR("m_tooltip")) Then
            str_m_tooltip=""
            str_ts_align=""
        ElseIf Right(UR("m_tooltip"),4)="#inn" Then
            str_ts_align="#inn"
            str_m_tooltip=Left(UR("m_tooltip").ToString,Len(UR("m_tooltip"))-4)
        Else
            str_m_tooltip=UR("m_tooltip").ToString
        End If
    End Sub
    ''' <summary>
    ''' Redirects with reload=ok, so Page_Load reloads the item and the frames; the redirect ends
    ''' the response, so nothing after a Col_Layer call runs.
    ''' </summary>
    Private Sub Col_Layer()
        Response.Redirect("content.aspx?reload=ok")
    End Sub
    Private Sub Reload_Frames(ByVal ScriptKey As String, ByVal WithHeader As Boolean)
        Dim strScript As String = "<script language=javascript>"
        If WithHeader Then
            strScript = strScript & "header('header.aspx');"
        End If
        ' The menu frame's query string is the session value stored under the table name plus
        ' "_cs", with that name replaced by "c_s": for table "menu1", "menu1_cs=3" becomes
        ' "c_s=3".
        strScript = strScript & "menu('menu.aspx?" & Replace(Session(Session("table") & "_cs"), Session("table") & "_cs", "c_s") & "');"
        strScript += "</"
        strScript += "script>"
        ' A script block is registered once per key, even when this is called several times in one
        ' request.
        If Not IsClientScriptBlockRegistered(ScriptKey) Then
            RegisterClientScriptBlock(ScriptKey, strScript)
        End If
    End Sub
    ''' <summary>
    ''' Builds script that calls the client content function with drop_node.aspx when WithContent is
    ''' set; otherwise the block is empty.
    ''' </summary>
    Private Sub Drop_Frames(ByVal ScriptKey As String, ByVal WithContent As Boolean)
        Dim strScript As String = "<script language=javascript>"
        If WithContent Then
            strScript += "content('drop_node.aspx');"
        End If
        strScript += "</"
        strScript += "script>"
        If Not IsClientScriptBlockRegistered(ScriptKey) Then
            RegisterClientScriptBlock(ScriptKey, strScript)
        End If
    End Sub
    ''' <summary>
    ''' Saves all posted fields of the current item, but only after the image check below passes,
    ''' then reloads the row and the frames without a redirect.
    ''' </summary>
    Sub Menu_Update(ByVal Sender As Object, ByVal E As EventArgs)
        Dim CheckOk As Boolean
        If Page.IsPostBack=True then
            Dim ConnUp
            Dim M_id As Integer
            Dim M_indexid As String
            Dim M_text As String
            Dim M_image As String
            Dim M_overimage As String
            Dim M_eximage As String
            Dim M_url As String
            Dim M_exurl As String
            Dim M_target As String
            Dim M_tooltip As String
            Dim M_bg As String
            Dim M_exbg As String
            Dim M_bgmover As String
            Dim M_css As String
            Dim M_urlstring As String
            Dim M_csstd As String
            Dim M_ts As Integer
            Dim M_rh As Integer
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                ConnUp=New AdminOleDb()
                strAConn=GlobConn.OleConn
            Else
                ConnUp=New AdminSql
                strAConn=GlobConn.SqlConn
            End If
            M_id=Request.Params("m_id")
            M_indexid=Request.Params("m_indexid")
            M_text=Request.Params("m_text")
            M_image=Request.Params("m_image")
            M_overimage=Request.Params("m_overimage")
            M_eximage=Request.Params("m_eximage")
            M_url=Request.Params("m_url")
            ' Posted fields are recombined into the stored formats that ItemLoad splits apart
            ' again.
            M_exurl=IIf(Request.Params("m_exurl").ToString="#spacer","",Request.Params("m_exurl"))
            M_target=Request.Params("m_target")
            M_tooltip=Request.Params("m_tooltip") & IIf(Len(Request.Params("m_ts_align"))>0,Request.Params("m_ts_align"),"")
            M_bg=Request.Params("m_bg") & IIf(Len(Request.Params("m_bga"))>0,","+Request.Params("m_bga"),"")
            M_exbg=Request.Params("m_exbg") & IIf(Len(Request.Params("m_exbga"))>0,","+Request.Params("m_exbga"),"")
            M_bgmover=Request.Params("m_bgmover") & IIf(Len(Request.Params("m_ovbga"))>0,","+Request.Params("m_ovbga"),"")
            M_css=Request.Params("m_css")
            M_urlstring=IIf(Request.Params("m_urlstring")<>"",Request.Params("m_urlstring"),"false")
            M_csstd=Request.Params("m_csstd")
            M_ts=Request.Params("m_ts")
            M_rh=Request.Params("m_rh")
            ' A text containing "~img" needs both an image and an expanded image whose names
            ' contain .gif, .jpg or .png; text without "~img" always passes.
            If InStr(M_text,"~img")>=1 And (InStr(M_image,".gif")>=1 Or InStr(M_image,".jpg")>=1 Or InStr(M_image,".png")>=1) And (InStr(M_eximage,".gif")>=1 Or InStr(M_eximage,".jpg")>=1 Or InStr(M_eximage,".png")>=1) Then
                CheckOk=True
            End If
            If InStr(M_text,"~img")<1 Then
                CheckOk=True
            End If
            If CheckOk Then
                ConnUp.UpdateData(Session("table"),strAConn,M_id,M_indexid,M_text,M_image,M_overimage,M_eximage,M_url,M_exurl,M_target,M_tooltip,M_bg,M_exbg,M_bgmover,M_css,M_urlstring,M_csstd,M_ts,M_rh)
                ' ItemLoad rereads the saved row into UR so this same response shows the new
                ' values.
                ItemLoad()
                ConnUp=Nothing
                Reload_Frames("menu_update_total",True)
                strErr.Text=""
            Else
                strErr.Text="<br>You must set Image and Expanded Image !"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the posted node, renumbers the sort order when the node had a manual position, and
    ''' then loads drop_node.aspx in the content frame instead of reloading this page.
    ''' </summary>
    Sub Drop_Node(sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            Dim ConnDrop
            Dim M_node As String
            Dim M_sort As Integer
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                ConnDrop=New AdminOleDb()
                strAConn=GlobConn.OleConn
            Else
                ConnDrop=New AdminSql
                strAConn=GlobConn.SqlConn
            End if
            M_node=Request.Params("strnode")
            ConnDrop.DropNode(strAConn,Session("table"),M_node)
            ConnDrop=Nothing
            ' An m_sort of 0 means automatic ordering, so no renumbering is needed; a missing or
            ' non-numeric value makes Integer.Parse throw.
            M_sort=Integer.Parse(Request.Params("m_sort"))
            If M_sort>0 Then
                Dim ConnSort
                If Cache("utm_db_conn").ToString = "OleDbConn" then
                    ConnSort=New AdminOleDb()
                    strAConn=GlobConn.OleConn
                Else
                    ConnSort=New AdminSql
                    strAConn=GlobConn.SqlConn
                End if
                ConnSort.UpdateSort(strAConn,Session("table"),M_sort)
                ConnSort=Nothing
            End If
            Drop_Frames("menu_drop_total",True)
        End If
    End Sub
    ''' <summary>
    ''' Passes the posted node and member value to GoMember, then reloads the page.
    ''' </summary>
    Sub GoMember (sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            Dim M_member As String
            Dim M_parent As String
            Dim VBack
            If Cache("utm_db_conn").ToString = "OleDbConn" then
                VBack=New AdminOleDb()
                strAConn=GlobConn.OleConn
            Else
                VBack=New AdminSql
                strAConn=GlobConn.SqlConn
            End if
            M_parent=Request.Params("strnode")
            M_member=Request.Params("m_member")
            VBack.GoMember(strAConn,Session("table"),M_parent,M_member)
            VBack=Nothing
            Col_Layer()
        End If
    End Sub
    ''' <summary>
    ''' First step of a two-step delete: this click only swaps the single button for the confirm and
    ''' cancel buttons.
    ''' </summary>
    Sub OneDrop_Table(sender As Object, e As EventArgs)
        If Page.IsPostBack=True then
            OneDropTab.Visible=False
            DropTab.Visible=True
            DropCancel.Visible=True
        End if
    End Sub
    ''' <summary>
    ''' Restores the single delete button and hides the confirm pair; unlike the other handlers, it
    ''' acts whether or not the request is a postback.
    ''' </summary>
    Sub Orig_Buttons(sender As Object, e As EventArgs)
        OneDropTab.Visible=True
        DropTab.Visible=False
        DropCancel.Visible=False
    End Sub
End Class
