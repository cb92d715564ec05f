<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The shared helper: a DF870 stand-in on /dev/ttyUSB&lt;n&gt; with one measurement to play, what it
''' printed, and a wait that keeps the window's messages going.
''' </summary>
Public Class Link
    Implements IDisposable

    Public ReadOnly Device As DF870Device.DF870Device
    Public ReadOnly Printed As New List(Of String)

    Public Sub New(n As Integer)
        Device = New DF870Device.DF870Device(n)
        Device.Log = Sub(line) SyncLockAdd(line)
        For Each item In Split("WT=62.4 BP=22.5 CP=20.1 DP=20.3 EP=24.2 FP=24.8 VF=80 WX=25.3 WK=1.31 WL=1.28 WM=4.62 WN=4.55 " &
                               "MB=40.5 MC=38.2 ME=37.9 MF=44.1 MG=43.8 SR=19.86 SI=6.9 BL=1432.6 BN=1410 BV=2.6 WV=34.2")
            Device.Result(Split(item, "=")(0)) = Split(item, "=")(1)
        Next
    End Sub

    Private Sub SyncLockAdd(line As String)
        SyncLock Printed
            Printed.Add(line)
        End SyncLock
    End Sub

    ''' <summary>The last framed command the device received that starts with prefix, or Nothing.</summary>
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
        Device.Dispose()
    End Sub
End Class
