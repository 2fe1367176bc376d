' Stand-in for the Windows shell's Shell.Application object. Namespace(folder).ParseName(file).Verbs
' lists the verbs that pin a file to the taskbar or Start, and DoIt on one puts a shortcut into the
' user's User Pinned folder or takes it away.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Shell.Application")>
Public Class ShellApplication
    ''' <summary>
    ''' Nothing when the folder doesn't exist, as the shell does.
    ''' </summary>
    Public Function [Namespace](FolderName As String) As ShellFolder
        If Not Directory.Exists(FolderName) Then Return Nothing
        Return New ShellFolder(Path.GetFullPath(FolderName))
    End Function
End Class

Public Class ShellFolder
    Private ReadOnly FolderName As String

    Public Sub New(FolderName As String)
        Me.FolderName = FolderName
    End Sub

    ''' <summary>
    ''' Nothing when the folder holds no such file, as the shell does.
    ''' </summary>
    Public Function ParseName(Name As String) As ShellFile
        Dim FileName As String = Path.Combine(FolderName, Name)
        If Not File.Exists(FileName) Then Return Nothing
        Return New ShellFile(FileName)
    End Function
End Class

Public Class ShellFile
    Private ReadOnly FileName As String
    ''' <summary>
    ''' The name of the file's shortcut when pinned: its name with .lnk.
    ''' </summary>
    Private ReadOnly LinkName As String

    Public Sub New(FileName As String)
        Me.FileName = FileName
        LinkName = Path.ChangeExtension(Path.GetFileName(FileName), ".lnk")
    End Sub

    ''' <summary>
    ''' "Pin to taskbar", or "Unpin from taskbar" when a shortcut named after the file is pinned;
    ''' then "Pin to Start".
    ''' </summary>
    Public Function Verbs() As List(Of ShellVerb)
        Dim Pinned As String = Path.Combine(UserPinned("TaskBar"), LinkName)
        Dim VerbList As New List(Of ShellVerb)
        If File.Exists(Pinned) Then
            VerbList.Add(New ShellVerb("Unpin from taskbar", Sub() File.Delete(Pinned)))
        Else
            VerbList.Add(New ShellVerb("Pin to taskbar", Sub() PutShortcut("TaskBar")))
        End If
        VerbList.Add(New ShellVerb("Pin to Start", Sub() PutShortcut("StartMenu")))
        Return VerbList
    End Function

    Private Shared Function UserPinned(Folder As String) As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Internet Explorer", "Quick Launch", "User Pinned", Folder)
    End Function

    ''' <summary>
    ''' Copies a .lnk into the folder; for any other file writes a new .lnk whose LinkInfo local
    ''' base path is the file's full path.
    ''' </summary>
    Private Sub PutShortcut(Folder As String)
        Dim LinkFileName As String = Path.Combine(Directory.CreateDirectory(UserPinned(Folder)).FullName, LinkName)
        If Path.GetExtension(FileName).ToLower() = ".lnk" Then
            File.Copy(FileName, LinkFileName, True)
            Return
        End If

        Dim Target As Byte() = Encoding.Default.GetBytes(FileName)
        Using Writer As New BinaryWriter(File.Create(LinkFileName))
            ' Header: its size, the shell link class id, the flag HasLinkInfo, the rest zero.
            Writer.Write(&H4C)
            Writer.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
            Writer.Write(&H2)
            Writer.Write(New Byte(51) {})
            ' LinkInfo: size, header size, flag VolumeIDAndLocalBasePath, no volume id, the offsets of
            ' the local base path, of no network link and of an empty common path suffix.
            For Each Field As Integer In {28 + Target.Length + 2, 28, &H1, 0, 28, 0, 28 + Target.Length + 1}
                Writer.Write(Field)
            Next
            Writer.Write(Target)
            Writer.Write(New Byte(1) {})
            ' The terminal block that ends the file.
            Writer.Write(0)
        End Using
    End Sub
End Class

Public Class ShellVerb
    Public ReadOnly Property Name As String
    Private ReadOnly Action As Action

    Public Sub New(Name As String, Action As Action)
        Me.Name = Name
        Me.Action = Action
    End Sub

    Public Sub DoIt()
        Action()
    End Sub
End Class
