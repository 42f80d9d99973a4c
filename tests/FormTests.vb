Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' The jobs of frmUSB as the program joins them: the form shown, Load hooking it to the stand-in
' for mcHID.dll, and the module played by a device file that the test writes. One class, so that
' the forms come one at a time; each test works in a folder of its own.
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Saved before the constructor moves into the test folder, so Dispose can restore it.
    ''' </summary>
    Private ReadOnly StartFolder As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A random folder per instance; xUnit builds a new instance for each test, so device files and
    ''' recordings never meet.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Device As String = Path.Combine(Folder, "device.txt")
    Private ReadOnly Form As New frmUSB()

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        ' Must be set before Show: Load starts the watcher thread, which reads this variable once
        ' when it begins.
        Environment.SetEnvironmentVariable("MCHID_DEVICE", Device)
        ' Under Mono the handle must exist before Show, whose Load hooks a NativeWindow to it.
        Dim handle As IntPtr = Form.Handle
        ' Show raises Load, which calls ConnectToHID and starts watching the device file.
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Close stops any recording and joins the watcher thread, so nothing still reads the
        ' folder when it is deleted.
        Form.Close()
        Environment.CurrentDirectory = StartFolder
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub TheModuleIsFoundByItsVendorAndProductID()
        Shows("TextBoxInfo", "zarizeni neni pripojeno")
        Assert.False(Find("StartButton").Enabled)
        Assert.False(Find("StopButton").Enabled)

        ' Product 0040 is not 003F, so OnPlugged ignores it.
        Plug("04D8 0040")
        Pump(300)
        Assert.Equal("zarizeni neni pripojeno", Find("TextBoxInfo").Text)
        Assert.False(Find("ConnectButton").Enabled)
        ' The file must go before the next Plug, whose File.Move fails if the target exists; the
        ' pause lets the watcher see it unplugged.
        File.Delete(Device)
        Pump(300)

        Plug("04D8 003F")
        Shows("TextBoxInfo", "PC modul pripojen")
        Assert.True(Find("ConnectButton").Enabled)
    End Sub

    <Fact>
    Public Sub ReportsShowTheAxes()
        Plug("04D8 003F")
        ' X is 10 00 = 16, Y is FE FF = -2, Z is 00 01 = 256; Z is set last, so waiting on it
        ' means X and Y are already shown.
        Send("00 00 00 10 00 FE FF 00 01")
        Shows("ZaxisBox", "256")
        Assert.Equal("16", Find("XaxisBox").Text)
        Assert.Equal("-2", Find("YaxisBox").Text)
        ' Byte 1 is 00, not B1, so neither the text nor StartButton changes.
        Assert.Equal("PC modul pripojen", Find("TextBoxInfo").Text)
        Assert.False(Find("StartButton").Enabled)

        ' Missing bytes read as zero, so X is 05 00 = 5.
        Send("00 B1 00 05")
        Shows("TextBoxInfo", "Slow read")
        Assert.Equal("5", Find("XaxisBox").Text)
        Assert.True(Find("StartButton").Enabled)
    End Sub

    <Fact>
    Public Sub ConnectInitialisesTheModule()
        Plug("04D8 003F")
        ' Waiting for X makes sure OnRead has stored this FF report before the click tests it.
        Send("00 FF 00 01")
        Shows("XaxisBox", "1")
        Click("ConnectButton")
        Assert.Equal("inicializace se nezdarila", Find("TextBoxInfo").Text)
        Assert.True(Find("ConnectButton").Enabled)

        Send("00 B1 00 02")
        Shows("XaxisBox", "2")
        Click("ConnectButton")
        Assert.False(Find("ConnectButton").Enabled)
        Assert.True(Find("StartButton").Enabled)
        ' Each click writes 0A at index 1, whether or not it succeeds.
        Assert.Equal({Command("0A"), Command("0A")}, Written())
    End Sub

    <Fact>
    Public Sub StartAndStopRecordTheReports()
        Plug("04D8 003F")
        ' The B1 report enables StartButton before it is clicked.
        Send("00 B1")
        Shows("TextBoxInfo", "Slow read")
        Click("StartButton")
        Assert.True(Find("StopButton").Enabled)
        ' Waits for a timer tick so the rows carry an elapsed time, not an empty one.
        Wait(Function() Find("TimeBox").Text <> "")
        ' Z is 00 80 = -32768; each report becomes one row, numbered from 1.
        Send("00 00 00 10 00 FE FF 00 80")
        Send("00 00 00 11 00 FE FF 00 80")
        Shows("XaxisBox", "17")
        ' Stop closes the writer, which puts the buffered rows in the file.
        Click("StopButton")

        Assert.Equal({Command("14"), Command("0A")}, Written())
        Dim data As String = Assert.Single(Directory.GetFiles(Folder, "Data_*.txt"))
        Dim started As DateTime = DateTime.ParseExact(Path.GetFileName(data), "'Data_'yyyyMMdd_HHmmss'.txt'", Nothing)
        Assert.InRange(DateTime.Now - started, TimeSpan.Zero, TimeSpan.FromMinutes(1))
        Dim rows() As String = File.ReadAllLines(data)
        Assert.Equal(2, rows.Length)
        ' TimeSpan.ToString gives hh:mm:ss with a fraction only when there is one.
        Assert.Matches("^\d\d:\d\d:\d\d(\.\d+)?;1;16;-2;-32768$", rows(0))
        Assert.Matches("^\d\d:\d\d:\d\d(\.\d+)?;2;17;-2;-32768$", rows(1))
        Assert.True(TimeSpan.Parse(Find("TimeBox").Text) > TimeSpan.Zero)
        Assert.True(Find("StartButton").Enabled)
        Assert.False(Find("StopButton").Enabled)

        ' Closing the window while recording keeps the rows.
        Click("StartButton")
        ' The new recording restarts the row count; Y and Z bytes are missing, so both are 0, and
        ' timeStamp still holds the last tick.
        Send("00 00 00 12")
        Shows("XaxisBox", "18")
        Form.Close()
        ' The yyyyMMdd_HHmmss names sort by time, so Max is the latest file.
        Dim last As String = Directory.GetFiles(Folder, "Data_*.txt").Max()
        Assert.Matches("^\d\d:\d\d:\d\d(\.\d+)?;1;18;0;0$", Assert.Single(File.ReadAllLines(last)))
    End Sub

    <Fact>
    Public Sub UnpluggingDisablesTheCommandsAndClearsTheAxes()
        Plug("04D8 003F")
        Send("00 B1 00 05")
        Shows("XaxisBox", "5")
        Click("StartButton")
        Send("00 00 00 06")
        Shows("XaxisBox", "6")
        ' Unplugging while FastMode is set runs StopButton_Click, which closes the file.
        File.Delete(Device)
        Shows("TextBoxInfo", "zarizeni neni k dispozici")
        Assert.False(Find("ConnectButton").Enabled)
        Assert.False(Find("StartButton").Enabled)
        Assert.False(Find("StopButton").Enabled)
        Assert.Equal({"?", "?", "?"}, {Find("XaxisBox").Text, Find("YaxisBox").Text, Find("ZaxisBox").Text})
        ' The recording ends with the module: its row is in the file.
        Assert.Matches(";1;6;0;0$", Assert.Single(File.ReadAllLines(Assert.Single(Directory.GetFiles(Folder, "Data_*.txt")))))
    End Sub

    ' The device file appears whole, as a module plugs in.
    Private Sub Plug(ByVal ids As String)
        ' Written beside it and moved in, so the watcher never reads a half-written ID line.
        File.WriteAllText(Device & ".new", ids & vbLf)
        File.Move(Device & ".new", Device)
    End Sub

    Private Sub Send(ByVal report As String)
        ' Appended lines are taken as reports one at a time, in order.
        File.AppendAllText(Device, report & vbLf)
    End Sub

    ' What the module got: a line of 64 hex bytes a write.
    Private Function Written() As String()
        Return File.ReadAllLines(Device & ".out")
    End Function

    Private Shared Function Command(ByVal code As String) As String
        ' 00, the code and 62 zeros make the 64 bytes of one report.
        Return "00 " & code & String.Concat(Enumerable.Repeat(" 00", 62))
    End Function

    Private Function Find(ByVal name As String) As Control
        ' Only the form's own controls are searched, not those nested in containers.
        For Each control As Control In Form.Controls
            If control.Name = name Then Return control
        Next
        Throw New ArgumentException(name)
    End Function

    Private Sub Click(ByVal name As String)
        DirectCast(Find(name), Button).PerformClick()
    End Sub

    Private Sub Shows(ByVal name As String, ByVal text As String)
        Wait(Function() Find(name).Text = text)
        ' Wait gives up silently, so this assertion reports the timeout.
        Assert.Equal(text, Find(name).Text)
    End Sub

    ' Runs the form's messages until the condition holds, for five seconds at most.
    Private Sub Wait(ByVal condition As Func(Of Boolean))
        Dim giveUp As DateTime = DateTime.Now.AddSeconds(5)
        Do Until condition() OrElse DateTime.Now > giveUp
            ' Runs the posted WM_HID_EVENT messages; the test runs on the form's thread, so
            ' without this no notification arrives.
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
    End Sub

    Private Sub Pump(ByVal milliseconds As Integer)
        Dim giveUp As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        Wait(Function() DateTime.Now > giveUp)
    End Sub

End Class
