Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CheckUpdates_Dev

    ''' <summary>
    ''' Client-side stub for the CheckUpdates SOAP operation; XmlInclude registers the UpdateItem
    ''' array type with the serializer so the array argument can be written and read back.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="CheckUpdatesSoap", [Namespace]:="http://tempuri.org/DorvaDex/CheckUpdates"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(UpdateItem())),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckUpdates
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' The endpoint is fixed at construction; reassign Url before calling to target another
            ' server.
            Me.Url = "http://lap.evnolor/dorvadex_dev/CheckUpdates.asmx"
        End Sub

        ''' <summary>
        ''' p10 is ByRef, so the array is both sent and replaced from the reply; IsNullable false
        ''' keeps null array entries from being written as nil elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DorvaDex/CheckUpdates/CheckUpdates", RequestNamespace:="http://tempuri.org/DorvaDex/CheckUpdates", ResponseNamespace:="http://tempuri.org/DorvaDex/CheckUpdates", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckUpdates(ByVal p1 As Integer, ByVal p2 As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal p3 As Byte(), ByVal p4 As String, ByVal p5 As String, ByVal p6 As String, ByVal p7 As String, ByVal p8 As Date, ByVal p9 As Boolean, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef p10 As UpdateItem()) As String
            ' Blocks until the reply arrives; values are matched to parameters by position, so
            ' this order must follow the signature.
            Dim results() As Object = Me.Invoke("CheckUpdates", New Object() {p1, p2, p3, p4, p5, p6, p7, p8, p9, p10})
            ' The reply holds the return value first and then each ByRef parameter in order, so
            ' slot 1 is the server's array for p10.
            p10 = CType(results(1),UpdateItem())
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' p10 is passed by value here; the array the server sends back can only be obtained from
        ''' EndCheckUpdates once the call completes.
        ''' </summary>
        Public Function BeginCheckUpdates(ByVal p1 As Integer, ByVal p2 As String, ByVal p3 As Byte(), ByVal p4 As String, ByVal p5 As String, ByVal p6 As String, ByVal p7 As String, ByVal p8 As Date, ByVal p9 As Boolean, ByVal p10 As UpdateItem(), ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CheckUpdates", New Object() {p1, p2, p3, p4, p5, p6, p7, p8, p9, p10}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Call this with the IAsyncResult from BeginCheckUpdates; it waits if needed, rethrows any
        ''' failure and fills p10 from slot 1.
        ''' </summary>
        Public Function EndCheckUpdates(ByVal asyncResult As System.IAsyncResult, ByRef p10 As UpdateItem()) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            p10 = CType(results(1),UpdateItem())
            Return CType(results(0),String)
        End Function
    End Class

    ''' <summary>
    ''' Each public field maps to an XML element of the same name in this namespace, so renaming or
    ''' retyping a field changes what is sent and accepted.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/DorvaDex/CheckUpdates")>  _
    Public Class UpdateItem

        Public Filename As String

        Public Version_ID As Integer

        Public Product_Tag As String

        Public Product_Name As String

        Public Filesize As Long

        Public Description As String

        Public M1 As Boolean

        Public S1 As Boolean

        Public Version As String

        Public DateAvailable As Date

        Public Parameters As String

        Public P1 As String

        ''' <summary>
        ''' Declared as Object, so its runtime type depends on the xsi:type the server sends; check
        ''' the type before casting.
        ''' </summary>
        Public RequiresAdmin As Object

        Public OldStatus As Integer

        Public NewStatus As Integer
    End Class
End Namespace
