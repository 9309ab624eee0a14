' Stand-in for the Windows backup program NTBACKUP.EXE, a Windows host program that can't be had
' here. It takes the command line that the backup engine builds,
'   backup "@<selections>.bks" /d "<description>" ... /j "<job>" /l:s /f "<output>.bkf"
' reads the selections file that the selections editor writes (UTF-16 lines, a " /Exclude" suffix on
' excluded entries, and "SystemState"), and writes the output as one zip archive of the selected
' files and folders, leaving excluded ones out. Other switches are accepted and ignored.
Imports System.IO
Imports System.IO.Compression

Module Program
    Const Usage As String = "usage: ntbackup backup ""@<selections file>.bks"" [/d ""description""] [/j ""job""] /f ""<output file>.bkf"""

    Function Main(ByVal args() As String) As Integer
        Dim selections As String = Nothing
        Dim output As String = Nothing
        For i As Integer = 0 To args.Length - 1
            If args(i).StartsWith("@") Then selections = LocalPath(args(i).Substring(1))
            If args(i).Equals("/f", StringComparison.OrdinalIgnoreCase) AndAlso i + 1 < args.Length Then output = LocalPath(args(i + 1))
        Next
        If args.Length = 0 OrElse Not args(0).Equals("backup", StringComparison.OrdinalIgnoreCase) OrElse selections Is Nothing OrElse output Is Nothing Then
            Console.WriteLine(Usage)
            Return If(args.Length = 0, 0, 1)
        End If

        Dim includes As New List(Of String)
        Dim excludes As New List(Of String)
        For Each line As String In File.ReadAllLines(selections, Text.Encoding.Unicode)
            If line.Trim() = "" Then Continue For
            If line = "SystemState" Then
                Console.WriteLine("System State: this system has none to back up, skipped")
            ElseIf line.EndsWith(" /Exclude") Then
                excludes.Add(LocalPath(line.Substring(0, line.Length - " /Exclude".Length)))
            Else
                includes.Add(LocalPath(line))
            End If
        Next

        Dim count As Integer = 0
        Using archive As ZipArchive = ZipFile.Open(output, ZipArchiveMode.Create)
            For Each item As String In includes
                Dim files As IEnumerable(Of String)
                If Directory.Exists(item) Then
                    files = Directory.EnumerateFiles(item, "*", SearchOption.AllDirectories)
                ElseIf File.Exists(item) Then
                    files = New String() {item}
                Else
                    Console.WriteLine("Not found, skipped: " & item)
                    Continue For
                End If
                For Each f As String In files
                    If excludes.Exists(Function(x) IsUnder(f, x)) Then Continue For
                    archive.CreateEntryFromFile(f, f.TrimStart(Path.DirectorySeparatorChar, ":"c))
                    count += 1
                Next
            Next
        End Using
        Console.WriteLine("Backed up " & count & " files to " & output)
        Return 0
    End Function

    ''' <summary>
    ''' The engine and the editor write Windows separators; on this system they become its own.
    ''' </summary>
    Private Function LocalPath(ByVal p As String) As String
        Return p.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' True when file is the excluded entry itself or lies in the excluded folder.
    ''' </summary>
    Private Function IsUnder(ByVal file As String, ByVal excluded As String) As Boolean
        If file = excluded Then Return True
        Dim folder As String = excluded.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return file.StartsWith(folder)
    End Function
End Module
