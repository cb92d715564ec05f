' Starts DF870.exe under the SerialPump stand-in: watches the program's open forms, then runs
' DF870.exe's own entry point.
Public Module Launcher
    <STAThread>
    Public Sub Main(args As String())
        SerialPump.Watch(Application.OpenForms)
        Dim entry = GetType(DF870通信ソフト.Form1).Assembly.EntryPoint
        entry.Invoke(Nothing, If(entry.GetParameters().Length = 0, Nothing, New Object() {args}))
    End Sub
End Module
