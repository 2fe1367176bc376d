Imports System.IO

''' <summary>
''' The constructor creates the program file each test pins. Dispose deletes the shortcuts the tests
''' can leave in User Pinned, then the file, then the HKLM Taskbar key.
''' </summary>
Public Class PinToTaskTests
    Implements IDisposable

    Private Const TaskbarApplet As String = "Software\Microsoft\Windows\CurrentVersion\Applets\Taskbar"
    ''' <summary>
    ''' Pinned shortcuts land in the TaskBar and StartMenu subfolders here, each named after the
    ''' file with .lnk.
    ''' </summary>
    Private ReadOnly UserPinned As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Internet Explorer", "Quick Launch", "User Pinned")
    Private ReadOnly Program As String = Path.Combine(Path.GetTempPath(), "W11MPCLPinTest.exe")
    ' Its target is C:\Tools\Viewer.exe with the arguments --tray.
    Private ReadOnly Shortcut As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Viewer.lnk")

    Public Sub New()
        ' The file only has to exist; pinning a missing path fails (see
        ' APathThatDoesNotExistIsNotPinned).
        File.WriteAllText(Program, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Pinned As String In {"TaskBar/W11MPCLPinTest.lnk", "TaskBar/Viewer.lnk", "StartMenu/W11MPCLPinTest.lnk"}
            File.Delete(Path.Combine(UserPinned, Pinned))
        Next
        File.Delete(Program)
        Registry.LocalMachine.DeleteSubKeyTree(TaskbarApplet, False)
    End Sub

    <Fact>
    Public Sub PinningAProgramPinsItOnceAndCopiesPinTargetOnlyForTheCall()
        ' PinTarget is placed under HKLM; the Null check on HKCU below shows that no copy of the
        ' key is left after the call.
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(TaskbarApplet)
            Key.SetValue("PinTarget", "target")
        End Using

        Assert.True(PinToTask.PinEXEOrEXELNKToTaskbar(Program))
        Assert.True(PinToTask.PinnedToTaskbarByPathArg(Program))
        Assert.Null(Registry.CurrentUser.OpenSubKey(TaskbarApplet))
        ' Pinning an already pinned program returns False.
        Assert.False(PinToTask.PinEXEOrEXELNKToTaskbar(Program))
    End Sub

    <Fact>
    Public Sub UnpinningAProgramRemovesItFromTheTaskbar()
        PinToTask.PinEXEOrEXELNKToTaskbar(Program)

        Assert.True(PinToTask.UnPinEXEOrEXELNKFromTaskbar(Program))
        Assert.False(PinToTask.PinnedToTaskbarByPathArg(Program))
        ' Unpinning something that is not pinned returns False.
        Assert.False(PinToTask.UnPinEXEOrEXELNKFromTaskbar(Program))
    End Sub

    <Fact>
    Public Sub PinningToStartPutsAShortcutIntoTheStartMenu()
        Assert.True(PinToTask.PinEXEOrEXELNKToStartScreen(Program))
        ' ShellShortcut reads the LinkInfo local base path, which should be Program's full path.
        Assert.Equal(Program, New ShellShortcut(Path.Combine(UserPinned, "StartMenu", "W11MPCLPinTest.lnk")).Path)
    End Sub

    <Fact>
    Public Sub APathThatDoesNotExistIsNotPinned()
        Dim Missing As String = Path.Combine(Path.GetTempPath(), "W11MPCLMissing.exe")
        Assert.False(PinToTask.PinEXEOrEXELNKToTaskbar(Missing))
        Assert.False(PinToTask.UnPinEXEOrEXELNKFromTaskbar(Missing))
        Assert.False(PinToTask.PinEXEOrEXELNKToStartScreen(Missing))
    End Sub

    <Fact>
    Public Sub APinnedShortcutMatchesItsTargetAndArgumentsOnly()
        Assert.True(PinToTask.PinEXEOrEXELNKToTaskbar(Shortcut))

        Assert.True(PinToTask.PinnedToTaskbarByLNK(Shortcut))
        ' The argument match ignores case, so "--TRAY" matches "--tray", while a different
        ' argument does not match.
        Assert.True(PinToTask.PinnedToTaskbarByPathArg("C:\Tools\Viewer.exe", "--TRAY"))
        Assert.False(PinToTask.PinnedToTaskbarByPathArg("C:\Tools\Viewer.exe", "--hidden"))
    End Sub
End Class
