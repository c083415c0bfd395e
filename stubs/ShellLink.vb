' Stand-in for the Windows shell's link class (ShellLink), which is not here:
' the build takes it in place of src/ShellLink.vb where the OS is not Windows.
' Save writes a plain text file (no .lnk format) holding the path and the description it was given.
Imports System.IO
Imports System.Runtime.InteropServices.ComTypes

Friend Class ShellLink
    Implements Form1.IShellLink, IPersistFile

    Private linkPath As String
    Private linkDescription As String

    Public Sub SetPath(pszFile As String) Implements Form1.IShellLink.SetPath
        linkPath = pszFile
    End Sub

    Public Sub SetDescription(pszName As String) Implements Form1.IShellLink.SetDescription
        linkDescription = pszName
    End Sub

    Public Sub Save(pszFileName As String, fRemember As Boolean) Implements IPersistFile.Save
        File.WriteAllLines(pszFileName, {linkPath, linkDescription})
    End Sub

    ' not called by the starter
    Public Sub GetPath(pszFile As Text.StringBuilder, cchMaxPath As Integer, ByRef pfd As IntPtr, fFlags As Integer) Implements Form1.IShellLink.GetPath : End Sub
    ''' <summary>
    ''' From here on, the getters leave their StringBuilder and ByRef arguments untouched and Load
    ''' reads nothing, where the shell's link fills them from its stored fields or the file.
    ''' </summary>
    Public Sub GetIDList(ByRef ppidl As IntPtr) Implements Form1.IShellLink.GetIDList : End Sub
    Public Sub SetIDList(pidl As IntPtr) Implements Form1.IShellLink.SetIDList : End Sub
    Public Sub GetDescription(pszName As Text.StringBuilder, cchMaxName As Integer) Implements Form1.IShellLink.GetDescription : End Sub
    Public Sub GetWorkingDirectory(pszDir As Text.StringBuilder, cchMaxPath As Integer) Implements Form1.IShellLink.GetWorkingDirectory : End Sub
    Public Sub SetWorkingDirectory(pszDir As String) Implements Form1.IShellLink.SetWorkingDirectory : End Sub
    Public Sub GetArguments(pszArgs As Text.StringBuilder, cchMaxPath As Integer) Implements Form1.IShellLink.GetArguments : End Sub
    Public Sub SetArguments(pszArgs As String) Implements Form1.IShellLink.SetArguments : End Sub
    Public Sub GetHotkey(ByRef pwHotkey As Short) Implements Form1.IShellLink.GetHotkey : End Sub
    Public Sub SetHotkey(wHotkey As Short) Implements Form1.IShellLink.SetHotkey : End Sub
    Public Sub GetShowCmd(ByRef piShowCmd As Integer) Implements Form1.IShellLink.GetShowCmd : End Sub
    Public Sub SetShowCmd(iShowCmd As Integer) Implements Form1.IShellLink.SetShowCmd : End Sub
    Public Sub GetIconLocation(pszIconPath As Text.StringBuilder, cchIconPath As Integer, ByRef piIcon As Integer) Implements Form1.IShellLink.GetIconLocation : End Sub
    Public Sub SetIconLocation(pszIconPath As String, iIcon As Integer) Implements Form1.IShellLink.SetIconLocation : End Sub
    Public Sub SetRelativePath(pszPathRel As String, dwReserved As Integer) Implements Form1.IShellLink.SetRelativePath : End Sub
    Public Sub Resolve(hwnd As IntPtr, fFlags As Integer) Implements Form1.IShellLink.Resolve : End Sub
    Public Sub GetClassID(ByRef pClassID As Guid) Implements IPersistFile.GetClassID : End Sub
    ''' <summary>
    ''' Gives 1 (S_FALSE, nothing changed) even after SetPath or SetDescription, where the shell's
    ''' link answers S_OK (0) while it holds unsaved changes.
    ''' </summary>
    Public Function IsDirty() As Integer Implements IPersistFile.IsDirty
        Return 1
    End Function
    Public Sub Load(pszFileName As String, dwMode As Integer) Implements IPersistFile.Load : End Sub
    Public Sub SaveCompleted(pszFileName As String) Implements IPersistFile.SaveCompleted : End Sub
    Public Sub GetCurFile(ByRef ppszFileName As String) Implements IPersistFile.GetCurFile : End Sub
End Class
