' Drives a USB HID device found by vendor and product ID. Plug, unplug and change callbacks update
' the button states and the read notification. Each received report is decoded into three signed
' 16-bit axis values and shown on the form. While FastMode is on, each decoded report is also
' appended as a semicolon-separated row to a text file named with a timestamp. Commands go out
' through BufferOut with the command byte at index 1. Start must run before any row is written,
' because it opens the shared writer in GlobalVariables, resets the counter and start time, and
' starts the timer that refreshes the row timestamp.
Imports System.Math

Public Class frmUSB

#Region "Constant Declarations"

    'Change these values to match your device.

    Const VendorID As Integer = &H4D8     'Set to your device's Vendor ID value
    Const ProductID As Integer = &H3F     'Set to your device's Product ID value

#End Region
#Region "Variable Declarations"

    ''' <summary>
    ''' Shared flag that is set only between Start and Stop. DataZpracuj writes a log row only while
    ''' it is set, and closing or unplugging checks it to know whether logging must be ended first.
    ''' </summary>
    Public Shared FastMode As Boolean = False

    ''' <summary>
    ''' These are upper bounds, not lengths, so each buffer holds 64 bytes, indices 0 to 63.
    ''' </summary>
    Const BufferInSize As Integer = 63
    Const BufferOutSize As Integer = 63

    Dim BufferIn(BufferInSize) As Byte
    Dim BufferOut(BufferOutSize) As Byte

    Private prom() As Byte = {1, 2, 3}
    Private prj(2) As Byte
    ''' <summary>
    ''' OnRead assigns BufferIn to this field, so after the first read both names refer to the same
    ''' array.
    ''' </summary>
    Dim AccData(64) As Byte

#End Region

#Region "Form Procedures"

    Private Sub frmUSB_Load( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Load

        'Call the sub that attempts to find the device.
        'Pass a reference to this form so messages can be sent.
        ConnectToHID(Me)
        StartButton.Enabled = False
        StopButton.Enabled = False
        TextBoxInfo.Text = "zarizeni neni pripojeno"

        CleanOutBuffer()
    End Sub

    Private Sub frmUSB_FormClosed(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed

        ' Ending logging before disconnecting sends the stop command while the device is still
        ' reachable and closes the log file.
        If FastMode Then StopButton_Click(StopButton, EventArgs.Empty)
        DisconnectFromHID()

    End Sub


    Public Sub OnPlugged(ByVal pHandle As Integer)

        ' Plug events from HID devices with other IDs are ignored.
        If (hidGetVendorID(pHandle) = VendorID And hidGetProductID(pHandle) = ProductID) Then
            TextBoxInfo.Text = "PC modul pripojen"
            ConnectButton.Enabled = True
            StartButton.Enabled = False
            StopButton.Enabled = False
        End If
    End Sub

    Public Sub OnUnplugged(ByVal pHandle As Integer)

        If (hidGetVendorID(pHandle) = VendorID And hidGetProductID(pHandle) = ProductID) Then
            ' Read notification is switched off before the display is reset, so no further reports
            ' are handled for the removed device.
            hidSetReadNotify(hidGetHandle(VendorID, ProductID), False)
            If FastMode Then StopButton_Click(StopButton, EventArgs.Empty)
            TextBoxInfo.Text = "zarizeni neni k dispozici"
            ConnectButton.Enabled = False
            StartButton.Enabled = False
            StopButton.Enabled = False
            XaxisBox.Text = "?"
            YaxisBox.Text = "?"
            ZaxisBox.Text = "?"

        End If
    End Sub

    Public Sub OnChanged()
        hidSetReadNotify(hidGetHandle(VendorID, ProductID), True)
    End Sub

    Public Sub OnRead(ByVal pHandle As Integer)

        If hidRead(pHandle, BufferIn(0)) Then

            ' Array assignment shares the reference rather than copying the bytes, so DataZpracuj
            ' decodes exactly the report just read.
            AccData = BufferIn
            DataZpracuj()
        End If

    End Sub

    Public Sub WriteOut()

        hidWriteEx(VendorID, ProductID, BufferOut(0))

    End Sub

#End Region

#Region "Command Procedures"

    Private Sub ConnectButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ConnectButton.Click

        BufferOut(1) = &HA
        WriteOut()
        ' The reply is taken from BufferIn as last filled by OnRead. 0xFF means initialization
        ' failed, and 0xB1 enables Start.
        If BufferIn(1) = &HFF Then
            TextBoxInfo.Text = "inicializace se nezdarila"
        ElseIf BufferIn(1) = &HB1 Then
            ConnectButton.Enabled = False
            StartButton.Enabled = True
        End If


    End Sub

#End Region

    Private Sub DataZpracuj()

        Dim DataFromAcc(1) As Byte
        DataFromAcc(0) = &H0
        DataFromAcc(1) = &H0
        Dim Xaxis, Yaxis, Zaxis As Integer

        ' A 0xB1 status byte re-enables Start, and the axis values are still decoded from the same
        ' report.
        If AccData(1) = &HB1 Then
            TextBoxInfo.Text = "Slow read"
            StartButton.Enabled = True
        End If

        ' Each axis takes two bytes, low byte first: X from bytes 3 and 4, Y from 5 and 6, Z from
        ' 7 and 8.
        DataFromAcc(0) = AccData(3)
        DataFromAcc(1) = AccData(4)

        Xaxis = GlobalVariables.getInt(DataFromAcc(0), DataFromAcc(1))
        XaxisBox.Text = Xaxis

        DataFromAcc(0) = AccData(5)
        DataFromAcc(1) = AccData(6)

        Yaxis = GlobalVariables.getInt(DataFromAcc(0), DataFromAcc(1))
        YaxisBox.Text = Yaxis

        DataFromAcc(0) = AccData(7)
        DataFromAcc(1) = AccData(8)

        Zaxis = GlobalVariables.getInt(DataFromAcc(0), DataFromAcc(1))
        ZaxisBox.Text = Zaxis


        If FastMode = True Then
            ' The counter is incremented before writing, so the first row after Start has index 1.
            ' Rows that arrive between two timer ticks share one timestamp, and the index keeps
            ' them apart.
            GlobalVariables.indexCnt += 1
            GlobalVariables.objWriter.WriteLine(GlobalVariables.timeStamp & ";" & GlobalVariables.indexCnt.ToString & ";" & Xaxis.ToString & ";" & Yaxis.ToString & ";" & Zaxis.ToString)


        End If

    End Sub

    Private Sub StartButton_Click(sender As Object, e As EventArgs) Handles StartButton.Click
        StartButton.Enabled = False
        StopButton.Enabled = True
        FastMode = True


        Dim myfile As String
        ' The path is relative, so the file lands in the current working directory.
        myfile = "Data_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".txt"
        GlobalVariables.objWriter = New System.IO.StreamWriter(myfile)

        GlobalVariables.indexCnt = 0
        GlobalVariables.startTime = Now
        BufferOut(1) = &H14
        ' The 0x14 command is sent only after the writer is open and the counter is reset, so the
        ' first fast reports already have a file to go to.
        WriteOut()

        StopkyTimer.Start()
    End Sub

    Private Sub StopButton_Click(sender As Object, e As EventArgs) Handles StopButton.Click
        StartButton.Enabled = True
        StopButton.Enabled = False
        FastMode = False

        BufferOut(1) = &HA
        WriteOut()
        StopkyTimer.Stop()

        ' The writer is closed after the stop command and after the timer stops. The next Start
        ' opens a new one.
        GlobalVariables.objWriter.Close()

    End Sub

    Private Sub StopkyTimer_Tick(sender As Object, e As EventArgs) Handles StopkyTimer.Tick
        ' Time since Start, for example 1.5 s formats as 00:00:01.5000000. Each row is stamped
        ' with this string until the next tick.
        Dim TimeAfterStart As TimeSpan = Now.Subtract(GlobalVariables.startTime)
        TimeBox.Text = TimeAfterStart.ToString
        GlobalVariables.timeStamp = TimeAfterStart.ToString
    End Sub

    Private Sub CleanOutBuffer()
        Dim i As Byte = 0
        While i <= BufferOutSize
            BufferOut(i) = &H0
            i = i + 1
        End While


    End Sub
End Class


''' <summary>
''' Shared logging state: the writer opened by Start and closed by Stop, the row counter, the start
''' time and the latest elapsed-time string.
''' </summary>
Public Class GlobalVariables
    Public Shared objWriter As System.IO.StreamWriter
    Public Shared indexCnt As UInt64
    Public Shared startTime As DateTime
    Public Shared timeStamp As String

    ''' <summary>
    ''' Joins two bytes, ch1 low and ch2 high. If bit 7 of ch2 is set, the result is the raw 16-bit
    ''' value minus 65536. For example, 0xFE,0xFF gives 65534 - 65536 = -2, and 0x00,0x80 gives
    ''' -32768.
    ''' </summary>
    Public Shared Function getInt(ch1 As Byte, ch2 As Byte) As Integer
        Dim DataFromAcc(0) As Int32
        Dim minusOne(0) As Int32
        ' Only the low two bytes are set, so minusOne(0) is 0xFFFF = 65535, not -1.
        System.Buffer.SetByte(minusOne, 0, &HFF)
        System.Buffer.SetByte(minusOne, 1, &HFF)


        Dim Negative As Boolean = ExamineBit(ch2, 7)


        ' On a little-endian platform this gives the unsigned value ch1 + 256 * ch2, in the range
        ' 0 to 65535.
        System.Buffer.SetByte(DataFromAcc, 0, ch1)
        System.Buffer.SetByte(DataFromAcc, 1, ch2)

        If Negative Then
            ' 65535 - raw + 1, then negated, yields raw - 65536. For example, 0x38,0xFF is raw
            ' 65336, which gives 200 and then -200.
            DataFromAcc(0) = minusOne(0) - DataFromAcc(0) + 1
            DataFromAcc(0) = 0 - DataFromAcc(0)
        End If

        Return DataFromAcc(0)
    End Function

    Public Shared Function ExamineBit(ByVal myByte As Byte, ByVal Bit As Byte) As Boolean

        ExamineBit = False

        Dim Bitmask As Byte

        'Bit shifting
        Bitmask = 2 ^ Bit

        'Comparison
        ExamineBit = (myByte And Bitmask) > 0

    End Function
End Class
