' Starts the DF870 stand-in: DF870Device [-n N] [ID=value ...] [@file]. The fields (the weight WT
' and the result fields) come from the command line or from a file of ID=value items.
Public Module Program
    Public Sub Main(args As String())
        Dim n = 9
        Dim items As New List(Of String)
        For i = 0 To args.Length - 1
            If args(i) = "-n" Then
                i += 1
                n = CInt(args(i))
            ElseIf args(i).StartsWith("@") Then
                items.AddRange(File.ReadAllText(args(i).Substring(1)).Split({" "c, ","c, vbCr, vbLf, vbTab}, StringSplitOptions.RemoveEmptyEntries))
            Else
                items.Add(args(i))
            End If
        Next
        If Not items.Exists(Function(item) item.StartsWith("WT=")) Then
            Console.Error.WriteLine("No weight: give WT=<kg> and the result fields as ID=value.")
            Return
        End If
        Using device As New DF870Device(n)
            For Each item In items
                device.Result(Split(item, "=")(0)) = Split(item, "=")(1)
            Next
            Console.WriteLine("DF870 stand-in on " & device.PortName & ". Enter: someone steps on; q: quit.")
            Do
                Dim line = Console.ReadLine()
                If line Is Nothing OrElse line = "q" Then Exit Do
                device.Play()
            Loop
        End Using
    End Sub
End Module
