' Data record that the XML serializer maps to and from update entries in the service's messages.
' Each public field becomes an element in the declared namespace, and the class has no behaviour.
Namespace CheckUpdates
<System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/DorvaDex/CheckUpdates")> _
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
    Public RequiresAdmin As Object
    Public OldStatus As Integer
    Public NewStatus As Integer

End Class
End Namespace
