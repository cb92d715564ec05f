' Stand-in for the DF870 body composition analyzer, a device. It offers itself as /dev/ttyUSB<n>, a
' link to one end of a socat pty pair, and speaks the device's side of the serial protocol that
' DF870Comm reads and writes: it plays a measurement from Result, answers the PC's commands and
' prints what it receives, decoded. An EOT right after an EOT (the PC asking again, as after a
' reply with a bad BCC) gets the last frame again; BadBccs sends frames with a wrong BCC.
Public Class DF870Device
    Implements IDisposable

    Private Const SOH As Char = ChrW(1), STX As Char = ChrW(2), ETX As Char = ChrW(3), EOT As Char = ChrW(4)
    Private Const ENQ As Char = ChrW(5), ACK As Char = ChrW(6), CR As Char = ChrW(13), NAK As Char = ChrW(21)

    ''' <summary>Judged fields: the value's ID, its judgment's ID, where code 1 starts and how wide each code is.</summary>
    Private Shared ReadOnly Judged As String(,) = {
        {"BI", "LB", "15", "3"}, {"BP", "LC", "5", "5"}, {"CP", "NE", "5", "5"}, {"DP", "NF", "5", "5"},
        {"EP", "NG", "5", "5"}, {"FP", "NH", "5", "5"}, {"VF", "LF", "0", "25"}, {"MB", "LG", "20", "4"},
        {"MC", "NM", "20", "4"}, {"ME", "NN", "20", "4"}, {"MF", "NO", "20", "4"}, {"MG", "NP", "20", "4"},
        {"BL", "LK", "800", "200"}}

    Public ReadOnly PortName As String
    ''' <summary>The weight (WT) and the result fields to play, by field ID.</summary>
    Public ReadOnly Result As New Dictionary(Of String, String)
    ''' <summary>The fields of each measurement completed in this run, newest first; ZS82 sends them.</summary>
    Public ReadOnly Records As New List(Of String)
    ''' <summary>How many more ENQs get NAK instead of ACK.</summary>
    Public Naks As Integer
    ''' <summary>How many more frames go out with a wrong BCC.</summary>
    Public BadBccs As Integer
    ''' <summary>While set, the device answers nothing.</summary>
    Public Mute As Boolean
    Public Log As Action(Of String) = AddressOf Console.WriteLine

    Private ReadOnly Socat As Process
    Private ReadOnly Own As String
    Private ReadOnly Link As FileStream
    Private ReadOnly Guest As New Dictionary(Of String, String)
    Private Command As String = ""
    Private LastComplete As String = ""
    Private LastFrame As String = ""
    Private AfterEot As Boolean
    Private NextRecord As Integer

    Public Sub New(n As Integer)
        PortName = "/dev/ttyUSB" & n
        Own = "/tmp/df870-device" & n
        Unlink()
        Socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & PortName & " pty,raw,echo=0,link=" & Own) With {.UseShellExecute = False})
        For i = 1 To 100
            If File.Exists(PortName) AndAlso File.Exists(Own) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Link = New FileStream(Own, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim reader As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        reader.Start()
    End Sub

    ''' <summary>One frame: SOH SOH, field count, space, status, STX, fields, ETX, BCC, CR.</summary>
    Public Shared Function Frame(status As String, fields As String) As String
        Dim body = (Len(fields) - Len(Replace(fields, ",", ""))).ToString("00") & " " & status & STX & fields & ETX
        Dim bcc = 0
        For Each c In body
            bcc = bcc Xor AscW(c)
        Next
        Return SOH & SOH & body & ChrW(bcc) & CR
    End Function

    Public Shared Function Field(id As String, value As Object) As String
        Return id & Right(Space(6) & CStr(value), 6) & ","
    End Function

    Public Sub Send(status As String, fields As String)
        LastFrame = Frame(status, fields)
        SendLast()
    End Sub

    ''' <summary>Writes the last frame; while BadBccs lasts, with its BCC changed.</summary>
    Private Sub SendLast()
        Dim data = LastFrame
        If BadBccs > 0 Then
            BadBccs -= 1
            data = data.Substring(0, data.Length - 2) & ChrW(AscW(data(data.Length - 2)) Xor 1) & CR
        End If
        Write(data)
    End Sub

    ''' <summary>Someone steps on: S frames while the weight settles, then P with the weight.</summary>
    Public Sub Play()
        Dim weight = Val(Result("WT"))
        For Each part In {0, 0.3, 0.7, 0.95, 1}
            Send("S", Field("GW", Format(weight * part, "0.0")))
            Threading.Thread.Sleep(100)
        Next
        Send("P", Field("WT", Result("WT")) & Field("GW", Result("WT")))
    End Sub

    ''' <summary>The full result: the result fields, the personal data received, the BMI, today's date and the judgments.</summary>
    Public Function Complete() As String
        Dim fields = ""
        For Each id In {"SE", "AG", "HI", "WA"}
            If Guest.ContainsKey(id) Then fields &= Field(id, Guest(id))
        Next
        Dim values As New Dictionary(Of String, String)(Result)
        Dim height = If(Guest.ContainsKey("HI"), Val(Guest("HI")), 0)
        If height > 0 Then values("BI") = Format(Val(Result("WT")) / (height / 100) ^ 2, "0.0")
        For Each value In values
            fields &= Field(value.Key, value.Value)
        Next
        For i = 0 To Judged.GetUpperBound(0)
            If values.ContainsKey(Judged(i, 0)) AndAlso Val(values(Judged(i, 0))) <> 0 Then
                Dim code = 1 + Int((Val(values(Judged(i, 0))) - Val(Judged(i, 2))) / Val(Judged(i, 3)))
                fields &= Field(Judged(i, 1), Math.Max(1, Math.Min(8, code)))
            End If
        Next
        fields &= Field("SY", Today.Year) & Field("SM", Today.Month) & Field("SD", Today.Day)
        Records.Insert(0, fields)
        LastComplete = fields
        Return fields
    End Function

    Private Sub Measure()
        For Each status In {"F", "G"}
            Send(status, "")
            Threading.Thread.Sleep(100)
        Next
        Send(" ", Complete())
    End Sub

    ''' <summary>What the PC asked for, after its EOT.</summary>
    Private Sub Act(method As String)
        Threading.Thread.Sleep(30)
        Select Case method
            Case "00"
                Play()
            Case "05"
                Send("W", "")
                Threading.Thread.Sleep(100)
                Measure()
            Case "40"
                Measure()
            Case "06"
                Send(" ", LastComplete)
            Case "20"
                Send(" ", "")
            Case "again"
                SendLast()
            Case "81"
                NextRecord = 0
            Case "82"
                If NextRecord < Records.Count Then
                    Send(" ", Records(NextRecord))
                    NextRecord += 1
                Else
                    Send(" ", Field("MW", 99))
                End If
        End Select
    End Sub

    Private Sub Listen()
        Dim buffer(255) As Byte
        Dim text As New Text.StringBuilder
        Dim state = 0
        Do
            Dim count As Integer
            Try
                count = Link.Read(buffer, 0, buffer.Length)
            Catch ex As IOException
                Exit Do ' the link closed
            End Try
            If count <= 0 Then Exit Do
            For i = 0 To count - 1
                Dim c = ChrW(buffer(i))
                If Mute Then Continue For
                Select Case state
                    Case 0
                        If c = ENQ Then
                            Log("<ENQ>")
                            AfterEot = False
                            Write(If(Naks > 0, NAK, ACK))
                            If Naks > 0 Then Naks -= 1
                        ElseIf c = SOH Then
                            text.Clear()
                            state = 1
                        ElseIf c = EOT Then
                            Log("<EOT>")
                            Dim method = If(AfterEot, "again", Mid(Command, 3, 2))
                            Command = ""
                            AfterEot = True
                            Threading.ThreadPool.QueueUserWorkItem(Sub() Act(method))
                        End If
                    Case 1
                        text.Append(c)
                        If c = ETX Then state = 2
                    Case 2
                        text.Append(c)
                        state = 3
                    Case 3
                        If c = CR Then
                            Received(text.ToString())
                            state = 0
                        End If
                End Select
            Next
        Loop
    End Sub

    ''' <summary>A framed command: ACK it, print it and keep it for the EOT.</summary>
    Private Sub Received(text As String)
        Dim bcc = 1
        For Each c In text
            bcc = bcc Xor AscW(c)
        Next
        Dim start = text.IndexOf(STX) + 1
        Command = text.Substring(start, text.IndexOf(ETX) - start)
        Log(Command)
        Write(If(bcc = 0, ACK, NAK))
        Dim method = Mid(Command, 3, 2)
        If method = "05" Then
            For Each item In Split(Command, ",")
                If Len(item) > 2 Then Guest(Left(item, 2)) = Trim(Mid(item, 3))
            Next
        End If
    End Sub

    Public Sub Write(data As String)
        Dim bytes = Text.Encoding.ASCII.GetBytes(data)
        SyncLock Link
            Try
                Link.Write(bytes, 0, bytes.Length)
                Link.Flush()
            Catch ex As ObjectDisposedException
                ' the stand-in has been closed while it was still answering
            End Try
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Socat.HasExited Then Socat.Kill()
        Socat.WaitForExit()
        Link.Dispose()
        Unlink()
    End Sub

    ''' <summary>Removes the links to the pty; a real device of that name is left alone.</summary>
    Private Sub Unlink()
        For Each name In {PortName, Own}
            If File.Exists(name) AndAlso (File.GetAttributes(name) And FileAttributes.ReparsePoint) <> 0 Then File.Delete(name)
        Next
    End Sub
End Class
