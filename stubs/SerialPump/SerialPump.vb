' Stand-in for the DataReceived event that Mono's SerialPort never raises. While a SerialPort held
' by a watched object (directly, in a field, or through a component container, as Form1 holds
' DF870Comm1 and DF870Comm holds SerialPort1) is open and has bytes waiting, it raises that port's
' DataReceived through Mono's internal OnDataReceived, on its own thread as a real port does.
Public Class SerialPump
    Private Shared ReadOnly Owners As New List(Of Object)
    Private Shared Pump As Threading.Thread

    ''' <summary>Watches the ports that owner holds; owner may also be a collection, such as Application.OpenForms.</summary>
    Public Shared Sub Watch(owner As Object)
        SyncLock Owners
            Owners.Add(owner)
            If Pump Is Nothing Then
                Pump = New Threading.Thread(AddressOf Run) With {.IsBackground = True}
                Pump.Start()
            End If
        End SyncLock
    End Sub

    Public Shared Sub Forget(owner As Object)
        SyncLock Owners
            Owners.Remove(owner)
        End SyncLock
    End Sub

    Private Shared Sub Run()
        Dim raise = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing,
                                                  {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim args = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.Instance Or BindingFlags.NonPublic,
                                            Nothing, New Object() {SerialData.Chars}, Nothing)
        Do
            Dim found As New List(Of SerialPort)
            Try
                SyncLock Owners
                    For Each owner In Owners
                        Collect(owner, found, True)
                    Next
                End SyncLock
                For Each port In found
                    If port.IsOpen AndAlso port.BytesToRead > 0 Then raise.Invoke(port, New Object() {args})
                Next
            Catch ex As IO.IOException
                ' the port's device is gone: a real port raises nothing then
            Catch ex As Exception
                Console.Error.WriteLine(ex)
            End Try
            Threading.Thread.Sleep(2)
        Loop
    End Sub

    Private Shared Sub Collect(owner As Object, found As List(Of SerialPort), top As Boolean)
        If TypeOf owner Is SerialPort Then
            found.Add(DirectCast(owner, SerialPort))
        ElseIf TypeOf owner Is IContainer Then
            For Each item In DirectCast(owner, IContainer).Components
                Collect(item, found, False)
            Next
        ElseIf top AndAlso TypeOf owner Is IEnumerable Then
            For Each item In DirectCast(owner, IEnumerable)
                Collect(item, found, False)
            Next
        ElseIf owner IsNot Nothing Then
            For Each field In owner.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                If GetType(SerialPort).IsAssignableFrom(field.FieldType) OrElse GetType(IContainer).IsAssignableFrom(field.FieldType) Then
                    Dim value = field.GetValue(owner)
                    If value IsNot Nothing Then Collect(value, found, False)
                End If
            Next
        End If
    End Sub
End Class
