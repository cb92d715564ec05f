' Stand-in for the Windows COM class Scripting.FileSystemObject. Form_Load creates it with
' CreateObject, which under Mono finds a loaded class by its ProgId; no member of it is called.
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
End Class
