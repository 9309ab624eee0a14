' Client proxy for a SOAP update-check web service, built on SoapHttpClientProtocol. The
' constructor sets the default endpoint. CheckUpdates sends eleven arguments in one synchronous
' call and gets back a string. The service also returns a possibly changed UpdateItem array, which
' is written back into the ByRef p10. BeginCheckUpdates and EndCheckUpdates make the same call
' asynchronously, and the result of the Begin call must be handed to the End call.
Option Strict Off

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Namespace CheckUpdates

    ''' <summary>
    ''' The XmlInclude entry tells the serializer about the UpdateItem array type it must handle.
    ''' The binding name and namespace must match the service description, or the messages will not
    ''' line up.
    ''' </summary>
    <System.Xml.Serialization.XmlIncludeAttribute(GetType(UpdateItem())), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Web.Services.WebServiceBindingAttribute(Name:="CheckUpdatesSoap", [Namespace]:="http://tempuri.org/DorvaDex/CheckUpdates"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class CheckUpdates
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            ' This is only the default endpoint, and callers can assign another Url after
            ' construction.
            Me.Url = "http://updates.example/dorvadex_dev/CheckUpdates.asmx"
        End Sub

        ''' <summary>
        ''' Document/literal wrapped style puts all parameters inside one request element named
        ''' after the operation. p3 travels as base64 text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DorvaDex/CheckUpdates/CheckUpdates", RequestNamespace:="http://tempuri.org/DorvaDex/CheckUpdates", ResponseNamespace:="http://tempuri.org/DorvaDex/CheckUpdates", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function CheckUpdates(ByVal p1 As Integer, ByVal p2 As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal p3() As Byte, ByVal p4 As String, ByVal p5 As String, ByVal p6 As String, ByVal p7 As String, ByVal p8 As Date, ByVal p9 As Boolean, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> ByRef p10() As UpdateItem, ByVal p11 As Integer) As String
            ' Invoke returns the response parts in order: index 0 is the return value and index 1
            ' is the new p10.
            Dim results() As Object = Me.Invoke("CheckUpdates", New Object() {p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11})
            p10 = CType(results(1), UpdateItem())
            Return CType(results(0), String)
        End Function

        Public Function BeginCheckUpdates(ByVal p1 As Integer, ByVal p2 As String, ByVal p3() As Byte, ByVal p4 As String, ByVal p5 As String, ByVal p6 As String, ByVal p7 As String, ByVal p8 As Date, ByVal p9 As Boolean, ByVal p10() As UpdateItem, ByVal p11 As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CheckUpdates", New Object() {p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11}, callback, asyncState)
        End Function

        ''' <summary>
        ''' EndInvoke waits for the call started by BeginCheckUpdates and raises any fault it
        ''' produced. The results are unpacked the same way as in CheckUpdates.
        ''' </summary>
        Public Function EndCheckUpdates(ByVal asyncResult As System.IAsyncResult, ByRef p10() As UpdateItem) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            p10 = CType(results(1), UpdateItem())
            Return CType(results(0), String)
        End Function
    End Class
End Namespace
