<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The shared helper: a DF870 stand-in on /dev/ttyUSB&lt;n&gt; with one measurement to play, what it
''' printed, a DF870Comm opened on it as a caller does with the events it raised, and a wait that
''' keeps the window's messages going.
''' </summary>
Public Class Link
    Implements IDisposable

    Public ReadOnly Device As DF870Device.DF870Device
    Public ReadOnly Printed As New List(Of String)
    Public ReadOnly Events As New List(Of String)
    Public Comm As DF870CommControl.DF870Comm

    Public Sub New(n As Integer)
        Device = New DF870Device.DF870Device(n)
        Device.Log = Sub(line) Add(Printed, line)
        For Each item In Split("WT=62.4 BP=22.5 CP=20.1 DP=20.3 EP=24.2 FP=24.8 VF=80 WX=25.3 WK=1.31 WL=1.28 WM=4.62 WN=4.55 " &
                               "MB=40.5 MC=38.2 ME=37.9 MF=44.1 MG=43.8 SS=19.86 SI=6.9 BL=1432.6 BN=1410 BV=2.6 WV=34.2")
            Device.Result(Split(item, "=")(0)) = Split(item, "=")(1)
        Next
    End Sub

    Private Shared Sub Add(list As List(Of String), line As String)
        SyncLock list
            list.Add(line)
        End SyncLock
    End Sub

    ''' <summary>A DF870Comm on the device's link, opened, with its events recorded as "Name argument".</summary>
    Public Function Open() As DF870CommControl.DF870Comm
        Comm = New DF870CommControl.DF870Comm()
        AddHandler Comm.DataChange, Sub(m) Add(Events, "DataChange " & m)
        AddHandler Comm.DataFixed, Sub(m) Add(Events, "DataFixed " & m)
        AddHandler Comm.Ready, Sub(m) Add(Events, "Ready " & m)
        AddHandler Comm.WorkingError, Sub(m) Add(Events, "WorkingError " & m)
        AddHandler Comm.Answer, Sub(m) Add(Events, "Answer " & m)
        AddHandler Comm.DataSend, Sub(m) Add(Events, "DataSend " & m)
        AddHandler Comm.DataReceive, Sub(m) Add(Events, "DataReceive " & m)
        SerialPump.SerialPump.Watch(Comm)
        Comm.PortName = Device.PortName
        Comm.BaudRate = DF870CommControl.DF870Comm.BAUD_RATE.BR_9600
        Comm.PortOpen = True
        Return Comm
    End Function

    Public Function Count(name As String) As Integer
        SyncLock Events
            Return Events.FindAll(Function(e) e = name).Count
        End SyncLock
    End Function

    ''' <summary>Waits until the event has been raised that often.</summary>
    Public Function Raised(name As String, Optional times As Integer = 1, Optional seconds As Integer = 10) As Boolean
        Return WaitFor(Function() Count(name) >= times, seconds)
    End Function

    ''' <summary>The last line the device printed that starts with prefix, or Nothing.</summary>
    Public Function Received(prefix As String) As String
        SyncLock Printed
            Return Printed.FindLast(Function(line) line.StartsWith(prefix))
        End SyncLock
    End Function

    Public Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim until = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Comm IsNot Nothing Then
            SerialPump.SerialPump.Forget(Comm)
            Comm.PortOpen = False
            Comm.Dispose()
        End If
        Device.Dispose()
    End Sub
End Class
