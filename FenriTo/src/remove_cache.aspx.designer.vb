Imports System.Resources

Partial Public Class remove_cache

    '''<summary>
    '''Msg control.
    '''</summary>
    Public Msg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cacheheader control.
    '''</summary>
    Public cacheheader As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''submit1 control.
    '''</summary>
    Public submit1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''submit2 control.
    '''</summary>
    Public submit2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''submit control.
    '''</summary>
    Public submit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cacheerr control.
    '''</summary>
    Public cacheerr As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''writescripts control.
    '''</summary>
    Public writescripts As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''refcache control.
    '''</summary>
    Public refcache As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''desc control.
    '''</summary>
    Public desc As Global.System.Web.UI.WebControls.PlaceHolder

    '*** get reference to our resource object
    Public Res As New resource()
    Public rs As ResourceSet = Res.rs

End Class
