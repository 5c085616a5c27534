' Stand-in for PowerTCP Zip, a commercial zip component that no registry serves: only the members
' that TSbackup sets or calls, handing the zip work to System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace Dart.PowerTCP.Zip

    Public Enum Encryption
        None = 0
    End Enum

    Public Enum Overwrite
        ''' <summary>Unzip replaces existing files.</summary>
        Always = 1
    End Enum

    Public Class Archive
        Inherits System.ComponentModel.Component

        Public Property Comment As String = ""
        Public Property ExcludePattern As String = ""
        Public Property Overwrite As Overwrite
        Public Property SelfExtractConfiguration As Object
        Public Property SpanConfiguration As Object
        Public Property TempFileDirectory As String = ""
        Public Property VolumeLabel As String = ""
        Public Property DefaultEncryption As Encryption
        Public Property Password As String

        Private ReadOnly added As New List(Of String)
        Private opened As String

        ''' <summary>A file adds that file, a folder the files directly in it, anything else nothing.</summary>
        Public Sub Add(ByVal path As String)
            If File.Exists(path) Then
                added.Add(path)
            ElseIf Directory.Exists(path) Then
                added.AddRange(Directory.GetFiles(path))
            End If
        End Sub

        ''' <summary>Writes the added files into a new zip, each named by the file's own name.</summary>
        Public Sub Zip(ByVal file As String)
            Using archive As New ZipArchive(New FileStream(file, FileMode.Create), ZipArchiveMode.Create)
                For Each name As String In added
                    archive.CreateEntryFromFile(name, name.Substring(name.LastIndexOfAny({"\"c, "/"c}) + 1))
                Next
            End Using
        End Sub

        Public Sub Open(ByVal file As String)
            opened = file
            ZipFile.OpenRead(file).Dispose()
        End Sub

        Public Sub Unzip(ByVal folder As String)
            Directory.CreateDirectory(folder)
            Using archive As ZipArchive = ZipFile.OpenRead(opened)
                For Each entry As ZipArchiveEntry In archive.Entries
                    entry.ExtractToFile(Path.Combine(folder, entry.Name), Overwrite = Overwrite.Always)
                Next
            End Using
        End Sub
    End Class

End Namespace
