' Brings the main appointment program forward if its process is running with a main window.
' Otherwise it starts the program, with the "/appts" argument, from the install folder recorded
' under the current user's registry. Two user32 imports restore and focus the window.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Class HDLauncher
    Const SW_SHOWNORMAL As Integer = 1

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Public Shared Function ShowWindow(ByVal handle As IntPtr, ByVal nCmd As Integer) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Public Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean
    End Function

    Private Shared Function GetRunningInstance(ByVal processName As String) As Process
        Dim p As Process() = Process.GetProcessesByName(processName)

        For Each pp As Process In p
            ' Skips the current process and returns the first other process with the name, or
            ' Nothing.
            If pp.Id <> Process.GetCurrentProcess.Id Then
                Return pp
            End If
        Next

        Return Nothing
    End Function

    Public Sub Launch()
        ' if GalsaLia is already running, bring it to the front and don't launch
        Dim runningInstance As Process = GetRunningInstance("GalsaLia")
        Dim alreadyRunning As Boolean = False

        If runningInstance IsNot Nothing Then
            Dim h As IntPtr = runningInstance.MainWindowHandle
            ' A running instance without a main window handle is treated as not running, so a new
            ' copy is started.
            If Not IntPtr.Zero.Equals(h) Then
                ' SW_SHOWNORMAL restores a minimized or maximized window before it is focused.
                ShowWindow(h, SW_SHOWNORMAL)
                SetForegroundWindow(h)
                alreadyRunning = True
            End If
        End If

        If Not alreadyRunning Then
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\GalsaLia Software\GalsaLia!")
            ' When the Path value is missing, the default install folder is used.
            Dim path As String = CStr(reg.GetValue("Path", "C:\Program Files\GalsaLia"))
            System.Diagnostics.Process.Start(path & "\GalsaLia.exe", "/appts")
            reg.Close()
        End If
    End Sub
End Class
