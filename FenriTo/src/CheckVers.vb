''' <summary>
''' Returns the version of the currently executing assembly as a dotted string, read through
''' reflection.
''' </summary>
Public Class CheckVers

    Sub New()
        MyBase.New()

    End Sub

    Function Version() As String
        Dim curVer As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Return curVer.ToString()

    End Function


End Class
