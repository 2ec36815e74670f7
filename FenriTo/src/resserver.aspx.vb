Imports System.ComponentModel
Imports System.Web

<LicenseProviderAttribute(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class ResServer
Inherits System.Web.UI.Page

    Private license As License = Nothing

    Public Sub New()
        MyBase.New()
        Me.license = LicenseManager.Validate(GetType(ResServer), Me)
    End Sub

    ''' <summary>
    ''' Frees the license obtained in the constructor and clears the field, so a second call skips
    ''' the license step.
    ''' </summary>
    Sub Dispose()
        MyBase.Dispose()
        If Not Me.license Is Nothing Then
            Me.license.Dispose()
            Me.license = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Serves one embedded resource chosen by the query string. Each render method ends with
    ''' Response.End, which stops the request, so only the first matching parameter is served, in
    ''' this order: s_img, s_script, m_script with men_name, then s_css. A missing parameter is
    ''' Nothing, and Nothing equals "" in Visual Basic string comparison, so an absent key counts as
    ''' empty.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A second page instance is built, and its constructor validates the license again. Its
        ' methods write through HttpContext.Current, so the output still goes to the current
        ' response.
        Dim serv As New ResServer
        If Request.QueryString("s_img") <> "" Then
            serv.GetImage(Request.QueryString("s_img"))
        End If
        If Request.QueryString("s_script") <> "" Then
            serv.GetJavaScript(Request.QueryString("s_script"))
        End If
        ' A menu is built only when both the script name and the menu name are non-empty.
        If Request.QueryString("m_script") <> "" And Request.QueryString("men_name") <> "" Then
            serv.BuildMenu(Request.QueryString("men_name"), Request.QueryString("m_script"))
        End If
        If Request.QueryString("s_css") <> "" Then
            ' Only the exact name designer.css is swapped by browser. A browser name containing IE
            ' in any case, such as "IE", gets designer_ie.css. Every other CSS name is looked up
            ' as given.
            If Request.QueryString("s_css") = "designer.css" Then
                If Request.Browser.Browser.ToUpper.IndexOf("IE") >= 0 Then
                    serv.GetCssStyle("designer_ie.css")
                Else
                    serv.GetCssStyle("designer.css")
                End If
            Else
                serv.GetCssStyle(Request.QueryString("s_css"))
            End If
        End If
    End Sub


    'en server
    'METODO QUE DEVUELVE UNA IMAGEN DEL ARCHIVO DE RECURSOS DEL DESIGNER
    Private Sub GetImage(ByVal manifestResourceName As String)
        ' The sorted list of resource names is kept in Application state, which all requests
        ' share. On the first request the cast of the missing entry yields Nothing, and the list
        ' is built. Each Get method uses its own key, so the same list is stored under four keys.
        Dim resourceNames As String() = CType(HttpContext.Current.Application("UTMRServerImage"), String())
        If resourceNames Is Nothing Then
            ' get the names of all resources 
            resourceNames = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
            '  sort the resources alphabetically 
            Array.Sort(resourceNames, Collections.CaseInsensitiveComparer.Default)
            ' store the resource names in the cache 
            HttpContext.Current.Application("UTMRServerImage") = resourceNames
        End If
        ' An assembly with no embedded resources raises an ArgumentException, so the request fails
        ' without output.
        If resourceNames.Length > 0 Then
            ' search the resource that fits  
            Dim index As Integer = Array.BinarySearch(resourceNames, manifestResourceName, Collections.CaseInsensitiveComparer.Default)
            ' BinarySearch returns the bitwise complement of the insertion point, which is always
            ' negative, when no name matches. Both the sort and the search use the same
            ' case-insensitive comparer, which the binary search needs. For example, with the
            ' sorted list a.css, B.gif, a request for b.GIF finds index 1 and serves B.gif.
            If index > -1 Then
                ' build the image 
                RenderImage(resourceNames(index), True)
            Else
                Throw New ArgumentException(String.Format("The '{0}' assembly does not contain a resource called '{1}'", "UTMResServer", manifestResourceName), manifestResourceName)
            End If
        Else
            Throw New ArgumentException(String.Format("The assembly '{0}' contains no resources", "UTMResServer"), "UTMResServer")
        End If
    End Sub

    Private Sub RenderImage(ByVal resourceName As String, ByVal addCachingHeaders As Boolean)
        '  access the image  
        Dim stream As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName)
        ' The resource is decoded with System.Drawing whatever its stored format and is then
        ' re-encoded as GIF below, so the content type image/gif always matches the bytes sent.
        Dim image As System.Drawing.Image = System.Drawing.Image.FromStream(stream)
        With image
            With HttpContext.Current.Response
                If addCachingHeaders Then
                    ' The response expires two hours after it is served, and public cacheability
                    ' lets browsers and shared proxies keep it for that time.
                    .Cache.SetExpires(Date.Now.AddHours(2))
                    .Cache.SetCacheability(System.Web.HttpCacheability.Public)
                End If
                .ContentType = "image/gif"
                image.Save(.OutputStream, System.Drawing.Imaging.ImageFormat.Gif)
                image.Dispose()
                ' The image and the stream are released before Flush and End, because End stops
                ' the request and code after it never runs.
                stream.Close()
                .Flush()
                .End()
            End With
        End With
    End Sub

    'METODO QUE DEVUELVE UN SCRIPT DEL ARCHIVO DE RECURSOS DEL DESIGNER
    Private Sub GetJavaScript(ByVal manifestResourceName As String)
        ' Same cache-then-binary-search lookup as GetImage, under its own Application key. A
        ' failed lookup throws instead of writing a response.
        Dim resourceNames As String() = CType(HttpContext.Current.Application("UTMRServerJava"), String())
        If resourceNames Is Nothing Then
            ' get the names of all resources 
            resourceNames = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
            ' sort the resources alphabetically 
            Array.Sort(resourceNames, Collections.CaseInsensitiveComparer.Default)
            ' store the resource names in the cache 
            HttpContext.Current.Application("UTMRServerJava") = resourceNames
        End If
        If resourceNames.Length > 0 Then
            Dim index As Integer = Array.BinarySearch(resourceNames, manifestResourceName, Collections.CaseInsensitiveComparer.Default)
            If index > -1 Then
                RenderJavaScript(resourceNames(index), True)
            Else
                Throw New ArgumentException(String.Format("The '{0}' assembly does not contain a resource called '{1}'", "UTMResServer", manifestResourceName), manifestResourceName)
            End If
        Else
            Throw New ArgumentException(String.Format("The assembly '{0}' contains no resources", "UTMResServer"), "UTMResServer")
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole resource as text and writes it unchanged as JavaScript. The reader is closed
    ''' before End, which ends the request.
    ''' </summary>
    Private Sub RenderJavaScript(ByVal resourceName As String, ByVal addCachingHeaders As Boolean)
        Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        'tomamos el archivo de sus recursos
        Dim Acceso As New System.IO.StreamReader(thisAssembly.GetManifestResourceStream(resourceName))
        With HttpContext.Current.Response
            'escribimos la salida
            If addCachingHeaders Then
                .Cache.SetExpires(Date.Now.AddHours(2))
                .Cache.SetCacheability(System.Web.HttpCacheability.Public)
            End If
            .ContentType = "text/javascript"
            .Write(Acceso.ReadToEnd())
            Acceso.Close()
            .Flush()
            .End()
        End With
    End Sub

    'METODO QUE DEVUELVE HOJAS DE ESTILOS DEL ARCHIVO DE RECURSOS DEL DESIGNER
    Private Sub GetCssStyle(ByVal manifestResourceName As String)
        ' Same cached, case-insensitive lookup as the other Get methods, under the key
        ' UTMRServerCSS. A missing name raises an ArgumentException.
        Dim resourceNames As String() = CType(HttpContext.Current.Application("UTMRServerCSS"), String())
        If resourceNames Is Nothing Then
            ' get the names of all resources 
            resourceNames = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
            '  sort the resources alphabetically 
            Array.Sort(resourceNames, Collections.CaseInsensitiveComparer.Default)
            ' store the resource names in the cache 
            HttpContext.Current.Application("UTMRServerCSS") = resourceNames
        End If
        If resourceNames.Length > 0 Then
            ' search the resource that fits  
            Dim index As Integer = Array.BinarySearch(resourceNames, manifestResourceName, Collections.CaseInsensitiveComparer.Default)
            If index > -1 Then
                'get ItemStyleSheet
                RenderCss(resourceNames(index), True)
            Else
                Throw New ArgumentException(String.Format("The '{0}' assembly does not contain a resource called '{1}'", "UTMResServer", manifestResourceName), manifestResourceName)
            End If
        Else
            Throw New ArgumentException(String.Format("The assembly '{0}' contains no resources", "UTMResServer"), "UTMResServer")
        End If
    End Sub

    ''' <summary>
    ''' Writes the style sheet text unchanged with the text/css type and the two-hour public
    ''' caching. End then stops the request, so nothing runs after this call.
    ''' </summary>
    Private Sub RenderCss(ByVal resourceName As String, ByVal addCachingHeaders As Boolean)
        Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        'tomamos el archivo de sus recursos
        Dim Acceso As New System.IO.StreamReader(thisAssembly.GetManifestResourceStream(resourceName))
        With HttpContext.Current.Response
            'escribimos la salida
            If addCachingHeaders Then
                .Cache.SetExpires(Date.Now.AddHours(2))
                .Cache.SetCacheability(System.Web.HttpCacheability.Public)
            End If
            .ContentType = "text/css"
            .Write(Acceso.ReadToEnd())
            Acceso.Close()
            .Flush()
            .End()
        End With
    End Sub

    'METODO QUE DEVUELVE EL SCRIPT DE UN MENU DEL ARCHIVO DE RECURSOS DEL DESIGNER
    Private Sub BuildMenu(ByVal menuName As String, ByVal scriptName As String)
        ' The resource is found by scriptName alone, so menuName plays no part in the lookup.
        ' menuName is passed through to be placed into the script text.
        Dim resourceNames As String() = CType(HttpContext.Current.Application("UTMRServerMJava"), String())
        If resourceNames Is Nothing Then
            ' get the names of all resources 
            Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            resourceNames = thisAssembly.GetManifestResourceNames()
            '  sort the resources alphabetically 
            Array.Sort(resourceNames, Collections.CaseInsensitiveComparer.Default)
            ' store the resource names in the cache 
            HttpContext.Current.Application("UTMRServerMJava") = resourceNames
        End If
        If resourceNames.Length > 0 Then
            ' search the resource that fits  
            Dim index As Integer = Array.BinarySearch(resourceNames, scriptName, Collections.CaseInsensitiveComparer.Default)
            If index > -1 Then
                getItemMenu(menuName, resourceNames(index), True)
            Else
                Throw New ArgumentException(String.Format("The '{0}' assembly does not contain a resource called '{1}'", "UTMResServer", scriptName), scriptName)
            End If
        Else
            Throw New ArgumentException(String.Format("The assembly '{0}' contains no resources", "UTMResServer"), "UTMResServer")
        End If
    End Sub


    ''' <summary>
    ''' Unlike the other render methods, this one reads the whole script and closes the reader
    ''' before writing, because the text must be changed before output.
    ''' </summary>
    Private Sub getItemMenu(ByVal menuName As String, ByVal resourceName As String, ByVal addCachingHeaders As Boolean)
        Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        'tomamos el archivo de sus recursos
        Dim Acceso As New System.IO.StreamReader(thisAssembly.GetManifestResourceStream(resourceName))
        Dim Java As String = Acceso.ReadToEnd
        Acceso.Close()
        ' Every #MENU# placeholder is replaced with the menu name, escaped for a JavaScript string
        ' literal. For example, O'Hara becomes O\'Hara, so the name cannot end the string early. A
        ' script with no placeholder is sent unchanged.
        Java = Replace(Java, "#MENU#", HttpUtility.JavaScriptStringEncode(menuName))
        With HttpContext.Current.Response
            ' The caching headers apply to the text after the menu name is put in. Responses for
            ' different men_name values differ only in their query strings.
            If addCachingHeaders Then
                .Cache.SetExpires(Date.Now.AddHours(2))
                .Cache.SetCacheability(System.Web.HttpCacheability.Public)
            End If
            .ContentType = "text/javascript"
            .Write(Java)
            .Flush()
            .End()
        End With
    End Sub

End Class
