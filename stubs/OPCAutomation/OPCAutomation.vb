''' <summary>
''' Stand-in for the OPC Automation wrapper and the OPC DA server behind it, where there is no COM:
''' one device memory of 16-bit registers per process, shared by every connection. It holds only
''' the members that DAAutoDotNET calls. Arrays passed in are read at elements 1 to NumItems, and
''' arrays handed back have lower bound 1.
''' </summary>
Public Enum OPCDataSource
    OPCCache = 1
    OPCDevice = 2
End Enum

Public Interface OPCServer
    ReadOnly Property OPCGroups As OPCGroups
    Sub Connect(ByVal ProgID As String, ByVal Node As Object)
    Sub Disconnect()
End Interface

Public Class OPCServerClass
    Implements OPCServer
    Private ReadOnly Groups As New OPCGroups

    Public ReadOnly Property OPCGroups As OPCGroups Implements OPCServer.OPCGroups
        Get
            Return Groups
        End Get
    End Property

    ' Every server name reaches the same device memory.
    Public Sub Connect(ByVal ProgID As String, ByVal Node As Object) Implements OPCServer.Connect
    End Sub

    Public Sub Disconnect() Implements OPCServer.Disconnect
        For Each ServerHandle As Integer In New List(Of Integer)(Groups.Items.Keys)
            Groups.Remove(ServerHandle)
        Next
    End Sub
End Class

Public Class OPCGroups
    Friend ReadOnly Items As New Dictionary(Of Integer, OPCGroup)
    Private LastHandle As Integer

    Public Function Add(ByVal Name As String) As OPCGroup
        LastHandle += 1
        Items(LastHandle) = New OPCGroup(LastHandle)
        Return Items(LastHandle)
    End Function

    ' A removed group stops reporting.
    Public Sub Remove(ByVal ServerHandle As Integer)
        Items(ServerHandle).IsActive = False
        Items.Remove(ServerHandle)
    End Sub
End Class

Public Class OPCGroup
    Public Event DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As Array, ByRef ItemValues As Array, ByRef Qualities As Array, ByRef TimeStamps As Array)
    Public Event AsyncReadComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As Array, ByRef ItemValues As Array, ByRef Qualities As Array, ByRef TimeStamps As Array, ByRef Errors As Array)
    Public Event AsyncWriteComplete(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As Array, ByRef Errors As Array)
    Public Event AsyncCancelComplete(ByVal CancelID As Integer)

    Public UpdateRate As Integer
    Public ReadOnly ServerHandle As Integer
    Public ReadOnly OPCItems As New OPCItems
    Private Active As Boolean
    Private Subscribed As Boolean
    Private UpdateTimer As Timer
    ''' <summary>
    ''' Time of each item's register as last reported by DataChange, keyed by server handle.
    ''' </summary>
    Private ReadOnly Reported As New Dictionary(Of Integer, Date)
    Private LastCancelID As Integer

    Friend Sub New(ByVal ServerHandle As Integer)
        Me.ServerHandle = ServerHandle
    End Sub

    Public Property IsActive As Boolean
        Get
            Return Active
        End Get
        Set(ByVal value As Boolean)
            Active = value
            Advise()
        End Set
    End Property

    Public Property IsSubscribed As Boolean
        Get
            Return Subscribed
        End Get
        Set(ByVal value As Boolean)
            Subscribed = value
            Advise()
        End Set
    End Property

    ' Both data sources read the device memory.
    Public Sub SyncRead(ByVal Source As OPCDataSource, ByVal NumItems As Integer, ByVal ServerHandles As Array, ByRef Values As Array, ByRef Errors As Array, ByRef Qualities As Array, ByRef TimeStamps As Array)
        Dim i As Integer
        Dim Value As Object
        Dim Time As Date
        Values = NewArray(GetType(Object), NumItems)
        Errors = NewArray(GetType(Integer), NumItems)
        Qualities = NewArray(GetType(Short), NumItems)
        TimeStamps = NewArray(GetType(Date), NumItems)
        For i = 1 To NumItems
            Dim Item As Register = OPCItems.Find(ServerHandles(i))
            If Item Is Nothing Then
                Errors(i) = OPC_E_INVALIDHANDLE
            Else
                Item.Read(Value, Time)
                Values(i) = Value
                TimeStamps(i) = Time
                Qualities(i) = OPC_QUALITY_GOOD
            End If
        Next
    End Sub

    Public Sub SyncWrite(ByVal NumItems As Integer, ByVal ServerHandles As Array, ByVal Values As Array, ByRef Errors As Array)
        Dim i As Integer
        Errors = NewArray(GetType(Integer), NumItems)
        For i = 1 To NumItems
            Dim Item As Register = OPCItems.Find(ServerHandles(i))
            If Item Is Nothing Then
                Errors(i) = OPC_E_INVALIDHANDLE
            ElseIf Not Item.Write(Values(i)) Then
                Errors(i) = OPC_E_BADTYPE
            End If
        Next
    End Sub

    ' The read is done at once; AsyncReadComplete follows on another thread with the items that
    ' were read.
    Public Sub AsyncRead(ByVal NumItems As Integer, ByVal ServerHandles As Array, ByRef Errors As Array, ByVal TransactionID As Integer, ByRef CancelID As Integer)
        Dim Values, Qualities, TimeStamps As Array
        SyncRead(OPCDataSource.OPCDevice, NumItems, ServerHandles, Values, Errors, Qualities, TimeStamps)
        Dim Done As List(Of Integer) = Succeeded(Errors)
        Dim Results As Array = Errors
        CancelID = Interlocked.Increment(LastCancelID)
        ThreadPool.QueueUserWorkItem(Sub(State) RaiseEvent AsyncReadComplete(TransactionID, Done.Count, Clients(ServerHandles, Done), Pick(Values, Done), Pick(Qualities, Done), Pick(TimeStamps, Done), Pick(Results, Done)))
    End Sub

    Public Sub AsyncWrite(ByVal NumItems As Integer, ByVal ServerHandles As Array, ByVal Values As Array, ByRef Errors As Array, ByVal TransactionID As Integer, ByRef CancelID As Integer)
        SyncWrite(NumItems, ServerHandles, Values, Errors)
        Dim Done As List(Of Integer) = Succeeded(Errors)
        Dim Results As Array = Errors
        CancelID = Interlocked.Increment(LastCancelID)
        ThreadPool.QueueUserWorkItem(Sub(State) RaiseEvent AsyncWriteComplete(TransactionID, Done.Count, Clients(ServerHandles, Done), Pick(Results, Done)))
    End Sub

    ' Reports run every UpdateRate milliseconds while the group is active and subscribed; the
    ' first report after a start holds every item.
    Private Sub Advise()
        SyncLock Reported
            If Active And Subscribed And UpdateTimer Is Nothing Then
                Reported.Clear()
                UpdateTimer = New Timer(AddressOf Report, Nothing, 0, UpdateRate)
            ElseIf Not (Active And Subscribed) And UpdateTimer IsNot Nothing Then
                UpdateTimer.Dispose()
                UpdateTimer = Nothing
            End If
        End SyncLock
    End Sub

    ' Raises DataChange for the items whose register changed since they were last reported.
    Private Sub Report(ByVal State As Object)
        Dim i As Integer
        Dim ServerHandles As Array = NewArray(GetType(Integer), OPCItems.Registers.Count)
        Dim Values, Errors, Qualities, TimeStamps As Array
        Dim Changed As New List(Of Integer)
        For i = 1 To ServerHandles.Length
            ServerHandles(i) = i
        Next
        SyncLock Reported
            ' A tick already queued when the reports stopped does nothing.
            If UpdateTimer Is Nothing Then
                Exit Sub
            End If
            SyncRead(OPCDataSource.OPCDevice, ServerHandles.Length, ServerHandles, Values, Errors, Qualities, TimeStamps)
            For i = 1 To ServerHandles.Length
                If Not Reported.ContainsKey(i) OrElse Reported(i) <> TimeStamps(i) Then
                    Reported(i) = TimeStamps(i)
                    Changed.Add(i)
                End If
            Next
            If Changed.Count > 0 Then
                RaiseEvent DataChange(0, Changed.Count, Clients(ServerHandles, Changed), Pick(Values, Changed), Pick(Qualities, Changed), Pick(TimeStamps, Changed))
            End If
        End SyncLock
    End Sub

    Private Function Clients(ByVal ServerHandles As Array, ByVal Indices As List(Of Integer)) As Array
        Dim k As Integer
        Dim Result As Array = NewArray(GetType(Integer), Indices.Count)
        For k = 1 To Indices.Count
            Result(k) = OPCItems.Clients(ServerHandles(Indices(k - 1)) - 1)
        Next
        Return Result
    End Function

    Private Shared Function Pick(ByVal Source As Array, ByVal Indices As List(Of Integer)) As Array
        Dim k As Integer
        Dim Result As Array = NewArray(Source.GetType.GetElementType, Indices.Count)
        For k = 1 To Indices.Count
            Result(k) = Source(Indices(k - 1))
        Next
        Return Result
    End Function

    Private Shared Function Succeeded(ByVal Errors As Array) As List(Of Integer)
        Dim i As Integer
        Dim Result As New List(Of Integer)
        For i = 1 To Errors.Length
            If Errors(i) = 0 Then
                Result.Add(i)
            End If
        Next
        Return Result
    End Function
End Class

Public Class OPCItems
    ''' <summary>
    ''' Item with server handle h is at index h - 1.
    ''' </summary>
    Friend ReadOnly Registers As New List(Of Register)
    Friend ReadOnly Clients As New List(Of Integer)

    ' An item ID that names no register is refused with an error and gets no server handle.
    Public Sub AddItems(ByVal NumItems As Integer, ByVal ItemIDs As Array, ByVal ClientHandles As Array, ByRef ServerHandles As Array, ByRef Errors As Array)
        Dim i As Integer
        ServerHandles = NewArray(GetType(Integer), NumItems)
        Errors = NewArray(GetType(Integer), NumItems)
        For i = 1 To NumItems
            Dim Item As Register = Device.Find(ItemIDs(i))
            If Item Is Nothing Then
                Errors(i) = OPC_E_UNKNOWNITEMID
            Else
                Registers.Add(Item)
                Clients.Add(ClientHandles(i))
                ServerHandles(i) = Registers.Count
            End If
        Next
    End Sub

    Friend Function Find(ByVal ServerHandle As Integer) As Register
        If ServerHandle < 1 Or ServerHandle > Registers.Count Then
            Return Nothing
        End If
        Return Registers(ServerHandle - 1)
    End Function
End Class

Public Class OPCItem
End Class

''' <summary>
''' One 16-bit register, or an array of them, with the UTC time of its last change.
''' </summary>
Friend Class Register
    Private Value As Object
    Private Time As Date = Date.UtcNow

    Friend Sub New(ByVal Value As Object)
        Me.Value = Value
    End Sub

    ' An array value is handed out as a copy, so changing it doesn't change the device.
    Friend Sub Read(ByRef Value As Object, ByRef Time As Date)
        SyncLock Me
            If IsArray(Me.Value) Then
                Value = Me.Value.Clone
            Else
                Value = Me.Value
            End If
            Time = Me.Time
        End SyncLock
    End Sub

    ' Converts the value to the register's type, element by element for an array; a value that
    ' doesn't convert leaves the register as it was.
    Friend Function Write(ByVal Value As Object) As Boolean
        Dim j As Integer
        Dim Converted As Object
        Try
            If IsArray(Me.Value) Then
                Dim Elements(UBound(Me.Value)) As Short
                For j = 0 To UBound(Elements)
                    Elements(j) = CShort(Value(j))
                Next
                Converted = Elements
            Else
                Converted = CShort(Value)
            End If
        Catch ex As Exception
            Return False
        End Try
        SyncLock Me
            Me.Value = Converted
            Time = Date.UtcNow
        End SyncLock
        Return True
    End Function
End Class

''' <summary>
''' The device memory: registers keyed by item ID, created at 0 when first named.
''' </summary>
Friend Module Device
    Friend Const OPC_QUALITY_GOOD As Short = 192
    Friend Const OPC_E_INVALIDHANDLE As Integer = &HC0040001
    Friend Const OPC_E_BADTYPE As Integer = &HC0040004
    Friend Const OPC_E_UNKNOWNITEMID As Integer = &HC0040007
    Private ReadOnly Registers As New Dictionary(Of String, Register)
    ''' <summary>
    ''' device.register is one register; device.register[n] is n registers.
    ''' </summary>
    Private ReadOnly ItemIDFormat As New Regex("^[^.]+\.[^\[\]]+(\[([1-9][0-9]*)\])?$")

    Friend Function Find(ByVal ItemID As String) As Register
        Dim m As Match = ItemIDFormat.Match(ItemID)
        If Not m.Success Then
            Return Nothing
        End If
        SyncLock Registers
            If Not Registers.ContainsKey(ItemID) Then
                If m.Groups(2).Success Then
                    Registers(ItemID) = New Register(New Short(CInt(m.Groups(2).Value) - 1) {})
                Else
                    Registers(ItemID) = New Register(CShort(0))
                End If
            End If
            Return Registers(ItemID)
        End SyncLock
    End Function

    Friend Function NewArray(ByVal ElementType As Type, ByVal Length As Integer) As Array
        Return Array.CreateInstance(ElementType, New Integer() {Length}, New Integer() {1})
    End Function
End Module
