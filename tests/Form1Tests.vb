''' <summary>
''' Drives Form1 as a user does, against the OPC Automation stand-in. Run with HOME set to an empty
''' folder, so that the settings file under it is the tests' own. Each test names its own items,
''' since every connection shares one device memory.
''' </summary>
Public Class Form1Tests
    Private Const COL_ITEM As Integer = 0
    Private Const COL_VALUE As Integer = 1
    Private Const COL_TIME As Integer = 2
    Private Const COL_QUALITY As Integer = 3

#Region "Helpers"
    ' The rows' text boxes follow the designer's fifteen controls, four to a row.
    Private Shared Function Box(ByVal f As Form1, ByVal Row As Integer, ByVal Col As Integer) As TextBox
        Return CType(f.Controls(15 + 4 * Row + Col), TextBox)
    End Function

    Private Shared Function SettingsFiles() As String()
        Return Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "DAAutoDotNET.ini", SearchOption.AllDirectories)
    End Function

    ' Opens the form as a new user would, with no settings file.
    Private Shared Function Open() As Form1
        For Each Path As String In SettingsFiles()
            File.Delete(Path)
        Next
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ' Names the items Device.D1 to Device.D8.
    Private Shared Sub NameItems(ByVal f As Form1, ByVal Device As String)
        For i As Integer = 0 To 7
            Box(f, i, COL_ITEM).Text = Device & ".D" & (i + 1)
        Next
    End Sub

    ' Pumps the form's messages until the condition holds, for ten seconds at most. Events reach
    ' the last row last, so waiting on it lets a copy finish before the next step.
    Private Shared Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim Limit As Date = Date.Now.AddSeconds(10)
        While Not Condition() And Date.Now < Limit
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return Condition()
    End Function

    ' Turns Advise on and waits for the first DataChange to reach the last row.
    Private Shared Sub Advise(ByVal f As Form1)
        f.btnAdvise.PerformClick()
        Box(f, 7, COL_TIME).Text = ""
        Assert.True(WaitFor(Function() Box(f, 7, COL_TIME).Text <> ""))
    End Sub

    ' Writes a register through a connection of its own.
    Private Shared Sub WriteDevice(ByVal ItemID As String, ByVal Value As Object)
        Dim Server As New OPCServerClass
        Dim ServerHandles, Errors As Array
        Server.Connect("", "")
        Dim Group As OPCGroup = Server.OPCGroups.Add("Writer")
        Group.OPCItems.AddItems(1, New String() {"", ItemID}, New Integer() {0, 1}, ServerHandles, Errors)
        Group.SyncWrite(1, ServerHandles, New Object() {Nothing, Value}, Errors)
        Server.Disconnect()
    End Sub
#End Region

    <Fact>
    Public Sub StartShowsDefaults()
        Dim f As Form1 = Open()
        Assert.Equal(New Form1().txtSvrName.Text, f.txtSvrName.Text)
        Assert.Equal("1000", f.txtUpdateRate.Text)
        For i As Integer = 0 To 7
            Assert.Equal("Device1.D" & (i + 1), Box(f, i, COL_ITEM).Text)
        Next
        f.Close()
    End Sub

    <Fact>
    Public Sub LoadFillsBoxesFromSettings()
        Open().Close()
        File.WriteAllLines(SettingsFiles()(0), {"Load.Server", "250", "Load.D1", "Load.D2"})
        Dim f As New Form1
        f.Show()
        Assert.Equal("Load.Server", f.txtSvrName.Text)
        Assert.Equal("250", f.txtUpdateRate.Text)
        Assert.Equal("Load.D1", Box(f, 0, COL_ITEM).Text)
        Assert.Equal("Load.D2", Box(f, 1, COL_ITEM).Text)
        For i As Integer = 2 To 7
            Assert.Equal("", Box(f, i, COL_ITEM).Text)
        Next
        f.Close()
    End Sub

    <Fact>
    Public Sub CloseWhileConnectedDisconnectsAndSaves()
        Dim f As Form1 = Open()
        f.txtSvrName.Text = "Save.Server"
        f.txtUpdateRate.Text = "500"
        NameItems(f, "Save")
        f.btnConnect.PerformClick()
        f.Close()
        Assert.Equal("Connect", f.btnConnect.Text)
        Assert.Equal({"Save.Server", "500", "Save.D1", "Save.D2", "Save.D3", "Save.D4", "Save.D5", "Save.D6", "Save.D7", "Save.D8"}, File.ReadAllLines(SettingsFiles()(0)))
    End Sub

    <Fact>
    Public Sub ConnectReadsAndDisconnectSetsControlsBack()
        Dim f As Form1 = Open()
        NameItems(f, "Connect")
        f.btnConnect.PerformClick()
        Assert.Equal("0", Box(f, 0, COL_VALUE).Text)
        Assert.Equal("192", Box(f, 7, COL_QUALITY).Text)
        Assert.False(Box(f, 0, COL_ITEM).Enabled Or f.txtSvrName.Enabled)
        Assert.True(f.btnRead.Enabled And f.btnWrite.Enabled And f.btnAdvise.Enabled)
        f.btnConnect.PerformClick()
        Assert.True(Box(f, 0, COL_ITEM).Enabled And f.txtSvrName.Enabled)
        Assert.False(f.btnRead.Enabled Or f.btnWrite.Enabled Or f.btnAdvise.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub WriteStoresNumbersAndKeepsOldValuesForText()
        Dim f As Form1 = Open()
        NameItems(f, "Write")
        Box(f, 7, COL_ITEM).Text = "Write.D100[4]"
        f.btnConnect.PerformClick()
        Box(f, 0, COL_VALUE).Text = "12"
        Box(f, 1, COL_VALUE).Text = "abc"
        Box(f, 7, COL_VALUE).Text = "1,2,x"
        f.btnWrite.PerformClick()
        For i As Integer = 0 To 7
            Box(f, i, COL_VALUE).Text = ""
        Next
        f.btnRead.PerformClick()
        Assert.Equal("12", Box(f, 0, COL_VALUE).Text)
        Assert.Equal("0", Box(f, 1, COL_VALUE).Text)
        Assert.Equal("1,2,0,0,", Box(f, 7, COL_VALUE).Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub AdviseShowsDeviceChangesAndUnadviseSetsButtonsBack()
        Dim f As Form1 = Open()
        NameItems(f, "Advise")
        f.btnConnect.PerformClick()
        Dim ReadTime As String = Box(f, 7, COL_TIME).Text
        Advise(f)
        ' DataChange shows the same local time as Read for an unchanged item.
        Assert.Equal(ReadTime, Box(f, 7, COL_TIME).Text)
        Box(f, 7, COL_TIME).Text = ""
        WriteDevice("Advise.D8", 9)
        Assert.True(WaitFor(Function() Box(f, 7, COL_VALUE).Text = "9" And Box(f, 7, COL_TIME).Text <> ""))
        f.btnAdvise.PerformClick()
        Assert.Equal("Advise", f.btnAdvise.Text)
        Assert.False(f.btnAsyncRead.Enabled Or f.btnAsyncWrite.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub AsyncReadRefillsValuesFromDevice()
        Dim f As Form1 = Open()
        ' The rate keeps DataChange from reporting the write below.
        f.txtUpdateRate.Text = "60000"
        NameItems(f, "AsyncRead")
        f.btnConnect.PerformClick()
        Advise(f)
        WriteDevice("AsyncRead.D1", 5)
        Box(f, 7, COL_TIME).Text = ""
        f.btnAsyncRead.PerformClick()
        Assert.True(WaitFor(Function() Box(f, 7, COL_TIME).Text <> ""))
        Assert.Equal("5", Box(f, 0, COL_VALUE).Text)
        f.btnAdvise.PerformClick()
        f.Close()
    End Sub

    <Fact>
    Public Sub AsyncWriteStoresTypedValue()
        Dim f As Form1 = Open()
        f.txtUpdateRate.Text = "60000"
        NameItems(f, "AsyncWrite")
        f.btnConnect.PerformClick()
        Advise(f)
        Box(f, 0, COL_VALUE).Text = "7"
        f.btnAsyncWrite.PerformClick()
        Box(f, 0, COL_VALUE).Text = ""
        f.btnRead.PerformClick()
        Assert.Equal("7", Box(f, 0, COL_VALUE).Text)
        f.btnAdvise.PerformClick()
        f.Close()
    End Sub
End Class
