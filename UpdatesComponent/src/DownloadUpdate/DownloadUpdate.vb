Option Strict Off

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Namespace DownloadUpdate

    ''' <summary>
    ''' Inherits SOAP-over-HTTP client plumbing, so each call below turns its arguments into a SOAP
    ''' request posted to Url and turns the reply back into values.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Web.Services.WebServiceBindingAttribute(Name:="DownloadUpdateSoap", [Namespace]:="http://tempuri.org/DorvaDex/PullUpdate")> _
    Public Class DownloadUpdate
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            ' Default endpoint; assign Url before calling to use a different server.
            Me.Url = "http://updates.example/dorvadex_dev/DownloadUpdate.asmx"
        End Sub

        ''' <summary>
        ''' Document/literal wrapped style sends the arguments as child elements of one wrapper
        ''' element named after the method, with both byte arrays as base64 text. p7 is ByRef
        ''' because the reply carries a new value for it alongside the string result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DorvaDex/PullUpdate/DownloadUpdate", RequestNamespace:="http://tempuri.org/DorvaDex/PullUpdate", ResponseNamespace:="http://tempuri.org/DorvaDex/PullUpdate", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function DownloadUpdate(ByVal p1 As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal p2() As Byte, ByVal p3 As Integer, ByVal p4 As String, ByVal p5 As Long, ByVal p6 As Long, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef p7() As Byte) As String
            ' Invoke sends the arguments in this order, which must match the declared parameter
            ' order, and blocks until the reply arrives; a SOAP fault from the server is thrown
            ' here as an exception.
            Dim results() As Object = Me.Invoke("DownloadUpdate", New Object() {p1, p2, p3, p4, p5, p6, p7})
            ' Index 0 is the string result, index 1 the returned p7.
            p7 = CType(results(1), Byte())
            Return CType(results(0), String)
        End Function

        Public Function BeginDownloadUpdate(ByVal p1 As Integer, ByVal p2() As Byte, ByVal p3 As Integer, ByVal p4 As String, ByVal p5 As Long, ByVal p6 As Long, ByVal p7() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Pass the result to EndDownloadUpdate to get the reply; the p7 given here is only
            ' sent, not updated.
            Return Me.BeginInvoke("DownloadUpdate", New Object() {p1, p2, p3, p4, p5, p6, p7}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes a call started by BeginDownloadUpdate. EndInvoke blocks if the reply has not
        ''' arrived yet, and it returns the same two-element layout as the synchronous call.
        ''' </summary>
        Public Function EndDownloadUpdate(ByVal asyncResult As System.IAsyncResult, ByRef p7() As Byte) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            p7 = CType(results(1), Byte())
            Return CType(results(0), String)
        End Function
    End Class
End Namespace
