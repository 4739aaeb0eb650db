''' <summary>
''' Checks a URL for a newer version of the running application and, when one is found, shows itself
''' as a modal dialog offering to download it. checkUrlForUpdate reads a text resource whose first
''' line is a version, second line a download link and remaining text release notes.
''' manualUpdateCheck clears any skipped version, runs that check and reports failure or an
''' up-to-date state by message box. The checkbox stores the start-up check preference in settings,
''' and the skip button stores the offered version so later checks stop at it. After the dialog
''' closes, shouldCloseProgram holds what the downloader's install returned.
''' </summary>
Public Class Updater

    Public shouldCloseProgram As Boolean = False
    Public b_updateAvailable As Boolean = False

    Dim downloadURL As String
    Dim newVersionNumStr As String
    Dim checkFailed As Boolean

    Public Sub New()
        ' Read before InitializeComponent because building the checkbox can raise CheckedChanged,
        ' whose handler would save the designer state over this setting.
        Dim saved As Boolean = My.Settings.checkForUpdatesOnStart
        InitializeComponent()
        Me.CheckBox1.Checked = saved
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        My.Settings.checkForUpdatesOnStart = Me.CheckBox1.Checked
        My.Settings.Save()
    End Sub

    Public Function shouldCheckForUpdatesOnStart() As Boolean
        Return My.Settings.checkForUpdatesOnStart
    End Function

    Public Function manualUpdateCheck(ByVal upgradeURL As String) As Boolean
        ' Clears the skipped version so the skip comparison in checkUrlForUpdate cannot stop a
        ' manual check early.
        My.Settings.skipVersionNumber = "0.0.0.0"
        My.Settings.Save()

        b_updateAvailable = False
        ' checkFailed is only ever set in the catch, so it is reset here to keep an earlier
        ' failure from being reported again.
        checkFailed = False
        checkUrlForUpdate(upgradeURL)

        If checkFailed Then
            MsgBox("Could not check for a new version of " & My.Application.Info.ProductName & ".")
        ElseIf b_updateAvailable = False Then
            MsgBox("Your current version " & My.Application.Info.Version.ToString() & " of " & My.Application.Info.ProductName & " is up to date.")
        End If

        Return b_updateAvailable
    End Function

    Public Sub checkUrlForUpdate(ByVal upgradeURL As String)

        Dim updateAvailable As Boolean = False
        Dim reader As System.IO.StreamReader = Nothing
        Try
            Dim client As New System.Net.WebClient()
            Dim stream As System.IO.Stream = client.OpenRead(upgradeURL)
            reader = New System.IO.StreamReader(stream)
            Dim nextLine As String = reader.ReadLine()

            newVersionNumStr = nextLine

            ' Leaves before b_updateAvailable is assigned; the Finally block still closes the
            ' reader.
            If (My.Settings.skipVersionNumber = newVersionNumStr) Then
                'don't do anything
                Exit Sub
            End If

            ' A missing or malformed first line throws here, so the catch sets checkFailed.
            Dim newVersion As New Version(nextLine)

            downloadURL = reader.ReadLine()

            If (downloadURL IsNot Nothing) Then
                Me.btn_downloadNow.Visible = downloadURL.Length > 0
            End If

            If (My.Application.Info.Version.CompareTo(newVersion) < 0) Then
                Me.TextBox1.Text = reader.ReadToEnd()
                updateAvailable = True
            End If

            reader.Close()
            stream.Close()

            b_updateAvailable = updateAvailable

            If (updateAvailable) Then

                Me.TextBox2.Text = "A new version of " & _
                                   My.Application.Info.ProductName & _
                                   " is available.  " & _
                                   "Your current version number is " & _
                                   My.Application.Info.Version.ToString() & _
                                   " and the new version number is " & _
                                   newVersionNumStr & _
                                   ".  Would you like to download and " & _
                                   "install the new version now?"

                ' With no active form the dialog is shown without an owner.
                If Form.ActiveForm Is Nothing Then
                    Me.ShowDialog()
                Else
                    Me.ShowDialog(Form.ActiveForm.ActiveControl)
                End If

            End If
        Catch ex As Exception

            'not successful downloading or installing new version.
            'at start this is not a major problem and something the user does
            'not need to be notified about; a manual check says so
            checkFailed = True

        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub btnDownloadNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_downloadNow.Click

        Dim dwnldr As New Downloader
        dwnldr.Show()
        ' Reached only after downloadAndInstallURL returns, and its result decides
        ' shouldCloseProgram.
        shouldCloseProgram = dwnldr.downloadAndInstallURL(downloadURL)

        Me.Close()
    End Sub

    Private Sub Updater_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Text = My.Application.Info.ProductName & " Updater"

    End Sub

    Private Sub btn_skipVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_skipVersion.Click

        My.Settings.skipVersionNumber = newVersionNumStr
        My.Settings.Save()

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
