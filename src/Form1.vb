' A Windows Forms client that talks to an OPC Data Access server through the OPC Automation
' wrapper. At load it builds eight rows of text boxes and restores the server name, update rate
' and item names from an ini file; at close it writes them back. Connect creates a server object,
' one group and its items, and keeps the client handles (1..8) and the returned server handles in
' 1-based arrays; Disconnect releases them again. Synchronous reads, data-change events and
' async-read completions fill the shared oVal/dTime/wQuality arrays, and Copy or the thread
' setters then push those arrays to the text boxes. Writes run the other way, parsing the text
' boxes into oVal before SyncWrite or AsyncWrite; these buttons are enabled only after Connect.
Imports OPCAutomation
Imports System.Threading
Imports System.IO

Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Chooses Copy's direction: DISP_TO_MEM parses the text boxes into the item arrays, and
    ''' MEM_TO_DISP formats the arrays into the text boxes.
    ''' </summary>
    Public Enum COPY_DIR
        DISP_TO_MEM = 0
        MEM_TO_DISP
    End Enum
    ''' <summary>
    ''' Holds only the most recently started copy thread, because each DataChange or
    ''' AsyncReadComplete overwrites it.
    ''' </summary>
    Private threadCopy As Thread = Nothing

#Region "コントロール定数"
    ''' <summary>
    ''' The per-item arrays declared with (ITEMMAX) have nine slots, 0..8, and use slots 1..8 to
    ''' match OPC's 1-based arrays. The text box arrays declared with (ITEMMAX - 1) have eight
    ''' slots, 0..7, so item i is shown in text box i-1.
    ''' </summary>
    Private Const ITEMMAX As Integer = 8
    Private Const STR_OPC_INI As String = "DAAutoDotNET.ini"
    Private Const VAL_CTRL_SPACE As Integer = 8
    ''' <summary>
    ''' The rows start 192 pixels down, leaving that space above them for the form's other controls.
    ''' </summary>
    Private Const VAL_CTRL_TOP As Integer = 16 * 12
    Private Const VAL_CTRL_LEFT As Integer = 16
    Private Const VAL_ITEMNAME_HEIGHT As Integer = 24
    Private Const VAL_ITEMNAME_WIDTH As Integer = 16 * 5 + 8
    Private Const VAL_VALUE_HEIGHT As Integer = 24
    Private Const VAL_VALUE_WIDTH As Integer = 16 * 3
    Private Const VAL_TIME_HEIGHT As Integer = 24
    Private Const VAL_TIME_WIDTH As Integer = 16 * 8
    Private Const VAL_QUALITY_HEIGHT As Integer = 24
    Private Const VAL_QUALITY_WIDTH As Integer = 40
#End Region

    'OPC COM Object
    Private OPCMyItems As OPCItems
    Private WithEvents OPCMyServer As OPCServer
    Private WithEvents OPCMyGroups As OPCGroups
    Private WithEvents OPCMyGroup As OPCGroup
    Private OPCMyItem As OPCItem

    'Item setting value
    Private sItemName(ITEMMAX) As String
    ''' <summary>
    ''' Client handle i is the item's own slot number, so callbacks can index oVal/dTime/wQuality
    ''' directly with ClientHandles(i).
    ''' </summary>
    Private cH(ITEMMAX) As Integer
    ''' <summary>
    ''' These are server handles returned by AddItems, and every read and write passes them back to
    ''' identify the items.
    ''' </summary>
    Private sH(ITEMMAX) As Integer
    ''' <summary>
    ''' These slots are filled by reads and events and consumed by Copy and the thread setters.
    ''' </summary>
    Private oVal(ITEMMAX) As Object
    Private dTime(ITEMMAX) As Date
    Private wQuality(ITEMMAX) As Short
    ''' <summary>
    ''' Decides whether btnConnect_Click connects or disconnects, and whether Form1_Closed must
    ''' disconnect first.
    ''' </summary>
    Private bConnect As Boolean
    Private csSPFolder As String
    Private csIniPath As String
    Private txtItemName(ITEMMAX - 1) As TextBox
    Private txtValue(ITEMMAX - 1) As TextBox
    Private txtTime(ITEMMAX - 1) As TextBox
    Private txtQuality(ITEMMAX - 1) As TextBox

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#Region "Form Load"
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        '①コントロールの作成(タイトル)
        For i = 0 To ITEMMAX - 1
            '項目名
            txtItemName(i) = New TextBox()
            txtItemName(i).AutoSize = False
            ' Row i sits at 192 + (24 + 8) * i, so row 0 is at 192 and row 7 is at 416.
            txtItemName(i).Top = VAL_CTRL_TOP + (VAL_ITEMNAME_HEIGHT + VAL_CTRL_SPACE) * i
            txtItemName(i).Left = VAL_CTRL_LEFT
            txtItemName(i).Height = VAL_ITEMNAME_HEIGHT
            txtItemName(i).Width = VAL_ITEMNAME_WIDTH
            Me.Controls.Add(txtItemName(i))


            '値
            txtValue(i) = New TextBox()
            txtValue(i).AutoSize = False
            txtValue(i).Top = VAL_CTRL_TOP + (VAL_ITEMNAME_HEIGHT + VAL_CTRL_SPACE) * i
            ' Each column's left edge is the margin plus the widths of the earlier columns plus
            ' one 8-pixel gap per earlier column. This gives value 112, time 168 and quality 304.
            txtValue(i).Left = VAL_CTRL_LEFT + VAL_ITEMNAME_WIDTH + VAL_CTRL_SPACE
            txtValue(i).Height = VAL_VALUE_HEIGHT
            txtValue(i).Width = VAL_VALUE_WIDTH
            Me.Controls.Add(txtValue(i))

            '時刻
            txtTime(i) = New TextBox()
            txtTime(i).AutoSize = False
            txtTime(i).Top = VAL_CTRL_TOP + (VAL_ITEMNAME_HEIGHT + VAL_CTRL_SPACE) * i
            txtTime(i).Left = VAL_CTRL_LEFT + VAL_ITEMNAME_WIDTH + VAL_VALUE_WIDTH + VAL_CTRL_SPACE * 2
            txtTime(i).Height = VAL_TIME_HEIGHT
            txtTime(i).Width = VAL_TIME_WIDTH
            Me.Controls.Add(txtTime(i))

            '品質
            txtQuality(i) = New TextBox()
            txtQuality(i).AutoSize = False
            txtQuality(i).Top = VAL_CTRL_TOP + (VAL_ITEMNAME_HEIGHT + VAL_CTRL_SPACE) * i
            txtQuality(i).Left = VAL_CTRL_LEFT + VAL_ITEMNAME_WIDTH + VAL_VALUE_WIDTH + VAL_TIME_WIDTH + VAL_CTRL_SPACE * 3
            txtQuality(i).Height = VAL_QUALITY_HEIGHT
            txtQuality(i).Width = VAL_QUALITY_WIDTH
            Me.Controls.Add(txtQuality(i))

        Next

        Try

            ' The ini file lives in a fixed subfolder of the user's Documents folder.
            csSPFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            csSPFolder &= "\TAKEBISHI\DeviceXPlorer OPC Server\Sample\"
            csIniPath = csSPFolder & STR_OPC_INI

            ' Line order is server name, update rate, then one item name per line. Names beyond
            ' the eighth are ignored, and if there are fewer, the remaining boxes stay empty.
            If System.IO.File.Exists(csIniPath) Then
                FileOpen(1, csIniPath, OpenMode.Input)
                Input(1, txtSvrName.Text)
                Input(1, txtUpdateRate.Text)
                i = 0
                While Not EOF(1)
                    If i >= ITEMMAX Then
                        Exit While
                    End If
                    Input(1, txtItemName(i).Text)
                    i = i + 1
                End While
                FileClose(1)
            Else
                txtSvrName.Text = "Takebishi.Dxp.1"
                txtUpdateRate.Text = "1000"
                ' With no ini file, the names default to Device1.D1 through Device1.D8; for
                ' example, i = 1 gives "Device1.D1".
                For i = 1 To ITEMMAX
                    txtItemName(i - 1).Text = "Device1.D" & Format(i)
                Next
            End If
        Catch ex As Exception
            ' Releases file number 1 after a failed read so that Form1_Closed can open it again.
            FileClose(1)
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub Form1_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Dim i As Int16
        Dim s As FileStream
        ' Reuses the Disconnect branch of the button handler. The fields it validates are disabled
        ' while connected, so its checks still pass.
        If bConnect = True Then
            btnConnect_Click(btnConnect, New System.EventArgs)
        End If

        Try
            ' CreateDirectory makes any missing folders on the path, so the later FileOpen in
            ' output mode has a folder to write into.
            If System.IO.File.Exists(csIniPath) = False Then
                System.IO.Directory.CreateDirectory(csSPFolder)
                s = System.IO.File.Create(csIniPath)
                If Not (s Is Nothing) Then
                    s.Close()
                End If
            End If

            ' Output mode rewrites the file from the start, in the same line order that Form1_Load
            ' reads.
            FileOpen(1, csIniPath, OpenMode.Output)
            PrintLine(1, txtSvrName.Text)
            PrintLine(1, txtUpdateRate.Text)
            For i = 1 To ITEMMAX
                PrintLine(1, txtItemName(i - 1).Text)
            Next
            FileClose(1)
        Catch ex As Exception
            Trace.Write(ex.ToString)

        End Try
    End Sub

#End Region

#Region "Connect"
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Dim i As Integer
        Dim ErrArr As Array
        Dim HsvArr As Array

        If txtSvrName.Text = "" Then
            MsgBox("Server Name is not registed.")
            Exit Sub
        End If

        If Not IsNumeric(txtUpdateRate.Text) Then
            MsgBox("Update Rate is unsuitable.")
            Exit Sub
        End If

        ' The same button toggles between connecting and disconnecting, depending on bConnect.
        If bConnect = False Then
            '①OPCサーバの名前登録
            OPCMyServer = New OPCServerClass

            '②OPCサーバに接続
            Try
                OPCMyServer.Connect(txtSvrName.Text, "")
            Catch ex As Exception
                ' On failure the server object is dropped and bConnect stays False, so the next
                ' click starts from scratch.
                MsgBox("Connecting Server is failed : " & txtSvrName.Text)
                OPCMyServer = Nothing
                Exit Sub
            End Try

            '③OPCグループの生成
            OPCMyGroups = OPCMyServer.OPCGroups
            OPCMyGroup = OPCMyGroups.Add("Group1")

            '④OPCグループのプロパティ設定
            OPCMyGroup.UpdateRate = Val(txtUpdateRate.Text)
            ' The group starts inactive and unsubscribed, so no DataChange events arrive until
            ' Advise switches it on.
            OPCMyGroup.IsActive = False
            OPCMyGroup.IsSubscribed = OPCMyGroup.IsActive
            OPCMyItems = OPCMyGroup.OPCItems

            '⑤アイテムの追加
            For i = 1 To ITEMMAX
                ' Slot 0 of sItemName and cH is left unused, because AddItems reads its arrays
                ' from index 1.
                sItemName(i) = txtItemName(i - 1).Text
                cH(i) = i
            Next

            ' HsvArr and ErrArr come back by reference as 1-based arrays holding one server handle
            ' and one error code per item.
            OPCMyItems.AddItems(ITEMMAX, sItemName, cH, HsvArr, ErrArr)

            '⑥アイテムのサーバーハンドルを取得
            For i = 1 To ITEMMAX
                ' A failed item is reported but its sH slot is not assigned here.
                If ErrArr(i) = 0 Then
                    sH(i) = HsvArr(i)
                Else
                    MsgBox("Registing Items is failed : " & sItemName(i))
                End If
            Next

            bConnect = True
            txtSvrName.Enabled = False
            txtUpdateRate.Enabled = False
            btnConnect.Text = "Disconnect"
            btnAdvise.Enabled = True
            btnAdvise.Text = "Advise"
            btnRead.Enabled = True
            btnWrite.Enabled = True
            btnAsyncRead.Enabled = False
            btnAsyncWrite.Enabled = False

            For i = 1 To ITEMMAX
                txtItemName(i - 1).Enabled = False
            Next

            ' An immediate synchronous read fills the display with the items' current values.
            btnRead_Click(btnRead, New System.EventArgs)
        Else
            '①グループ停止
            OPCMyGroup.IsActive = False

            '②グループ削除
            OPCMyGroups.Remove(OPCMyGroup.ServerHandle)
            OPCMyItems = Nothing
            OPCMyItem = Nothing
            OPCMyGroups = Nothing
            OPCMyGroup = Nothing

            OPCMyServer.Disconnect()
            OPCMyServer = Nothing
            System.GC.Collect()

            bConnect = False
            txtSvrName.Enabled = True
            txtUpdateRate.Enabled = True
            btnConnect.Text = "Connect"
            btnAdvise.Enabled = False
            btnRead.Enabled = False
            btnWrite.Enabled = False
            btnAsyncRead.Enabled = False
            btnAsyncWrite.Enabled = False

            For i = 1 To ITEMMAX
                txtItemName(i - 1).Enabled = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' NumItems covers only the items that changed, and ClientHandles maps each one back to its
    ''' slot. The new thread's setters marshal the updates onto the UI thread when needed.
    ''' </summary>
    Private Sub OPCMyGroup_DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array) Handles OPCMyGroup.DataChange
        Dim i As Integer

        For i = 1 To NumItems
            oVal(ClientHandles(i)) = ItemValues(i)
            dTime(ClientHandles(i)) = TimeStamps(i)
            wQuality(ClientHandles(i)) = Qualities(i)
        Next

        '★コピー書き込みスレッド(UIスレッド)
        threadCopy = New Thread(AddressOf ThreadProcCopy)
        threadCopy.Start()

    End Sub

    ''' <summary>
    ''' Fills the slots in the same way as DataChange, without examining Errors, and then shows the
    ''' results through a new copy thread.
    ''' </summary>
    Private Sub OPCMyGroup_AsyncReadComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array, ByRef Errors As System.Array) Handles OPCMyGroup.AsyncReadComplete
        Dim i As Integer
        For i = 1 To NumItems
            oVal(ClientHandles(i)) = ItemValues(i)
            dTime(ClientHandles(i)) = TimeStamps(i)
            wQuality(ClientHandles(i)) = Qualities(i)
        Next

        '★コピー書き込みスレッド(UIスレッド)
        threadCopy = New Thread(AddressOf ThreadProcCopy)
        threadCopy.Start()
    End Sub

    ''' <summary>
    ''' Async write results are received here but not used.
    ''' </summary>
    Private Sub OPCMyGroup_AsyncWriteComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef Errors As System.Array) Handles OPCMyGroup.AsyncWriteComplete


    End Sub

    Private Sub OPCMyGroup_AsyncCancelComplete(ByVal CancelID As Integer) Handles OPCMyGroup.AsyncCancelComplete


    End Sub

#End Region

#Region "Read"
    ''' <summary>
    ''' Reads all eight server handles from the device rather than from the group cache. The 1-based
    ''' results go into slots 1..8, which are then shown.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        Dim Errorsvar As Array
        Dim Value As Array
        Dim i As Integer
        Dim TimesStamps As Array
        Dim Qualities As Array


        OPCMyGroup.SyncRead(OPCDataSource.OPCDevice, ITEMMAX, sH, Value, Errorsvar, Qualities, TimesStamps)

        For i = 1 To ITEMMAX
            oVal(i) = Value(i)
            dTime(i) = TimesStamps(i)
            wQuality(i) = Qualities(i)
        Next
        Copy(Form1.COPY_DIR.MEM_TO_DISP)
    End Sub
#End Region

#Region "Write"
    Private Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        Dim Errsvr As Array

        ' Parses the text boxes into oVal first, so SyncWrite sends the values the user edited.
        Copy(Form1.COPY_DIR.DISP_TO_MEM)

        OPCMyGroup.SyncWrite(ITEMMAX, sH, oVal, Errsvr)
    End Sub
#End Region

#Region "Advise"
    Private Sub btnAdvise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdvise.Click

        ' Active and subscribed are flipped together, so DataChange events flow only while the
        ' group is active.
        OPCMyGroup.IsActive = Not OPCMyGroup.IsActive
        OPCMyGroup.IsSubscribed = OPCMyGroup.IsActive

        If OPCMyGroup.IsActive Then
            btnAdvise.Text = "Unadvise"
            btnAsyncRead.Enabled = True
            btnAsyncWrite.Enabled = True
            ' Activating the group enables the async buttons and refreshes the display with a
            ' synchronous read.
            btnRead_Click(btnRead, New System.EventArgs)
        Else
            btnAdvise.Text = "Advise"
            btnAsyncRead.Enabled = False
            btnAsyncWrite.Enabled = False
        End If
    End Sub
#End Region

#Region "AsyncRead"
    Private Sub btnAsyncRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAsyncRead.Click
        ' Static keeps the counter between clicks, so async reads send 1001, 1002 and so on, while
        ' async writes start at 2001.
        Static lTransactionID As Integer = 1000
        Dim ErrsvrC As Array
        Dim CancelIDC As Integer

        lTransactionID += 1

        OPCMyGroup.AsyncRead(ITEMMAX, sH, ErrsvrC, lTransactionID, CancelIDC)
    End Sub
#End Region

#Region "AsyncWrite"
    Private Sub btnAsyncWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAsyncWrite.Click
        Static lTransactionID As Integer = 2000
        Dim ErrsvrC As Array
        Dim CancelIDC As Integer

        ' Takes the edited values from the text boxes, as the synchronous write does, before
        ' queuing the asynchronous write.
        Copy(Form1.COPY_DIR.DISP_TO_MEM)

        lTransactionID += 1
        OPCMyGroup.AsyncWrite(ITEMMAX, sH, oVal, ErrsvrC, lTransactionID, CancelIDC)
    End Sub

#End Region

#Region "Copy"
    Private Sub Copy(ByVal Direction As COPY_DIR)
        Dim i As Integer
        Dim j As Integer
        Dim tmp As String
        Dim sValues() As String
        Select Case Direction
            Case COPY_DIR.DISP_TO_MEM
                For i = 1 To ITEMMAX
                    ' For array items, the text is split on commas and element j takes field j
                    ' only when that field is numeric. For example, "1,2,x" over a four-element
                    ' array sets elements 0 and 1 and leaves elements 2 and 3 unchanged.
                    If IsArray(oVal(i)) Then
                        '展開値取得
                        Erase sValues
                        sValues = Split(txtValue(i - 1).Text, ",")
                        For j = 0 To UBound(oVal(i), 1)
                            If j > UBound(sValues, 1) Then
                                Exit For
                            End If
                            If IsNumeric(sValues(j)) Then
                                oVal(i)(j) = sValues(j)
                            End If
                        Next
                    Else
                        ' Non-numeric text leaves the previous scalar value in place.
                        If IsNumeric(txtValue(i - 1).Text) Then
                            oVal(i) = txtValue(i - 1).Text
                        End If
                    End If
                    If IsDate(txtTime(i - 1).Text) Then
                        dTime(i) = CDate(txtTime(i - 1).Text)
                        ' The typed time is read as local time and stored as UTC, which reverses
                        ' the ToLocalTime used for display.
                        dTime(i) = dTime(i).ToUniversalTime
                    End If
                    If IsNumeric(txtQuality(i - 1).Text) Then
                        wQuality(i) = CShort(txtQuality(i - 1).Text)
                    End If

                Next
            Case COPY_DIR.MEM_TO_DISP
                For i = 1 To ITEMMAX
                    '値取得
                    If Not IsNothing(oVal(i)) Then
                        If IsArray(oVal(i)) Then
                            ' An array is shown with each element followed by a comma, so {1,2}
                            ' becomes "1,2,". When that text is parsed back, the empty trailing
                            ' field is not numeric and is skipped.
                            tmp = ""
                            For j = 0 To UBound(oVal(i), 1)
                                tmp &= oVal(i)(j).ToString & ","
                            Next
                            txtValue(i - 1).Text = tmp
                        Else
                            txtValue(i - 1).Text = oVal(i).ToString
                        End If
                    End If
                    '時刻取得
                    If Not IsNothing(dTime(i)) Then
                        txtTime(i - 1).Text = dTime(i).ToLocalTime.ToString
                    End If
                    '品質取得
                    If Not IsNothing(wQuality(i)) Then
                        txtQuality(i - 1).Text = wQuality(i).ToString
                    End If
                Next
        End Select
    End Sub
#End Region

#Region "スレッド"
    ''' <summary>
    ''' Each delegate matches its setter's signature, so Invoke can call the setter again on the UI
    ''' thread with the same item index.
    ''' </summary>
    Public Delegate Sub SetValueCallback(ByVal i As Integer)
    Public Delegate Sub SetTimeCallback(ByVal i As Integer)
    Public Delegate Sub SetQualityCallback(ByVal i As Integer)
    ''' <summary>
    ''' For each item, value, quality and time are set by separate setters, and each setter marshals
    ''' on its own.
    ''' </summary>
    Private Sub ThreadProcCopy()
        For i As Integer = 1 To ITEMMAX
            SetValue(i)
            SetQuality(i)
            SetTime(i)
        Next
    End Sub

    Private Sub SetValue(ByVal i As Integer)
        ' Called off the UI thread, the setter re-enters itself through Me.Invoke, which waits
        ' until the UI thread has run the Else branch.
        If Me.txtValue(i - 1).InvokeRequired Then
            Dim d As New SetValueCallback(AddressOf SetValue)
            Me.Invoke(d, New Object() {i})
        Else
            Dim tmp As String
            Dim j As Integer

            '値取得
            If Not IsNothing(oVal(i)) Then
                ' Formats the value the same way as Copy's MEM_TO_DISP branch.
                If IsArray(oVal(i)) Then
                    tmp = ""
                    For j = 0 To UBound(oVal(i), 1)
                        tmp &= oVal(i)(j).ToString & ","
                    Next
                    txtValue(i - 1).Text = tmp
                Else
                    txtValue(i - 1).Text = oVal(i).ToString
                End If
            End If

        End If
    End Sub

    Private Sub SetTime(ByVal i As Integer)
        ' Same marshalling pattern as SetValue, showing the stored UTC time in local time.
        If Me.txtTime(i - 1).InvokeRequired Then
            Dim d As New SetTimeCallback(AddressOf SetTime)
            Me.Invoke(d, New Object() {i})
        Else
            '時刻取得
            If Not IsNothing(dTime(i)) Then
                txtTime(i - 1).Text = dTime(i).ToLocalTime.ToString
            End If
        End If
    End Sub

    Private Sub SetQuality(ByVal i As Integer)
        ' Same marshalling pattern as SetValue, showing the quality code as a number.
        If Me.txtQuality(i - 1).InvokeRequired Then
            Dim d As New SetQualityCallback(AddressOf SetQuality)
            Me.Invoke(d, New Object() {i})
        Else
            '品質取得
            If Not IsNothing(wQuality(i)) Then
                txtQuality(i - 1).Text = wQuality(i).ToString
            End If
        End If
    End Sub
#End Region

End Class
