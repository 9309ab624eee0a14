' Stand-in for the Windows Script Runtime (scrrun.dll, ProgId Scripting.FileSystemObject), which
' Linux and Mono lack. It holds only what this program calls: FileSystemObject.Drives and each
' Drive's DriveLetter, IsReady and SerialNumber, read from this machine's mounted file systems.

''' <summary>
''' One entry per file system that System.IO.DriveInfo reports, in its order.
''' </summary>
Public Class FileSystemObject
    Public ReadOnly Property Drives() As List(Of Drive)
        Get
            Dim found As New List(Of Drive)
            For Each info As IO.DriveInfo In IO.DriveInfo.GetDrives()
                found.Add(New Drive(info))
            Next
            Return found
        End Get
    End Property
End Class

''' <summary>
''' The creatable class behind the FileSystemObject interface, as COM interop names it.
''' </summary>
Public Class FileSystemObjectClass
    Inherits FileSystemObject
End Class

Public Class Drive
    Private ReadOnly Info As IO.DriveInfo

    Friend Sub New(ByVal _Info As IO.DriveInfo)
        Info = _Info
    End Sub

    ''' <summary>
    ''' The first character of the drive's root: "C" for "C:\" on Windows, "/" for a mount point.
    ''' </summary>
    Public ReadOnly Property DriveLetter() As String
        Get
            Return Info.Name.Substring(0, 1)
        End Get
    End Property

    Public ReadOnly Property IsReady() As Boolean
        Get
            Return Info.IsReady
        End Get
    End Property

    ''' <summary>
    ''' Windows gives the volume serial number. Here it is the device number that the system reports
    ''' for the mount in /proc/self/mountinfo, encoded as stat's st_dev: 254:0 gives &amp;HFE00.
    ''' </summary>
    Public ReadOnly Property SerialNumber() As Integer
        Get
            Dim device As String = Nothing
            For Each line As String In IO.File.ReadAllLines("/proc/self/mountinfo")
                ' Fields: mount id, parent id, major:minor, root, mount point, ... A later line for
                ' the same mount point is mounted over the earlier one, so the last one wins.
                Dim fields() As String = line.Split(" "c)
                If fields.Length > 4 AndAlso fields(4).Replace("\040", " ") = Info.RootDirectory.FullName Then
                    device = fields(2)
                End If
            Next
            If device Is Nothing Then Throw New IO.IOException("Device unavailable: " & Info.Name)
            Dim major As Integer = CInt(device.Split(":"c)(0))
            Dim minor As Integer = CInt(device.Split(":"c)(1))
            Return (major << 8) Or (minor And &HFF) Or ((minor And &HFFF00) << 12)
        End Get
    End Property
End Class
