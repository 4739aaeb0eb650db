Imports MPUpdater

Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Higher than the version of the assemblies here, so checks against it see a newer version.
    ''' </summary>
    Private Const Newer As String = "999.0.0.0"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own server and port.
    ''' </summary>
    Private ReadOnly server As New LoopbackServer()

    Public Sub New()
        ' Settings saved by one test, such as the skipped version or the start-up box, must not
        ' leak into the next; Dispose resets them again.
        Global.MPUpdater.My.MySettings.Default.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
        Global.MPUpdater.My.MySettings.Default.Reset()
    End Sub

    ' The program that My.Application.Info reports: the running one, or under this runner, which has none, MPUpdater.
    Private Shared ReadOnly Program As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), GetType(Updater).Assembly)
    Private Shared ReadOnly CurrentVersion As String = Program.GetName().Version.ToString()

    ' Until disposed, hands each form of type T that shows to the action, from this thread's message loop.
    Private Shared Function Answer(Of T As Form)(ByVal action As Action(Of T)) As Timer
        ' A Windows Forms Timer ticks on this thread's message loop, so the action only runs while
        ' that loop is pumping, for example inside a modal ShowDialog.
        Dim ticker As New Timer() With {.Interval = 50}
        AddHandler ticker.Tick, Sub()
                                    ' Takes the most recently opened visible form of type T.
                                    Dim form As T = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible)
                                    If form Is Nothing Then Return
                                    ticker.Stop() ' no second answer from the loops that the action runs
                                    action(form)
                                    ' Restarting lets the timer answer later forms, such as a
                                    ' second dialog in the same test.
                                    ticker.Start()
                                End Sub
        ticker.Start()
        Return ticker
    End Function

    ' Until disposed, closes each message box that shows and keeps its text.
    Private Shared Function AnswerMessageBoxes(ByVal said As List(Of String)) As Timer
        Return Answer(Of Form)(Sub(box)
                                   ' Answer(Of Form) matches every form, including the updater
                                   ' dialog, so message boxes are picked out by their type name.
                                   If box.GetType().Name <> "MessageBoxForm" Then Return
                                   ' The shown text is read from the box's non-public msgbox_text
                                   ' field by reflection.
                                   said.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                   box.Close()
                               End Sub)
    End Function

    ' Runs the start-up check; when the dialog shows, clicks the named button. Returns the dialog's texts, or Nothing.
    Private Shared Function Check(ByVal updater As Updater, ByVal url As String, Optional ByVal button As String = "btn_cancel") As String
        Dim shown As String = Nothing
        Using Answer(Of Updater)(Sub(dialog)
                                     ' The dialog's two text boxes are joined by LF; the tests
                                     ' look for the version sentence and the notes inside this
                                     ' string.
                                     shown = dialog.TextBox2.Text & vbLf & dialog.TextBox1.Text
                                     ' Finds the child control by its name and clicks it, which
                                     ' closes the dialog so that checkUrlForUpdate can return.
                                     CType(dialog.Controls(button), Button).PerformClick()
                                 End Sub)
            ' If the check shows no dialog, the timer never fires and shown stays Nothing.
            updater.checkUrlForUpdate(url)
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub StartupCheck_NewerVersion_ShowsTheDialogWithTheNotes()
        Dim updater As New Updater()
        Assert.NotNull(updater.PictureBox1.Image)
        Dim shown As String = Check(updater, server.VersionFile(Newer, "update.zip"))

        Assert.Contains("Your current version number is " & CurrentVersion & " and the new version number is " & Newer, shown)
        Assert.Contains("Faster transfers." & vbLf & "Fewer crashes.", shown)
        Assert.True(updater.b_updateAvailable)
    End Sub

    <Fact>
    Public Sub StartupCheck_SameVersionOrUnreachable_ShowsNothing()
        Dim updater As New Updater()
        ' The version file holds the current version, so no dialog appears and Check returns
        ' Nothing.
        Assert.Null(Check(updater, server.VersionFile(CurrentVersion, "update.zip")))
        Assert.False(updater.b_updateAvailable)

        Dim unreachable As String = server.VersionFile(Newer, "update.zip")
        ' After the server is closed the version file cannot be fetched, and that failure must
        ' also show no dialog.
        server.Dispose()
        Assert.Null(Check(New Updater(), unreachable))
    End Sub

    <Fact>
    Public Sub ManualCheck_ClearsTheSkippedVersion_SaysUpToDate_OrThatItCouldNotCheck()
        Global.MPUpdater.My.MySettings.Default.skipVersionNumber = Newer
        Dim said As New List(Of String)
        Using answerMessages As Timer = AnswerMessageBoxes(said)
            Using Answer(Of Updater)(Sub(dialog) dialog.btn_cancel.PerformClick())
                Assert.True(New Updater().manualUpdateCheck(server.VersionFile(Newer, "update.zip")))
            End Using
            Assert.Equal("0.0.0.0", Global.MPUpdater.My.MySettings.Default.skipVersionNumber)
            Assert.Empty(said)

            ' These two calls give the "up to date" box and then the "could not check" box, in the
            ' order expected below.
            Assert.False(New Updater().manualUpdateCheck(server.VersionFile(CurrentVersion, "update.zip")))
            Assert.False(New Updater().manualUpdateCheck(server.VersionFile("not a version", "update.zip")))
        End Using
        ' The product name comes from the program's AssemblyProductAttribute and appears in both
        ' message texts.
        Dim product As String = Program.GetCustomAttributes(GetType(Reflection.AssemblyProductAttribute), False).Cast(Of Reflection.AssemblyProductAttribute)().First().Product
        Assert.Equal({"Your current version " & CurrentVersion & " of " & product & " is up to date.", "Could not check for a new version of " & product & "."}, said)
    End Sub

    <Fact>
    Public Sub SkipRemindAndStartupBox_SaveWhatTheySay()
        Dim url As String = server.VersionFile(Newer, "update.zip")

        ' Cancel saves nothing, so the next check still shows the dialog.
        Assert.NotNull(Check(New Updater(), url, "btn_cancel"))
        Assert.NotNull(Check(New Updater(), url, "btn_skipVersion"))
        ' Reload reads back the saved settings, proving that Skip saved the version rather than
        ' only setting it in memory.
        Global.MPUpdater.My.MySettings.Default.Reload()
        Assert.Equal(Newer, Global.MPUpdater.My.MySettings.Default.skipVersionNumber)
        Assert.Null(Check(New Updater(), url))

        Dim updater As New Updater()
        ' Unchecking the box alone must save the setting, which a fresh Updater reads after
        ' Reload.
        updater.CheckBox1.Checked = False
        Global.MPUpdater.My.MySettings.Default.Reload()
        Dim reopened As New Updater()
        Assert.False(reopened.shouldCheckForUpdatesOnStart())
        Assert.False(reopened.CheckBox1.Checked)
    End Sub

    ' A stream that cannot seek, so that a zip written into it gives its entry no size.
    Private Class OneWayStream
        Inherits MemoryStream
        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                ' With no seeking, ZipOutputStream cannot go back and patch the entry's header, so
                ' the downloader must handle an entry whose header gives no size.
                Return False
            End Get
        End Property
    End Class

    ' A zip holding Marker.exe, written into the given stream.
    Private Shared Function MarkerZip(ByVal zip As MemoryStream) As Byte()
        Using zipOut As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(zip)
            ' Disposing zipOut writes the end of the archive but leaves the memory stream open for
            ' ToArray.
            zipOut.IsStreamOwner = False
            zipOut.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("Marker.exe"))
            ' Marker.exe must sit beside the test assembly.
            Dim exe As Byte() = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Marker.exe"))
            zipOut.Write(exe, 0, exe.Length)
        End Using
        Return zip.ToArray()
    End Function

    ' Waits up to 30 s for the file that Marker.exe leaves when it runs, then removes it.
    Private Shared Function MarkerRan(ByVal marker As String) As Boolean
        Dim waited As Integer = 0
        ' The loop polls every 100 ms and stops after about 30.1 s.
        Do Until File.Exists(marker) OrElse waited > 30000
            Threading.Thread.Sleep(100)
            waited += 100
        Loop
        MarkerRan = File.Exists(marker)
        ' The file is removed so that the next run within the same test starts without it.
        File.Delete(marker)
    End Function

    <Fact>
    Public Sub DownloadNow_StartsTheExeFromTheZip_OrSaysTheDownloadFailed()
        Dim marker As String = Path.Combine(Path.GetTempPath(), "Marker.exe.ran")
        ' A file left over from an earlier run would make MarkerRan pass without the exe having
        ' run.
        File.Delete(marker)
        server.Files("/update.zip") = MarkerZip(New MemoryStream())

        Dim updater As New Updater()
        Check(updater, server.VersionFile(Newer, "update.zip"), "btn_downloadNow")
        Assert.True(updater.shouldCloseProgram)
        ' The Downloader form stays open after the install, so the test reads its progress bar and
        ' then closes it.
        Dim downloader As Downloader = Application.OpenForms.OfType(Of Downloader)().Last()
        Assert.Equal(100, CType(downloader.Controls("progressBar1"), ProgressBar).Value)
        downloader.Close()
        Assert.True(MarkerRan(marker))

        server.Files("/streamed.zip") = MarkerZip(New OneWayStream())
        ' Here downloadAndInstallURL is called directly and returns True on success.
        Assert.True(New Downloader().downloadAndInstallURL(server.BaseUrl & "streamed.zip"))
        Assert.True(MarkerRan(marker))

        Dim said As New List(Of String)
        Dim failing As New Updater()
        Using AnswerMessageBoxes(said)
            ' missing.zip is not in Files, so the server answers 404 and the download must fail
            ' with a message box.
            Check(failing, server.VersionFile(Newer, "missing.zip"), "btn_downloadNow")
            Assert.False(failing.shouldCloseProgram)
            Assert.Equal("Error download file update.", said.Last())

            ' cut.zip has the same bytes but is served half-sent, so an incomplete body must count
            ' as a failed download.
            server.Files("/cut.zip") = server.Files("/update.zip")
            server.CutShort.Add("/cut.zip")
            Assert.False(New Downloader().downloadAndInstallURL(server.BaseUrl & "cut.zip"))
        End Using
        Assert.Equal("Error download file update.", said.Last())
    End Sub
End Class
