' Turns a window's immersive dark mode on or off through the desktop window manager, picking the
' attribute number from the Windows build read from the registry. UseImmersiveDarkMode reads the
' build first and only calls DwmSetWindowAttribute on builds 17763 or later.
Imports System.Runtime.InteropServices

Public Class DarkModeHelper

    Private Const DWMWA_USE_IMMERSIVE_DARK_MODE_BEFORE_20H1 As Integer = 19
    Private Const DWMWA_USE_IMMERSIVE_DARK_MODE As Integer = 20

    <DllImport("dwmapi.dll")>
    Private Shared Function DwmSetWindowAttribute(ByVal hwnd As IntPtr, ByVal attr As Integer, ByRef attrValue As Integer, ByVal attrSize As Integer) As Integer
    End Function

    Public Shared Function UseImmersiveDarkMode(ByVal handle As IntPtr, ByVal enabled As Boolean) As Boolean
        Dim buildNumber As Integer = GetWindowsBuildNumber()
        If (buildNumber >= 17763) Then
            Dim attribute As Integer = DWMWA_USE_IMMERSIVE_DARK_MODE_BEFORE_20H1
            ' For example, build 18363 keeps attribute 19, while build 19041 switches to 20.
            If (buildNumber >= 18985) Then
                attribute = DWMWA_USE_IMMERSIVE_DARK_MODE
            End If
            Dim darkModeValue As Integer = If(enabled, 1, 0)
            ' Len of an Integer is 4, and a result of 0 (S_OK) counts as success.
            Return DwmSetWindowAttribute(handle, attribute, darkModeValue, Len((darkModeValue))) = 0
        End If
        Return False
    End Function

    Private Shared Function GetWindowsBuildNumber() As Integer
        Try
            Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
                If (key IsNot Nothing) Then
                    ' A missing CurrentBuild value makes ToString throw, which lands in the empty
                    ' Catch.
                    Return Convert.ToInt32(key.GetValue("CurrentBuild").ToString)
                End If
            End Using
        Catch ex As Exception

        End Try
        ' Because -1 is below 17763, any registry failure makes UseImmersiveDarkMode return False
        ' without calling DWM.
        Return -1
    End Function

End Class
