' For the designer's views: the word that marks a form field's option as the one a page's value
' holds, e.g. <%= FenriTo.Markup.Checked(r_align, "#c") %> writes " checked" when r_align is "#c";
' and the pickers' click handler, which fills the opener's field that box names with the ticked value.
Public Module Markup
    Public Function Checked(ByVal value As Object, ByVal choice As String, Optional ByVal word As String = "checked") As String
        Return IIf(value & "" = choice, " " & word, "")
    End Function
    Public Function Pick(ByVal box As Object) As String
        Return "opener.document.forms[0].elements['" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(CStr(box))) & "'].value=this.value"
    End Function
End Module
