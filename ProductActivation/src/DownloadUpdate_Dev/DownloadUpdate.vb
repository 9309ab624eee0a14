Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DownloadUpdate_Dev

    ''' <summary>
    ''' Client-side stub for the DownloadUpdate SOAP operation, which sends p1 to p7 and takes the
    ''' bytes the server returns back through the ByRef p7.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="DownloadUpdateSoap", [Namespace]:="http://tempuri.org/DorvaDex/PullUpdate"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownloadUpdate
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' The endpoint is fixed at construction; reassign Url before calling to target another
            ' server.
            Me.Url = "http://lap.evnolor/dorvadex_dev/DownloadUpdate.asmx"
        End Sub

        ''' <summary>
        ''' Both p2 and p7 travel as base64 text; p7 is ByRef, so whatever the caller passes is sent
        ''' and then replaced by the reply's array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DorvaDex/PullUpdate/DownloadUpdate", RequestNamespace:="http://tempuri.org/DorvaDex/PullUpdate", ResponseNamespace:="http://tempuri.org/DorvaDex/PullUpdate", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadUpdate( _
                    ByVal p1 As Integer,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal p2 As Byte(),  _
                    ByVal p3 As Integer,  _
                    ByVal p4 As String,  _
                    ByVal p5 As Long,  _
                    ByVal p6 As Long,  _
                    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef p7 As Byte()) As String
            ' Blocks until the whole reply has been read, so the returned byte array is held fully
            ' in memory; argument order must match the signature.
            Dim results() As Object = Me.Invoke("DownloadUpdate", New Object() {p1, p2, p3, p4, p5, p6, p7})
            ' Slot 0 of the reply is the return string and slot 1 the new p7.
            p7 = CType(results(1),Byte())
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' p7 is passed by value here; the returned bytes are only reachable through
        ''' EndDownloadUpdate.
        ''' </summary>
        Public Function BeginDownloadUpdate(ByVal p1 As Integer, ByVal p2 As Byte(), ByVal p3 As Integer, ByVal p4 As String, ByVal p5 As Long, ByVal p6 As Long, ByVal p7 As Byte(), ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DownloadUpdate", New Object() {p1, p2, p3, p4, p5, p6, p7}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Pass the IAsyncResult from BeginDownloadUpdate; this waits if needed and rethrows any
        ''' failure.
        ''' </summary>
        Public Function EndDownloadUpdate(ByVal asyncResult As System.IAsyncResult, ByRef p7 As Byte()) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            p7 = CType(results(1),Byte())
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
