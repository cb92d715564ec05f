' Stand-in for System.Windows.Forms.Integration.ElementHost, the WPF interop host that Mono lacks.
' Form1's designer creates ElementHost1 and sets its Child to Nothing; nothing else uses it.
Namespace Global.System.Windows.Forms.Integration
    Public Class ElementHost
        Inherits Control

        Public Property Child As Object
    End Class
End Namespace
