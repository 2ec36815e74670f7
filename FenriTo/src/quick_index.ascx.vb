' Two user controls build an HTML link list from the .ascx files in the control's own folder, each
' shown by its page title. Page_Load reads every file, takes the text of its title tag, and keeps
' only files whose name starts with a given prefix and whose title is present and not "Index".
' Matching files become list items joined by "<br>", which are split, sorted and rejoined into
' lbl1. A license is validated on construction and released in Dispose, and any page error
' redirects to error.aspx.
Imports System.Text.RegularExpressions

<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class quick_index
	Inherits System.Web.UI.UserControl
	Public lbl1 As System.Web.UI.WebControls.Label

	Dim license As System.ComponentModel.License = Nothing

	Public Sub New()
		MyBase.New()

		license = System.ComponentModel.LicenseManager.Validate(GetType(quick_index), Me)
	End Sub

	Public Overloads Sub Dispose()
		MyBase.Dispose()
		If Not license Is Nothing Then
			license.Dispose()
			license = Nothing
		End If
	End Sub

	''' <summary>
	''' Newlines in the error text are turned into spaces before it is URL-encoded into the errmess
	''' query value of error.aspx.
	''' </summary>
	Sub Page_Error(Source As Object, E As EventArgs)
		Dim sError As String
		sError =Replace(Server.GetLastError().ToString(), vbNewLine, " ")
		Response.Redirect ("error.aspx?errmess=" & Server.UrlEncode(sError))
	End Sub

	Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs)
		Dim urls As string() = System.IO.Directory.GetFiles(Server.MapPath("."), "*.ascx")
		Dim CurrentItem As String
		Dim i As Integer
		Dim FarList As String = ""
		Dim FarString As String = ""
	
		For Each CurrentItem In urls
			Dim TXT_NAME As New System.IO.FileInfo(Server.MapPath(".") & "\" & System.IO.Path.GetFileName(CurrentItem).ToString())
			Dim StreamReader As System.IO.StreamReader
			Dim Mystring As string
			Dim title As string = Nothing
			Dim RegexObj As System.Text.RegularExpressions.Regex
			Dim MatchObj As System.Text.RegularExpressions.Match
			StreamReader = TXT_NAME.OpenText()
			MyString = StreamReader.ReadToEnd()
			StreamReader.Close()

			RegexObj = New System.Text.RegularExpressions.Regex("<title>(.*?)<\/title>", SYstem.Text.RegularExpressions.RegexOptions.IgnoreCase)
			For Each MatchObj In RegexObj.Matches(MyString)
				' The loop keeps only the last title found. Mid skips the 7 characters of
				' "<title>" and drops 15 in all, tags included; "<title>Foo</title>" has length
				' 18, so it starts at 8 and takes 3 characters, giving "Foo".
				title =Mid(MatchObj.ToString(), 8, Len(MatchObj.ToString())-15)
			Next
			' With no title tag, title is still Nothing (set again for each file), whose Len is 0,
			' so such pages count as "Index" and are left out.
			If Len(title) = 0 Then
				title="Index"
			End If

			' A page whose title is exactly "Index" is skipped just like an untitled one.
			Select Case title.ToString()
				Case "Index"
				Case Else
					If Left(System.IO.Path.GetFileName(CurrentItem).ToString(), 2) = "q_" Then
						' The link target is the file name minus ".ascx", sent to index.aspx in
						' the quick parameter.
						FarList = FarList & "<li><a name=""" & Title.ToString() & """ href=""index.aspx?quick=" & Replace(System.IO.Path.GetFileName(CurrentItem).ToString(), ".ascx","") & """>" & title.ToString() & "</a><br>"
					End if
			End Select
		next
		dim farray as string()
		Dim findex As regex = new regex("<br>")
		' FarList ends with "<br>", so Split leaves an empty last element. If no file matched, the
		' result is a single empty string.
		farray = findex.Split(FarList)
		' Every item starts with the same "<li><a name=" text, so the sort effectively orders
		' items by title. The empty element sorts to index 0.
		Array.sort(FArray)
		' The loop starts at 1 to skip that empty element. With no matches it does not run, and
		' lbl1 ends up empty.
		for i= 1 to FArray.Length - 1
			FarString= FarString & FArray(i) & "<br>"
		Next
		lbl1.Text=FarString.ToString()
	End Sub

End Class

''' <summary>
''' Uses the same steps as quick_index but lists files named "s_". Its links still point to
''' index.aspx with the quick parameter.
''' </summary>
Public Class step_index
	Inherits System.Web.UI.UserControl
	Public lbl1 As System.Web.UI.WebControls.Label

	Dim license As System.ComponentModel.License = Nothing

	Public Sub New()
		MyBase.New()

		license = System.ComponentModel.LicenseManager.Validate(GetType(step_index), Me)
	End Sub

	Public Overloads Sub Dispose()
		MyBase.Dispose()
		If Not license Is Nothing Then
			license.Dispose()
			license = Nothing
		End If
	End Sub

	Sub Page_Error(Source As Object, E As EventArgs)
		Dim sError As String
		sError =Replace(Server.GetLastError().ToString(), vbNewLine, " ")
		Response.Redirect ("error.aspx?errmess=" & Server.UrlEncode(sError))
	End Sub

	Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
		Dim urls As string() = System.IO.Directory.GetFiles(Server.MapPath("."), "*.ascx")
		Dim CurrentItem As String
		Dim i As Integer
		Dim FarList As String = ""
		Dim FarString As String = ""

		For Each CurrentItem In urls
			Dim TXT_NAME As New System.IO.FileInfo(Server.MapPath(".") & "\" & System.IO.Path.GetFileName(CurrentItem).ToString())
			Dim StreamReader As System.IO.StreamReader
			Dim Mystring As string
			Dim title As string = Nothing
			Dim RegexObj As System.Text.RegularExpressions.Regex
			Dim MatchObj As System.Text.RegularExpressions.Match
			StreamReader = TXT_NAME.OpenText()
			MyString = StreamReader.ReadToEnd()
			StreamReader.Close()
			RegexObj = New System.Text.RegularExpressions.Regex("<title>(.*?)<\/title>", SYstem.Text.RegularExpressions.RegexOptions.IgnoreCase)
			For Each MatchObj In RegexObj.Matches(MyString)
				title =Mid(MatchObj.ToString(), 8, Len(MatchObj.ToString())-15)
			Next
			If Len(title) = 0 Then
				title="Index"
			End If

			Select Case title.ToString()
				Case "Index"
				Case Else
					If Left(System.IO.Path.GetFileName(CurrentItem).ToString(), 2) = "s_" Then
						FarList = FarList & "<li><a name=""" & Title.ToString() & """ href=""index.aspx?quick=" & Replace(System.IO.Path.GetFileName(CurrentItem).ToString(), ".ascx","") & """>" & title.ToString() & "</a><br>"
					End if
			End Select
		next
		dim farray as string()
		Dim findex As regex = new regex("<br>")
		farray = findex.Split(FarList)
		Array.sort(FArray)
		for i= 1 to FArray.Length - 1
			FarString= FarString & FArray(i) & "<br>"
		Next
		lbl1.Text=FarString.ToString()
	End Sub

End Class
