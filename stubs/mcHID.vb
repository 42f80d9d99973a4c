' Stand-in for mcHID.dll, the Windows USB HID library, and for the accelerometer module behind it
' (vendor 04D8, product 003F): neither can be had here. The module is the text file named by the
' environment variable MCHID_DEVICE, plugged while the file exists. Its first line is the vendor
' and product ID in hex ("04D8 003F"); each further line is one 64-byte input report in hex bytes
' apart by spaces, missing bytes zero. What the program writes to the module is appended to the
' file named MCHID_DEVICE plus ".out", a line of hex bytes a report.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

Public Module mcHID

    Private Declare Sub CopyMemory Lib "libc" Alias "memcpy" (ByRef pDest As Byte, ByRef pSource As Byte, ByVal pLength As IntPtr)

    Private Const ReportSize As Integer = 64
    Private Const DeviceHandle As Integer = 1

    ' Mono has no user32: its Windows Forms posts through the internal XplatUI.PostMessage.
    Private ReadOnly MsgType As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Msg")
    Private ReadOnly PostMessage As MethodInfo = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage",
        BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing,
        New Type() {GetType(IntPtr), MsgType, GetType(IntPtr), GetType(IntPtr)}, Nothing)

    Private ReadOnly Lock As New Object
    Private HostWindow As IntPtr
    Private Watcher As Thread
    Private Stopping As ManualResetEvent
    Private Plugged As Boolean
    Private ReadNotify As Boolean
    Private DeviceVendorID As Integer
    Private DeviceProductID As Integer
    Private LinesTaken As Integer
    Private PendingReport As Byte()

    Public Function hidConnect(ByVal pHostWin As IntPtr) As Boolean
        HostWindow = pHostWin
        Plugged = False
        ReadNotify = False
        DeviceVendorID = 0
        DeviceProductID = 0
        PendingReport = Nothing
        Stopping = New ManualResetEvent(False)
        Watcher = New Thread(AddressOf Watch)
        Watcher.IsBackground = True
        Watcher.Start()
        Return True
    End Function

    Public Function hidDisconnect() As Boolean
        Stopping.Set()
        Watcher.Join()
        Return True
    End Function

    Public Function hidGetHandle(ByVal pVendorID As Integer, ByVal pProductID As Integer) As Integer
        If Plugged AndAlso pVendorID = DeviceVendorID AndAlso pProductID = DeviceProductID Then Return DeviceHandle
        Return 0
    End Function

    Public Function hidGetVendorID(ByVal pHandle As Integer) As Integer
        If pHandle = DeviceHandle Then Return DeviceVendorID
        Return 0
    End Function

    Public Function hidGetProductID(ByVal pHandle As Integer) As Integer
        If pHandle = DeviceHandle Then Return DeviceProductID
        Return 0
    End Function

    Public Sub hidSetReadNotify(ByVal pHandle As Integer, ByVal pValue As Boolean)
        SyncLock Lock
            If pHandle = DeviceHandle AndAlso Plugged Then ReadNotify = pValue
        End SyncLock
    End Sub

    Public Function hidRead(ByVal pHandle As Integer, ByRef pData As Byte) As Boolean
        SyncLock Lock
            If pHandle <> DeviceHandle OrElse PendingReport Is Nothing Then Return False
            CopyMemory(pData, PendingReport(0), New IntPtr(ReportSize))
            PendingReport = Nothing
        End SyncLock
        Return True
    End Function

    Public Function hidWriteEx(ByVal pVendorID As Integer, ByVal pProductID As Integer, ByRef pData As Byte) As Boolean
        If hidGetHandle(pVendorID, pProductID) = 0 Then Return False
        Dim report(ReportSize - 1) As Byte
        CopyMemory(report(0), pData, New IntPtr(ReportSize))
        File.AppendAllText(Environment.GetEnvironmentVariable("MCHID_DEVICE") & ".out", BitConverter.ToString(report).Replace("-", " ") & vbLf)
        Return True
    End Function

    ' Looks at the device file every 10 ms until hidDisconnect.
    Private Sub Watch()
        Dim deviceFile As String = Environment.GetEnvironmentVariable("MCHID_DEVICE")
        Do
            If deviceFile IsNot Nothing Then
                Try
                    Look(If(File.Exists(deviceFile), ReadLines(deviceFile), Nothing))
                Catch ex As IOException
                    ' The file is being written: the next look reads it.
                End Try
            End If
        Loop Until Stopping.WaitOne(10)
    End Sub

    ' Shares the file, so that it can be appended to or removed meanwhile. Blank lines are skipped.
    Private Function ReadLines(ByVal deviceFile As String) As String()
        Using reader As New StreamReader(New FileStream(deviceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
            Return reader.ReadToEnd().Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Private Sub Look(ByVal lines() As String)
        SyncLock Lock
            If lines IsNot Nothing AndAlso lines.Length > 0 AndAlso Not Plugged Then
                Dim ids() As String = lines(0).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                DeviceVendorID = Convert.ToInt32(ids(0), 16)
                DeviceProductID = Convert.ToInt32(ids(1), 16)
                Plugged = True
                LinesTaken = 1
                PendingReport = Nothing
                Post(NOTIFY_PLUGGED, DeviceHandle)
                Post(NOTIFY_CHANGED, 0)
            ElseIf lines Is Nothing AndAlso Plugged Then
                Plugged = False
                ReadNotify = False
                Post(NOTIFY_UNPLUGGED, DeviceHandle)
                Post(NOTIFY_CHANGED, 0)
            End If
            If Plugged AndAlso ReadNotify AndAlso PendingReport Is Nothing AndAlso LinesTaken < lines.Length Then
                PendingReport = New Byte(ReportSize - 1) {}
                Dim bytes() As String = lines(LinesTaken).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To Math.Min(bytes.Length, ReportSize) - 1
                    PendingReport(i) = Convert.ToByte(bytes(i), 16)
                Next
                LinesTaken += 1
                Post(NOTIFY_READ, DeviceHandle)
            End If
        End SyncLock
    End Sub

    Private Sub Post(ByVal pEvent As Integer, ByVal pHandle As Integer)
        PostMessage.Invoke(Nothing, New Object() {HostWindow, [Enum].ToObject(MsgType, WM_HID_EVENT), New IntPtr(pEvent), New IntPtr(pHandle)})
    End Sub

End Module
