' Stand-in for My.Computer.FileSystem.DeleteFile off Windows, where Mono's Visual Basic runtime
' cannot send a file to the recycle bin. Compiled into the program only when it is built off
' Windows. SendToRecycleBin moves the file into the desktop's trash as the freedesktop trash
' layout has it; DeletePermanently deletes it.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly m_FileSystem As New TrashFileSystem

        Public Shadows ReadOnly Property FileSystem As TrashFileSystem
            Get
                Return m_FileSystem
            End Get
        End Property
    End Class

    Friend Class TrashFileSystem

        Public Sub DeleteFile(ByVal file As String, ByVal showUI As UIOption, ByVal recycle As RecycleOption)
            Dim full As String = Path.GetFullPath(file.Replace("\"c, "/"c))
            If Not System.IO.File.Exists(full) Then
                Throw New FileNotFoundException("ファイルがありません。", full)
            End If
            If recycle = RecycleOption.DeletePermanently Then
                System.IO.File.Delete(full)
                Exit Sub
            End If

            ' $XDG_DATA_HOME/Trash, else ~/.local/share/Trash
            Dim home As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            If String.IsNullOrEmpty(home) Then
                home = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share")
            End If
            Dim trash As String = Path.Combine(home, "Trash")
            Directory.CreateDirectory(Path.Combine(trash, "files"))
            Directory.CreateDirectory(Path.Combine(trash, "info"))

            ' The name in the trash must be new: "a.txt", then "a.2.txt", "a.3.txt", ...
            Dim name As String = Path.GetFileName(full)
            Dim n As Integer = 1
            While System.IO.File.Exists(Path.Combine(trash, "files", name)) Or System.IO.File.Exists(Path.Combine(trash, "info", name & ".trashinfo"))
                n += 1
                name = Path.GetFileNameWithoutExtension(full) & "." & n.ToString & Path.GetExtension(full)
            End While

            System.IO.File.WriteAllText(Path.Combine(trash, "info", name & ".trashinfo"),
                "[Trash Info]" & vbLf &
                "Path=" & Uri.EscapeUriString(full) & vbLf &
                "DeletionDate=" & Now.ToString("yyyy-MM-ddTHH:mm:ss") & vbLf)
            System.IO.File.Move(full, Path.Combine(trash, "files", name))
        End Sub

    End Class

End Namespace
