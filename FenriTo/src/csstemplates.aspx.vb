Imports System.web.UI.WebControls
Imports System.ComponentModel
Imports System.Configuration
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.HtmlControls

''' <summary>
''' Lists the stylesheets in the site's styles/templates folder and lets a user with the edit
''' password load one into a text box and save it back. A list link reloads the page with css and
''' Subcss in the query, and csslist turns that into Session("cssfile1"). The file is shown only
''' after Set_Password has stored Session("csspass"), and every later request works from Session
''' values rather than fields.
''' </summary>
<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class csstemplates
	Inherits System.Web.UI.Page

	''' <summary>
	''' strdir is filled only on the first load, so code that runs on postbacks reads
	''' Session("strdir") instead.
	''' </summary>
	Public strdir, strf As String
	Public lblCSSOutput1 As Label
	Public CSSOutput As TextBox
	Public csspass As TextBox
	Public dlPictures As DataList
	Public PageError As Label
	Public cssSave As LinkButton

	Public Res As New resource()
	Public rs As System.Resources.ResourceSet = Res.rs

	''' <summary>
	''' Kept so that Dispose can release the license that the constructor obtained.
	''' </summary>
	Private _license As License = Nothing

	Public Sub New()
		' LicenseManager.Validate throws when no valid license is granted, so the page cannot be
		' constructed without one.
		_license = LicenseManager.Validate(GetType(csstemplates), Me)
	End Sub

	''' <summary>
	''' Because this Shadows the base Dispose, a call made through a Page or Control reference runs
	''' the base method and leaves the license undisposed.
	''' </summary>
	Public Shadows Sub Dispose()
		MyBase.Dispose()
		If Not _license Is Nothing Then
			_license.Dispose()
			_license = Nothing
		End If
	End Sub

	Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
		'Check Cookie
		If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
			Response.Redirect("err.aspx")
		End If
		If Not Page.IsPostBack Then
			' This is a virtual path built from per-session parts; it is stored so that postbacks
			' and csslist can rebuild it.
			strdir = Session("strpath") + Session("b_path") + "/styles/templates/"
			Session("strdir") = strdir
			Dim strfollow As String = strdir
			If 1 = 1 Then
				'Fill List
				Dim items As New ArrayList()
				Dim file As [String]
				' GetFiles throws if the mapped folder does not exist, and Page_Error then
				' redirects to the error page.
				For Each file In Directory.GetFiles(Server.MapPath(strfollow), "*.css")
					' Each list item is a ready-made HTML fragment whose link carries the bare
					' file name back to this page.
					Dim test As [String] = "<table width=""100%"" cellspacing=""0"" cellpadding=""0""><tr><td width=""20%""><a href=""csstemplates.aspx?css=" & Path.GetFileName(file) & "&Subcss=ok"">" + rs.GetString("12-linkedit") + "</a></td><td width=""80%""><strong>" & Path.GetFileName(file) & "</strong></td></tr></table>"
					items.Add(test)
				Next

				dlPictures.DataSource = items
				dlPictures.DataBind()
				' Clicking a list link is a plain GET rather than a postback, so it reaches this
				' call.
				csslist()
			End If
		End If
		' This is set on every request, postbacks included.
		cssSave.Text = rs.GetString("12-csssave")
	End Sub

	Sub Page_Error(Source As Object, E As EventArgs)
		Dim errmess As String
		' Line breaks are flattened so the whole exception text fits into one encoded query
		' parameter.
		errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
		Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
	End Sub

	Private Sub csslist()
		' Only the presence of Subcss matters here, not its value.
		If Not Request.QueryString("Subcss") Is Nothing Then
			Session("cssfile1") = Request.QueryString("css")
		End If
		' A missing Session key compares equal to "" in VB, so an unset file or password counts as
		' empty and nothing is loaded.
		If Session("cssfile1") <> "" And Session("csspass") <> "" Then
			Dim strin As StreamReader = File.OpenText(MapStylePath(Session("strdir"), Session("cssfile1")))
			lblCSSOutput1.Text = "<strong>" + rs.GetString("12-lblcssoutput1") + ": " & Session("cssfile1") & "</strong>"
			CSSOutput.Text = strin.ReadToEnd
			strin.Close()
		End If
	End Sub

	Sub cssSave_Click(ByVal sender As Object, ByVal e As EventArgs)
		If Session("csspass") <> "" Then
			' CreateText overwrites the file completely. If no file was chosen, the name is empty
			' and MapStylePath throws.
			Dim strout As StreamWriter = File.CreateText(MapStylePath(Session("strdir"), Session("cssfile1")))
			strout.WriteLine(CSSOutput.Text)
			strout.Close()
		End If
	End Sub

	''' <summary>
	''' Resolves name under baseDir and rejects any result that is not strictly inside it. For
	''' example, "../web.config" resolves to the parent styles folder, the prefix test fails, and an
	''' HttpException 400 is raised that Page_Error turns into a redirect.
	''' </summary>
	Private Function MapStylePath(ByVal baseDir As String, ByVal name As String) As String
		Dim basePath As String = Path.GetFullPath(Server.MapPath(baseDir))
		' The trailing separator stops a sibling folder from passing the prefix test:
		' "...\templates2\a.css" does not start with "...\templates\".
		If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
			basePath = basePath & Path.DirectorySeparatorChar
		End If
		Dim fullPath As String = Path.GetFullPath(Server.MapPath(baseDir + name))
		' The comparison ignores case. The length test also rejects an empty name, which resolves
		' to the folder itself.
		If fullPath.Length <= basePath.Length OrElse String.Compare(fullPath, 0, basePath, 0, basePath.Length, True) <> 0 Then
			Throw New HttpException(400, "Invalid stylesheet name")
		End If
		Return fullPath
	End Function

	Sub Set_Password(ByVal sender As Object, ByVal e As System.EventArgs)
		If csspass.Text() = ConfigurationSettings.AppSettings("CssPassword") Then
			Session("csspass") = ConfigurationSettings.AppSettings("CssPassword")
			' Clearing the chosen file means the user has to pick a stylesheet again after
			' entering the password.
			Session("cssfile1") = ""
		End If
	End Sub
End Class
	
''' <summary>
''' Lists the stylesheets in the styles folder and, once one is chosen, shows swatches of its td-
''' classes together with test links for the classes named after the file. Page_Load saves the
''' choice in Session("cssf") and runs csslist, which renders the swatches and then calls
''' csslistnice for the link list. Both read the file through MapStylePath, using the strdir that
''' was set earlier in the same request.
''' </summary>
<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class csslist1
		Inherits System.Web.UI.Page

		Public strdir, strf As String
		Public lblNicerOutput, lblOutput As Label
		Public dlPictures As DataList

		Public Res As New resource()
		Public rs As System.Resources.ResourceSet = Res.rs

		Private _license As License = Nothing

		Public Sub New()
			_license = LicenseManager.Validate(GetType(csslist1), Me)
		End Sub

		Public Shadows Sub Dispose()
			MyBase.Dispose()
			If Not _license Is Nothing Then
				_license.Dispose()
				_license = Nothing
			End If
		End Sub

		Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
			If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
				Response.Redirect("err.aspx")
			End If
			If Not Page.IsPostBack
				If Request.QueryString("box") <> "" Then
					Session("box") = Request("box")
				End If
				If Request.Params("style") <> "" Then
					' A "Test Style" link arrives here carrying style but no css, so the
					' stylesheet already in Session("cssf") is shown again.
					Session("show_css") = Request.Params("style")
				End If
				strdir = Session("strpath") + Session("b_path") + "/styles/"
				Session("strdir") = strdir
				Dim strfollow as string = strdir
				If 1 = 1 Then
					'Fill List
					Dim items As New ArrayList()
					Dim file As [String]
					For Each file In Directory.GetFiles(Server.MapPath(strfollow), "*.css")
						Dim test As [String] = "<table width=""100%"" cellspacing=""0"" cellpadding=""0""><tr><td width=""100%"">&nbsp;&nbsp;<a href=""csslist1.aspx?css=" & Path.GetFileName(file) & "&Subcss=ok"">"+ rs.GetString("11-zeige") + " CSS</a>&nbsp;&nbsp;<strong>" & Path.GetFileName(file) & "</strong></td></tr></table>"
						items.Add(test)
					Next
					dlPictures.DataSource = items
					dlPictures.DataBind()

					If Request.Params("css") <> "" Then 
						Session("cssf") = Request.Params("css")
						' Choosing a new file clears any style that was being tested.
						Session("show_css") = ""
					End If

					If Session("cssf") <> "" Then
						csslist()
					End If

				End If
			End If
		End Sub

		Sub Page_Error(Source As Object, E As EventArgs)
			Dim errmess As String
			errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
			Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
		End Sub

		Private Sub csslist()
			Dim strin As StreamReader = File.OpenText(MapStylePath(strdir, Session("cssf")))
			Dim text As String
			Dim text22 As String
			text = strin.ReadToEnd()
			' Because CRLFs are now "<br>", line ends no longer stop a match; only spaces, tabs
			' and bare LFs do. For example, ".td-head {" yields ".td-head".
			text22 = text.Replace(vbCrLf, "<br>")
			Dim textred As String
			Dim loopidz As Match

			Dim regexObj As New Regex("\.td-[^ \t\n]*")
			Dim matchResults As MatchCollection
			matchResults = regexObj.Matches(text22) 'found items
			Dim allfound As String
			allfound = "<table width=""100%"" cellspacing=""2"" cellpadding=""1"" border=""0"">"
			For Each loopidz In matchResults
				'remove "."
				textred = Replace(loopidz.Value, ".", "")
				allfound = allfound + "<tr><td width=""50%"">&nbsp;<strong>" + loopidz.Value + "</strong></td><td width=""45%"" class=""" & textred & """>&nbsp;</td><td width=""5%"">&nbsp;</td></tr>"
			Next
			allfound = allfound + "</table>"
			' The link element loads the chosen stylesheet, so each swatch cell is painted with
			' its own class.
			lblNicerOutput.Text = "<link href=" + strdir + Session("cssf") + " rel=""stylesheet"" type=""text/css"">" + allfound
			strin.Close()
			csslistnice()
		End Sub

		Private Sub csslistnice()
			Dim lastfound As String
			Dim strin As StreamReader = File.OpenText(MapStylePath(strdir, Session("cssf")))
			Dim text As String
			Dim text22 As String
			Dim cssname As String
			[text] = strin.ReadToEnd()
			' This drops the last four characters, so "blue.css" gives "blue". A name shorter than
			' four characters makes Left throw.
			cssname = Left(Session("cssf"), Len(Session("cssf")) - 4)
			text22 = text.Replace(vbCrLf, "<br>")

			Dim textred As String
			Dim loopidz As Match

			' The leading "." is unescaped, so any character before the name matches. With "blue",
			' the text "a.blueLink:hover {" matches ".blueLink:" because the greedy run backs off
			' to the last colon.
			Dim regexObj As New Regex("(." & Regex.Escape(cssname) & "[^ \t\n]*):")
			Dim matchResults As MatchCollection
			matchResults = regexObj.Matches(text22)		'found items
			Dim allfound As String = ""
			For Each loopidz In matchResults
				' Entries that contain "NN4" or "Active" are skipped through the empty branch.
				If (InStr(loopidz.Value, "NN4") >= 1 Or InStr(loopidz.Value, "ActiveNN4") >= 1) Or (InStr(loopidz.Value, "Active") >= 1) Then
				Else
					'remove "." and ":"
					textred = Replace(loopidz.Value, ".", "")
					textred = Replace(textred, ":", "")
					' Only consecutive matches are compared, so a repeat that is not adjacent gets
					' another link. lastfound is updated even for skipped entries.
					If lastfound <> loopidz.Value Then
						allfound = allfound & "&nbsp;&nbsp;<a href=""csslist1.aspx?style=" & textred & "#a1"">Test Style</a>&nbsp;&nbsp;&nbsp;<strong>." & textred & "</strong><br>"
					End If
				End If
				lastfound = loopidz.Value
			Next
			lblOutput.Text = allfound
			strin.Close()
		End Sub

		Private Function MapStylePath(ByVal baseDir As String, ByVal name As String) As String
			Dim basePath As String = Path.GetFullPath(Server.MapPath(baseDir))
			If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
				basePath = basePath & Path.DirectorySeparatorChar
			End If
			Dim fullPath As String = Path.GetFullPath(Server.MapPath(baseDir + name))
			If fullPath.Length <= basePath.Length OrElse String.Compare(fullPath, 0, basePath, 0, basePath.Length, True) <> 0 Then
				Throw New HttpException(400, "Invalid stylesheet name")
			End If
			Return fullPath
		End Function
 End Class

 ''' <summary>
 ''' Runs on every request and renders the td- classes of the stylesheet named in Session("css") as
 ''' rows with checkboxes. The row whose class equals Session("t_d") is highlighted.
 ''' </summary>
 <LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class csslist_td
	Inherits System.Web.UI.Page

	Public strdir As String
	Public lblCSSOutput,lblNicerOutput As Label

	Public Res As New resource()
	Public rs As System.Resources.ResourceSet = Res.rs

	Private _license As License = Nothing

	Public Sub New()
		_license = LicenseManager.Validate(GetType(csslist_td), Me)
	End Sub

	Public Shadows Sub Dispose()
		MyBase.Dispose()
		If Not _license Is Nothing Then
			_license.Dispose()
			_license = Nothing
		End If
	End Sub

	Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
		If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
			Response.Redirect("err.aspx")
		End If
		' An empty box compares equal to Nothing, so box, css and td are captured only when box
		' has a value.
		If Request("box") <> Nothing Then
			Session("box") = Request("box")
			Session("css") = Request("css")
			Session("t_d") = Request("td")
		End If
		strdir = Session("strpath") + Session("b_path") + "/styles/" + Session("css")
		' If no css has ever been supplied, the name is empty and MapStylePath throws.
		Dim strin As StreamReader = File.OpenText(MapStylePath(Session("strpath") + Session("b_path") + "/styles/", Session("css")))
		Dim text As String
		Dim text22 As String
		[text] = strin.ReadToEnd()
		text22 = text.Replace(vbCrLf, "<br>")
		Dim textred As String
		Dim loopidz As Match
		Dim allfound As String
		allfound = "<table width=""100%"" cellspacing=""2"" cellpadding=""1"" border=""0"">"
		Dim regexObj As New Regex("\.td-[^ \t\n]*")
		Dim matchResults As MatchCollection
		matchResults = regexObj.Matches(text22) 'found items
		For Each loopidz In matchResults
			'remove "."
			textred = Replace(loopidz.Value, ".", "")
			Dim InputCheck As String
			' For example, t_d "td-head" highlights the row for ".td-head".
			If Session("t_d") = textred.ToString Then
				InputCheck = " bgcolor=""#ffcc00"""
			Else
				InputCheck = ""
			End If
			' A ticked style fills the opener's field that box names.
			allfound = allfound + "<tr><td width=""50%"" " + InputCheck & "><input type=""checkbox"" value=""" + Replace(loopidz.Value, ".", "") + """ onClick=""" + Markup.Pick(Session("box")) + """>&nbsp;<strong>" + loopidz.Value + "</strong></td><td width=""45%"" class=""" + Replace(loopidz.Value, ".", "") + """>&nbsp;</td><td width=""5%"">&nbsp;</td></tr>"
		Next
		allfound = allfound & "</table>"
		lblNicerOutput.Text = "<link href=" & strdir & " rel=""stylesheet"" type=""text/css"">" & allfound
		If Not Request("Subcss") Is Nothing Then
			' The raw stylesheet, with "<br>" line breaks, is shown only when Subcss is present in
			' the request.
			lblCSSOutput.Text = text22
		End If
		strin.Close()
	End Sub

	Private Function MapStylePath(ByVal baseDir As String, ByVal name As String) As String
		Dim basePath As String = Path.GetFullPath(Server.MapPath(baseDir))
		If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
			basePath = basePath & Path.DirectorySeparatorChar
		End If
		Dim fullPath As String = Path.GetFullPath(Server.MapPath(baseDir + name))
		If fullPath.Length <= basePath.Length OrElse String.Compare(fullPath, 0, basePath, 0, basePath.Length, True) <> 0 Then
			Throw New HttpException(400, "Invalid stylesheet name")
		End If
		Return fullPath
	End Function

	Sub Page_Error(Source As Object, E As EventArgs)
		Dim errmess As String
		errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
		Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
	End Sub

End Class
