' For the designer's views: the word that marks a form field's option as the one a page's value
' holds, e.g. <%= FenriTo.Markup.Checked(r_align, "#c") %> writes " checked" when r_align is "#c".
Public Module Markup
    Public Function Checked(ByVal value As Object, ByVal choice As String, Optional ByVal word As String = "checked") As String
        Return IIf(value & "" = choice, " " & word, "")
    End Function
End Module
