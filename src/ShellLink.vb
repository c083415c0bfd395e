Imports System.Runtime.InteropServices

''' <summary>
''' The Windows shell's link class, used through Form1.IShellLink and IPersistFile
''' </summary>
<ComImport(), Guid("00021401-0000-0000-C000-000000000046")>
Friend Class ShellLink
End Class
