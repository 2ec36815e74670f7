' A SOAP client for a remote service with one operation, CheckVersion, which sends a version
' string and receives a string back. It can be called synchronously, or asynchronously through the
' Begin and End pair. Either way the argument is packed into an object array, and the inherited
' SoapHttpClientProtocol serializes, sends and parses the call.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://www.brinevan.com/WebService1/Service1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class Service1
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Public Sub New()
        MyBase.New
        ' This is only the default endpoint; callers can assign a different Url before invoking.
        Me.Url = "http://www.brinevan.com/webservice/service1.asmx"
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.brinevan.com/WebService1/Service1/CheckVersion", RequestNamespace:="http://www.brinevan.com/WebService1/Service1", ResponseNamespace:="http://www.brinevan.com/WebService1/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function CheckVersion(ByVal str_version As String) As String
        ' The name passed to Invoke must match this method's name, since the base class finds the
        ' method's SOAP attributes by that name.
        Dim results() As Object = Me.Invoke("CheckVersion", New Object() {str_version})
        Return CType(results(0),String)
    End Function
    
    Public Function BeginCheckVersion(ByVal str_version As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The returned IAsyncResult must later be passed to EndCheckVersion to obtain the reply.
        Return Me.BeginInvoke("CheckVersion", New Object() {str_version}, callback, asyncState)
    End Function
    
    Public Function EndCheckVersion(ByVal asyncResult As System.IAsyncResult) As String
        ' EndInvoke waits for the call to finish and rethrows any SOAP fault; element 0 holds the
        ' return value.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
End Class
