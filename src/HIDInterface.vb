Imports System.Windows.Forms

''' <summary>
''' The program's link to the HID library. The library posts its notifications to the host
''' window as WM_HID_EVENT; they are handed on to the form's OnPlugged, OnUnplugged, OnChanged
''' and OnRead.
''' </summary>
Public Module HIDInterface

    Public Const WM_APP As Integer = &H8000
    ''' <summary>wParam is one of the NOTIFY_* events, lParam the device's handle.</summary>
    Public Const WM_HID_EVENT As Integer = WM_APP + 200

    Public Const NOTIFY_PLUGGED As Integer = 1
    Public Const NOTIFY_UNPLUGGED As Integer = 2
    Public Const NOTIFY_CHANGED As Integer = 3
    Public Const NOTIFY_READ As Integer = 4

    ' Late bound: the host form's class holds the On* subs.
    Private HostForm As Object
    Private HostWindow As HIDWindow

    Private Class HIDWindow
        Inherits NativeWindow

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_HID_EVENT Then
                Dim pHandle As Integer = m.LParam.ToInt32()
                Select Case m.WParam.ToInt32()
                    Case NOTIFY_PLUGGED
                        HostForm.OnPlugged(pHandle)
                    Case NOTIFY_UNPLUGGED
                        HostForm.OnUnplugged(pHandle)
                    Case NOTIFY_CHANGED
                        HostForm.OnChanged()
                    Case NOTIFY_READ
                        HostForm.OnRead(pHandle)
                End Select
            End If
            MyBase.WndProc(m)
        End Sub
    End Class

    Public Function ConnectToHID(ByVal pHostWin As Form) As Boolean
        HostForm = pHostWin
        HostWindow = New HIDWindow()
        HostWindow.AssignHandle(pHostWin.Handle)
        Return hidConnect(pHostWin.Handle)
    End Function

    Public Function DisconnectFromHID() As Boolean
        HostWindow.ReleaseHandle()
        Return hidDisconnect()
    End Function

End Module
