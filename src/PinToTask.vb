' Pins or unpins executables and shortcuts by running one of the file's Shell.Application verbs,
' chosen by comparing verb names with a localized string loaded from shell32.dll's string
' resources. Pinned state is checked by scanning the shortcuts in the user's pinned-taskbar
' folder. Taskbar pin and unpin first copy the machine-wide PinTarget value into the current
' user's Taskbar key, run the verb, then delete that user key on every return path. Start screen
' pinning skips the registry step and stops early when the verb text cannot be loaded. Failures
' come back as False rather than exceptions.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Class PinToTask
    Private Declare Ansi Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
    Private Declare Ansi Function LoadString Lib "user32" Alias "LoadStringA" (ByVal hInstance As IntPtr, ByVal uID As UInt32, ByVal lpBuffer As System.Text.StringBuilder, ByVal nBufferMax As Integer) As Integer
    Private Declare Ansi Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Boolean
    ''' <summary>
    ''' Get Localized String by verb index stored in Shell32.dll
    ''' </summary>
    ''' <param name="VerbID">Verb Index</param>
    ''' <param name="Result">The string value that stores the Localized Verb to be returned</param>
    Private Shared Function GetVerbFromShell32(ByVal VerbID As Shell32VerbID, ByRef Result As String) As Boolean
        ' Result is written only on success, so callers keep their initial value when this returns
        ' False.
        Try
            Dim Buffer As New System.Text.StringBuilder(255)
            Dim LibHandle As IntPtr
            LibHandle = LoadLibrary(Environment.ExpandEnvironmentVariables("%SystemRoot%\System32\shell32.dll"))
            ' LoadString returns 0 when shell32 has no string under VerbID; the library is freed
            ' on both branches before returning.
            If LoadString(LibHandle, VerbID, Buffer, Buffer.Capacity + 1) = 0 Then
                FreeLibrary(LibHandle)
                Return False
            Else
                FreeLibrary(LibHandle)
                Result = Buffer.ToString
                Return True
            End If
        Catch
            Return False
        End Try
    End Function
    Public Shared Function PinEXEOrEXELNKToTaskbar(ByVal EXEOrEXELNKFileName As String) As Boolean
        PinToTaskbarRegistry()

        Dim VerbStr As String = ""
        ' The return value is ignored here; on failure VerbStr stays empty, so only a verb with an
        ' empty name could match.
        GetVerbFromShell32(Shell32VerbID.PinToTaskbar, VerbStr)
        Try
            ' Late-bound COM: Namespace opens the containing folder, ParseName finds the file in
            ' it, and each entry of Verbs has its Name compared with the loaded text.
            Dim objShell = CreateObject("Shell.Application")
            Dim objFolder = objShell.Namespace(IO.Path.GetDirectoryName(EXEOrEXELNKFileName))
            For Each i In objFolder.ParseName(IO.Path.GetFileName(EXEOrEXELNKFileName)).Verbs
                If i.Name = VerbStr Then

                    i.DoIt()
                    ' The user Taskbar key is removed before every return, whether the verb ran,
                    ' was not found or an exception occurred.
                    DeletePinToTaskbarRegistry()
                    Return True
                End If
            Next

        Catch

        End Try


        DeletePinToTaskbarRegistry()
        Return False
    End Function
    ''' <summary>
    ''' Mirrors PinEXEOrEXELNKToTaskbar with the unpin verb ID, with the same registry setup,
    ''' cleanup and handling of an empty verb string.
    ''' </summary>
    Public Shared Function UnPinEXEOrEXELNKFromTaskbar(ByVal EXEOrEXELNKFileName As String) As Boolean

        PinToTaskbarRegistry()

        Dim VerbStr As String = ""
        GetVerbFromShell32(Shell32VerbID.UnpinFromTaskbar, VerbStr)
        Try
            Dim objShell = CreateObject("Shell.Application")
            Dim objFolder = objShell.Namespace(IO.Path.GetDirectoryName(EXEOrEXELNKFileName))
            For Each i In objFolder.ParseName(IO.Path.GetFileName(EXEOrEXELNKFileName)).Verbs
                If i.Name = VerbStr Then
                    i.DoIt()
                    DeletePinToTaskbarRegistry()
                    Return True
                End If
            Next

        Catch

        End Try


        DeletePinToTaskbarRegistry()
        Return False
    End Function
    Private Shared Sub PinToTaskbarRegistry()

        ' PinTarget is copied from HKLM to HKCU only when the machine value is non-empty;
        ' otherwise the user key is left as it is.
        Dim PinTarget As String = REG_SZ_GetValue(Registry.LocalMachine, "Software\Microsoft\Windows\CurrentVersion\Applets\Taskbar", "PinTarget", "")

        If PinTarget <> "" Then
            REG_SZ_SetValue(Registry.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Applets\Taskbar", "PinTarget", PinTarget, False)
        End If

    End Sub
    Private Shared Sub DeletePinToTaskbarRegistry()
        ' Deletes the whole user Taskbar key, not only PinTarget; False keeps it from throwing
        ' when the key is missing.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Windows\CurrentVersion\Applets\Taskbar", False)
    End Sub
    Public Shared Function PinEXEOrEXELNKToStartScreen(ByVal EXEOrEXELNKFileName As String) As Boolean

        Dim VerbStr As String = ""
        ' Unlike the taskbar methods, a verb string that cannot be loaded ends the call at once.
        If GetVerbFromShell32(Shell32VerbID.PinToStartScreen, VerbStr) = False Then
            Return False
        End If
        Try
            Dim objShell = CreateObject("Shell.Application")
            Dim objFolder = objShell.Namespace(IO.Path.GetDirectoryName(EXEOrEXELNKFileName))
            For Each i In objFolder.ParseName(IO.Path.GetFileName(EXEOrEXELNKFileName)).Verbs
                If i.Name = VerbStr Then
                    i.DoIt()
                    Return True
                End If
            Next
        Catch

        End Try

        Return False

    End Function
    Public Shared Function PinnedToTaskbarByPathArg(ByVal FullPath As String, Optional ByVal Arguments As String = "") As Boolean
        Try
            ' The target path and arguments must both match, ignoring case. FullPath is
            ' environment-expanded first, and the default empty Arguments matches only shortcuts
            ' without arguments. Any exception, such as a missing folder, ends the scan with
            ' False.
            Dim FileList() As String = IO.Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Microsoft\Internet Explorer\Quick Launch\User Pinned\TaskBar", "*.lnk")
            For Each LinkFileName As String In FileList
                Dim SS As New ShellShortcut(LinkFileName)
                If SS.Path.ToLower = Environment.ExpandEnvironmentVariables(FullPath).ToLower Then
                    If SS.Arguments.ToLower = Arguments.ToLower Then Return True
                End If
            Next

        Catch
        End Try
        Return False
    End Function

    Public Shared Function PinnedToTaskbarByLNK(ByVal LNKFileFullPath As String) As Boolean
        Try
            ' The path and arguments to look for come from the given shortcut; unlike
            ' PinnedToTaskbarByPathArg, that path is not passed through
            ' ExpandEnvironmentVariables.
            Dim SSSourceFile As New ShellShortcut(LNKFileFullPath)

            Dim SourceFileFullPath As String = SSSourceFile.Path
            Dim SourceArguments As String = SSSourceFile.Arguments

            Dim FileList() As String = IO.Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Microsoft\Internet Explorer\Quick Launch\User Pinned\TaskBar", "*.lnk")
            For Each LinkFileName As String In FileList
                Dim SS As New ShellShortcut(LinkFileName)
                If SS.Path.ToLower = SourceFileFullPath.ToLower Then
                    If SS.Arguments.ToLower = SourceArguments.ToLower Then Return True
                End If
            Next

        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Resource IDs passed to LoadString to fetch the verb display text from shell32.dll.
    ''' </summary>
    Private Enum Shell32VerbID As Integer
        PinToTaskbar = 5386
        UnpinFromTaskbar = 5387
        PinToStartScreen = 51201
    End Enum

End Class
