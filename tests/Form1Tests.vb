Imports System.Globalization
Imports System.Threading

' the tests press buttons on the screen by their text: one window at a time
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests

    <Theory>
    <InlineData("en-US", "Quescall Starter: Checking for updates", "Add Application shortcut to desktop")>
    <InlineData("de-DE", "Quescall Starter: Prüfe vorhandene Updates", "Verknüpfung auf Desktop anlegen")>
    Public Sub OpensWithLogoVersionFolderAndTheTextsOfTheCulture(culture As String, title As String, desktopBox As String)
        ' the Quescall folder lies beside the user's home folder; the test command gives the runner a scratch one
        Dim folder As String = Path.Combine(Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)), "Quescall")
        Assert.StartsWith(Path.GetTempPath(), folder)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)

        Dim previous As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
        Try
            Using form As New Form1()
                form.Show()
                Assert.NotNull(DirectCast(form.Controls("PictureBox1"), PictureBox).Image)
                Assert.Equal("V: 1.0.0", form.Controls("lblVersion").Text)
                Assert.Equal(folder, form.Controls("lblPath").Text)
                Assert.Equal(title, form.Controls("Label1").Text)
                Assert.Equal(desktopBox, form.Controls("chkDesktop").Text)
                Assert.True(Directory.Exists(folder))
                Assert.Equal("Install", form.Controls("Button1").Text)
            End Using
            ' lets the closed window leave the screen
            Application.DoEvents()
        Finally
            Thread.CurrentThread.CurrentCulture = previous
        End Try
    End Sub

End Class
