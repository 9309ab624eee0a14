Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AutoReg_Live

    ''' <summary>
    ''' Client-side stub for one SOAP operation: the SoapHttpClientProtocol base class serializes
    ''' the arguments to XML, posts them over HTTP, and turns SOAP faults into SoapException.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AutoRegSoap", [Namespace]:="http://tempuri.org/DorvaDex/AutoReg")>  _
    Public Class AutoReg
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' The endpoint is fixed when the object is built; assign Url afterwards, before any
            ' call, to send requests to a different server.
            Me.Url = "http://www.dorvadex.com/AutoReg.asmx"
        End Sub

        ''' <summary>
        ''' In document/literal wrapped style, all twelve arguments become child elements of one
        ''' request element, and the serial-number bytes travel as base64 text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DorvaDex/AutoReg/AutoReg", RequestNamespace:="http://tempuri.org/DorvaDex/AutoReg", ResponseNamespace:="http://tempuri.org/DorvaDex/AutoReg", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AutoReg(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ProdSerialNumber As Byte(), ByVal Product_ID As Integer, ByVal Product_Tag As String, ByVal Version As String, ByVal Email As String, ByVal Country As String, ByVal City As String, ByVal Channel_Version As String, ByVal Original_Install_Date As Date, ByVal Purchase_Token As Long, ByVal Windows_Version As String, ByVal OS_SP_level As String) As String
            ' Invoke blocks until the reply arrives; the base class pairs values with parameters
            ' by position, so this array must list them in the method's parameter order.
            Dim results() As Object = Me.Invoke("AutoReg", New Object() {ProdSerialNumber, Product_ID, Product_Tag, Version, Email, Country, City, Channel_Version, Original_Install_Date, Purchase_Token, Windows_Version, OS_SP_level})
            ' Slot 0 of the reply is the return value; with no ByRef parameters there is nothing
            ' else to read.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Starts the same call without blocking; pass the returned IAsyncResult to EndAutoReg
        ''' later to obtain the string or the error.
        ''' </summary>
        Public Function BeginAutoReg(ByVal ProdSerialNumber As Byte(), ByVal Product_ID As Integer, ByVal Product_Tag As String, ByVal Version As String, ByVal Email As String, ByVal Country As String, ByVal City As String, ByVal Channel_Version As String, ByVal Original_Install_Date As Date, ByVal Purchase_Token As Long, ByVal Windows_Version As String, ByVal OS_SP_level As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AutoReg", New Object() {ProdSerialNumber, Product_ID, Product_Tag, Version, Email, Country, City, Channel_Version, Original_Install_Date, Purchase_Token, Windows_Version, OS_SP_level}, callback, asyncState)
        End Function

        Public Function EndAutoReg(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits if the call is still running and rethrows any failure that occurred
            ' during it.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
