Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Form1

#Region "MemberVariables"
    Dim currentFilesStatus As List(Of DependencyInfo)
    Dim serverFilesStatus As List(Of DependencyInfo)

    Dim currentDirectory As String
    Dim currentDependenciesPath As String
    Dim tempDependenciesPath As String = Path.Combine(Path.GetTempPath(), "qcDependencies.xml")

    Dim rootPath As String = "http://updates.example/update/"
    Dim myWebClient As New System.Net.WebClient

    Dim spras As String = System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower

#End Region

    ''' <summary>
    '''form loaded
    ''' set first step
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'just to be sure 
        currentDirectory = Path.Combine(Path.GetDirectoryName(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)), "Quescall")
        'create the directory if it does not exist
        'that means, the software has not been installed on this computer
        If Not System.IO.Directory.Exists(currentDirectory) Then
            System.IO.Directory.CreateDirectory(currentDirectory)
            Button1.Text = "Install"
        End If


        lblVersion.Text = "V: " + Application.ProductVersion

        'because Quescall can be started without admin rights, we cannot work in the Programs path
        'the application is stored in the Documents folder
        lblPath.Text = currentDirectory

        'Set language of version check and ion checkboxes
        If spras = "de" Then
            Me.Label1.Text = "Quescall Starter: Prüfe vorhandene Updates"
            Me.chkDesktop.Text = "Verknüpfung auf Desktop anlegen"
            Me.chkStartMenu.Text = "Verknüpfung im Startmenü anlegen"
        Else
            Me.Label1.Text = "Quescall Starter: Checking for updates"
            Me.chkDesktop.Text = "Add Application shortcut to desktop"
            Me.chkStartMenu.Text = "Add Application shortcut to start menu"
        End If

        Me.currentDependenciesPath = Path.Combine(currentDirectory, "qcDependencies.xml")
        Me.Timer1.Start()
    End Sub

    Private Sub OnDownloadDependenciesFileCompleted(sender As Object, e As ComponentModel.AsyncCompletedEventArgs)

        If e.Error IsNot Nothing Then
            MsgBox(If(spras = "de", "Fehler beim Laden von Quescall: ! ", "Error when loading Quescall: ! ") + e.Error.Message)
            End
        End If

        'read the dependencies needed for the current version 
        Me.serverFilesStatus = ReadDependenciesFromFile(Me.tempDependenciesPath)

        Dim updateNeeded As Boolean = False
        '''comoar the server dependecies file with the current one
        '''if there are more files to download, or if some files are different, an update is needed
        For Each f In Me.serverFilesStatus
            If Not Me.currentFilesStatus.Contains(f) Then
                updateNeeded = True
            End If
        Next

        If updateNeeded Then
            'show the progerssbar as user may want to update
            'show the check boxes so app can create shortcuts
            'show the update button
            Me.ProgressBar1.Visible = True
            Me.chkDesktop.Visible = True
            Me.chkStartMenu.Visible = True
            Me.Button1.Visible = True
        Else
            ' run the application
            RunApp()
        End If

    End Sub

    Private Function ReadDependenciesFromFile(dependenciesPath As String) As List(Of DependencyInfo)

        Dim list As New List(Of DependencyInfo)

        'if qcDepedencies.xml exist on Personal folder
        'create a dependencyInfo list and populate with the contents of the xml file
        If File.Exists(dependenciesPath) Then
            Dim deps As List(Of DependencyInfo)
            Dim myFileStream As New StreamReader(dependenciesPath)
            Dim mySerializer As XmlSerializer = New XmlSerializer(list.GetType())
            Dim readerSettings As New XmlReaderSettings()
            readerSettings.DtdProcessing = DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Dim myReader As XmlReader = XmlReader.Create(myFileStream, readerSettings)

            Try
                deps = DirectCast(mySerializer.Deserialize(myReader), List(Of DependencyInfo))
            Finally
                myReader.Close()
                myFileStream.Close()
            End Try

            If (Not deps Is Nothing) And deps.Count > 0 Then
                list.AddRange(deps)
            End If
        End If

        Return list
    End Function

    ''' <summary>
    ''' Update the current qcQuescallstarter xml file
    ''' </summary>
    ''' <param name="dependenciesPath"></param>
    ''' <param name="list"></param>
    ''' <remarks></remarks>
    Private Sub WriteDependenciesToFile(dependenciesPath As String, list As List(Of DependencyInfo))

        If list IsNot Nothing Then

            Dim myWriter As New StreamWriter(dependenciesPath)
            Dim mySerializer As New XmlSerializer(list.GetType())

            mySerializer.Serialize(myWriter, list)

            myWriter.Close()
        End If

    End Sub

    Private Sub UpdateVersion(currentFilesStatus As List(Of DependencyInfo), dependency As DependencyInfo)

        Dim copy As New List(Of DependencyInfo)(currentFilesStatus)

        For Each item In copy
            If item.FileName = dependency.FileName Then
                currentFilesStatus.Remove(item)
            End If
        Next

        currentFilesStatus.Add(dependency)
    End Sub

    ''' <summary>
    ''' Verify if an update is needed
    ''' load the qcDepencies.xml from the web
    ''' load the qcDepencies.xml from my documents
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Timer1.Stop()

        Me.currentFilesStatus = ReadDependenciesFromFile(Me.currentDependenciesPath)

        'Seinddown the xml files needed
        Try
            Dim url As String = Me.rootPath + "qcDependencies.xml"
            AddHandler Me.myWebClient.DownloadFileCompleted, AddressOf OnDownloadDependenciesFileCompleted
            Me.myWebClient.DownloadFileAsync(New Uri(url), Me.tempDependenciesPath)

        Catch ee As Exception
            If spras = "de" Then
                MsgBox("Fehler beim Laden von Quescall: ! " + ee.Message)
            Else
                MsgBox("Error when loading Quescall: ! " + ee.Message)
            End If

            End
        End Try

    End Sub

    'create shortcut
#Region "Create Shortcut"
    ''' <summary>
    ''' Create the shortcut on the desktop
    ''' </summary>
    ''' <param name="app"></param>
    ''' <remarks></remarks>
    Private Sub appShortcutToDesktop(app As String)

        Dim desktop As String = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        Dim shortcutPath As String = Path.Combine(desktop, "Quescall.lnk")

        createShortcut(app, shortcutPath)

    End Sub

    ''' <summary>
    ''' Create the shortcut on the start Menu
    ''' </summary>
    ''' <param name="app"></param>
    ''' <remarks></remarks>
    Private Sub appShortcutToStartMenu(app As String)
        Dim startMenu As String = System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
        Dim shortcutPath As String = Path.Combine(startMenu, "Quescall.lnk")

        createShortcut(app, shortcutPath)

    End Sub

    Private Sub createShortcut(app As String, shortcutPath As String)
        Dim shell As IShellLink = DirectCast(New ShellLink(), IShellLink)
        shell.SetDescription("Quescall")
        shell.SetPath(app)

        Dim file As System.Runtime.InteropServices.ComTypes.IPersistFile = DirectCast(shell, System.Runtime.InteropServices.ComTypes.IPersistFile)

        'save it 
        file.Save(shortcutPath, False)
    End Sub


#End Region

    ''' <summary>
    ''' Resolve a file name from the dependency list to a path inside the application folder
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTargetPath(fileName As String) As String
        Dim basePath As String = Path.GetFullPath(Me.currentDirectory)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath += Path.DirectorySeparatorChar
        End If

        Dim target As String = Path.GetFullPath(Path.Combine(basePath, fileName))
        If Not target.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Invalid file name: " + fileName)
        End If

        Return target
    End Function

    ''' <summary>
    ''' Run the Quescall app
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        RunApp()
        End

    End Sub

    ''' <summary>
    ''' Let the user update the software
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Try

            'disable useless buttons
            Me.chkDesktop.Enabled = False
            Me.chkStartMenu.Enabled = False
            Me.Button1.Enabled = False
            Me.Button2.Enabled = False

            '1 - calculate the progress bar step
            Dim prog As Integer = 100 / Me.serverFilesStatus.Count

            '2 - calculate which apps we need to download
            'if app is already running, we need to close then start the process

            If ProcessAlreadyRunning("quescall") Then
                Application.Exit()
                Exit Sub
            End If

            For Each f In Me.serverFilesStatus
                Me.Label2.Refresh()
                Me.Label2.Text = "Updating " + f.FileName
                Me.Label2.Refresh()
                If Not Me.currentFilesStatus.Contains(f) Then
                    Me.myWebClient.DownloadFile(New Uri(Me.rootPath + f.AliasName), GetTargetPath(f.FileName))
                    UpdateVersion(Me.currentFilesStatus, f)

                End If

                Me.ProgressBar1.Value = Math.Min(Me.ProgressBar1.Value + prog, 100)

            Next

            WriteDependenciesToFile(Me.currentDependenciesPath, currentFilesStatus)

            Me.ProgressBar1.Value = 100

            ' collecting arguments, to be passed
            Dim arguments() As String = System.Environment.GetCommandLineArgs()
            Dim args As String = String.Empty
            For i As Integer = 1 To arguments.Length - 1
                args += QuoteArgument(arguments(i)) + " "
            Next


            Dim qcPath = Path.Combine(Me.currentDirectory, "quescall.exe")

            If Me.chkDesktop.Checked Then
                appShortcutToDesktop(qcPath)
            End If

            If Me.chkStartMenu.Checked Then
                appShortcutToStartMenu(qcPath)
            End If


            System.Diagnostics.Process.Start(qcPath, args)
            Me.Close()


        Catch ex As Exception
            Dim inner As String
            If Not ex.InnerException Is Nothing Then
                inner = ex.InnerException.Message
            Else
                inner = "."
            End If

            If spras = "de" Then
                MsgBox("Fehler beim Laden von Quescall! " + ex.Message + " " + inner)
            Else
                MsgBox("Error downloadig application Quescall ! " + ex.Message + " " + inner)
            End If

            End
        End Try

    End Sub


    ''' <summary>
    ''' Run the Quescall application, with the actual command line arguments
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RunApp()
        Dim qcPath = Path.Combine(Me.currentDirectory, "quescall.exe")

        If File.Exists(qcPath) Then

            ' collecting arguments, to be given to Quescall
            Dim arguments() As String = System.Environment.GetCommandLineArgs()
            Dim args As String = String.Empty
            For i As Integer = 1 To arguments.Length - 1
                args += QuoteArgument(arguments(i)) + " "
            Next

            System.Diagnostics.Process.Start(qcPath, args)
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Quote an argument for Quescall's command line, so that one with spaces or quotes reaches it whole:
    ''' quotes are escaped, and backslashes before a quote or the closing quote are doubled
    ''' </summary>
    ''' <param name="argument"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function QuoteArgument(argument As String) As String
        Dim escaped As String = System.Text.RegularExpressions.Regex.Replace(argument, "(\\*)""", "$1$1\""")
        Return """" + System.Text.RegularExpressions.Regex.Replace(escaped, "(\\+)$", "$1$1") + """"
    End Function


    ''' <summary>
    ''' check if an instance of Quescall is already running
    ''' </summary>
    ''' <param name="pName">process name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessAlreadyRunning(pName As String) As Boolean


        Dim processes() As Process = System.Diagnostics.Process.GetProcessesByName(pName)

        If Not processes Is Nothing AndAlso processes.Length > 0 Then
            If spras = "de" Then

                MessageBox.Show("Quescall wird noch ausgeführt, siehe Session:" + CStr(processes(0).SessionId) + "/" + CStr(processes(0).Id) + "  Bitte schliessen Sie Quescall und probieren Sie es noch einmal.", "Quescall starter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("Quescall is already running, Session:" + CStr(processes(0).SessionId) + "/" + CStr(processes(0).Id) + "  Please exit Quescall and retry.", "Quescall starter", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If
            Return True
        End If

        Return False
    End Function

#Region "ShellLink Public Interface"

    <ComImportAttribute(), GuidAttribute("000214F9-0000-0000-C000-000000000046"),
    InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)>
    Friend Interface IShellLink
        Sub GetPath(<Out> <MarshalAs(UnmanagedType.LPWStr)> pszFile As Text.StringBuilder, cchMaxPath As Integer, ByRef pfd As IntPtr, fFlags As Integer)
        Sub GetIDList(ByRef ppidl As IntPtr)
        Sub SetIDList(pidl As IntPtr)
        Sub GetDescription(<Out> <MarshalAs(UnmanagedType.LPWStr)> pszName As Text.StringBuilder, cchMaxName As Integer)
        Sub SetDescription(<MarshalAs(UnmanagedType.LPWStr)> pszName As String)
        Sub GetWorkingDirectory(<Out> <MarshalAs(UnmanagedType.LPWStr)> pszDir As Text.StringBuilder, cchMaxPath As Integer)
        Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> pszDir As String)
        Sub GetArguments(<Out> <MarshalAs(UnmanagedType.LPWStr)> pszArgs As Text.StringBuilder, cchMaxPath As Integer)
        Sub SetArguments(<MarshalAs(UnmanagedType.LPWStr)> pszArgs As String)
        Sub GetHotkey(ByRef pwHotkey As Short)
        Sub SetHotkey(wHotkey As Short)
        Sub GetShowCmd(ByRef piShowCmd As Integer)
        Sub SetShowCmd(iShowCmd As Integer)
        Sub GetIconLocation(<Out> <MarshalAs(UnmanagedType.LPWStr)> pszIconPath As Text.StringBuilder, cchIconPath As Integer, ByRef piIcon As Integer)
        Sub SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> pszIconPath As String, iIcon As Integer)
        Sub SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> pszPathRel As String, dwReserved As Integer)
        Sub Resolve(hwnd As IntPtr, fFlags As Integer)
        Sub SetPath(<MarshalAs(UnmanagedType.LPWStr)> pszFile As String)
    End Interface

#End Region

End Class
