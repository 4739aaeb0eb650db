Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Downloads an update, unpacks it when it is a zip, and starts the resulting installer; the two
''' counters below are shared by the download and extraction loops and are read by
''' updateProgressBar.
''' </summary>
Public Class Downloader

    ''' <summary>
    ''' Bytes handled so far in the current download or extraction; reset to zero at the start of
    ''' each phase.
    ''' </summary>
    Private totalBytesDownloaded As ULong
    ''' <summary>
    ''' Expected size for the current phase; zero means unknown, and updateProgressBar then leaves
    ''' the bar unchanged.
    ''' </summary>
    Private totalFileSize As ULong

    ''' <summary>
    ''' Parameterless signature used to marshal updateProgressBar back onto the UI thread.
    ''' </summary>
    Delegate Sub aDelSub()

    ''' <summary>
    ''' Runs download, then extraction, then launch; if either of the first two yields Nothing it
    ''' shows a message and returns False, otherwise it returns True once the installer process has
    ''' started.
    ''' </summary>
    Function downloadAndInstallURL(ByVal targetURL As String) As Boolean

        Text = My.Application.Info.ProductName + " Downloader"
        ' Repaints before the blocking download so the new caption appears.
        Refresh()
        Dim downloadFilePath As String = downloadURL(targetURL)
        If downloadFilePath Is Nothing Then
            MsgBox("Error download file update.")
            Return False
        End If

        Dim updateInstallerPath As String = extractIfNeeded(downloadFilePath)
        If updateInstallerPath Is Nothing Then
            MsgBox("Error extracting file download.")
            Return False
        End If

        Process.Start(updateInstallerPath)

        Return True

    End Function

    Private Function downloadURL(ByVal targetURL As String) As String

        Dim parts As String() = targetURL.Split("/")
        Dim releaseFilename As String = parts(parts.Length - 1)
        Dim releasePath As String = tempFilePath(releaseFilename)
        If releasePath Is Nothing Then
            Return Nothing
        End If
        ' A stale copy is removed first because FileMode.CreateNew below fails when the file
        ' already exists.
        If (File.Exists(releasePath)) Then
            Try
                File.Delete(releasePath)
            Catch ex As Exception
                MsgBox("There was an error saving the updated version.")
                Return Nothing
            End Try
        End If

        Dim wr As HttpWebResponse = Nothing
        Dim tgtStream As FileStream = Nothing
        Try

            Dim bwr As WebRequest = HttpWebRequest.Create(targetURL)
            bwr.Timeout = 2000
            wr = bwr.GetResponse()

            ' ContentLength is -1 when the server sends no length; clamping it to 0 turns off both
            ' the completeness check and the progress bar.
            totalFileSize = Math.Max(wr.ContentLength, 0)

            Dim dataStream As Stream = wr.GetResponseStream

            totalBytesDownloaded = 0

            tgtStream = New FileStream(releasePath, FileMode.CreateNew)
            ' The array holds 4097 elements, but each read fills at most 4096.
            Dim buffer(4096) As [Byte]
            Dim bytesRead As Integer = dataStream.Read(buffer, 0, 4096)

            Do While bytesRead > 0
                totalBytesDownloaded += bytesRead
                updateProgressBar()

                tgtStream.Write(buffer, 0, bytesRead)
                bytesRead = dataStream.Read(buffer, 0, 4096)

            Loop

            ' Catches a short transfer: a 1000-byte file that stops after 600 bytes throws here,
            ' and the catch deletes the partial file.
            If totalBytesDownloaded < totalFileSize Then
                Throw New IOException("The connection closed before the whole file arrived.")
            End If

            tgtStream.Close()
            dataStream.Close()

        Catch ex As Exception

            MsgBox("Error saving new version.  Error code = " + ex.ToString())
            If tgtStream IsNot Nothing Then tgtStream.Close()
            If wr IsNot Nothing Then wr.Close()
            File.Delete(releasePath)

        End Try

        ' Success is judged by whether the file exists, since the catch deletes it on any failure.
        If (Not File.Exists(releasePath)) Then
            releasePath = Nothing
        End If

        Return releasePath

    End Function

    ' Resolves a file name inside the temp folder; returns Nothing if the
    ' name would place the file outside of it.
    Private Function tempFilePath(ByVal name As String) As String

        ' Normalises the temp folder and ensures a trailing separator, so a sibling folder such as
        ' Temp2 cannot pass the prefix test for Temp.
        Dim baseDir As String = Path.GetFullPath(Path.GetTempPath)
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseDir += Path.DirectorySeparatorChar
        End If
        ' GetFullPath resolves ".." segments or an absolute name; if the result lands outside the
        ' temp folder, the case-insensitive prefix check rejects it.
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, name))
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If
        Return fullPath

    End Function

    Private Sub updateProgressBar()

        ' Called from the download and extraction loops; on a worker thread it re-enters itself
        ' through Invoke and returns.
        If InvokeRequired Then
            Invoke(New aDelSub(AddressOf updateProgressBar))
            Exit Sub
        End If

        If totalFileSize > 0 Then
            ' The fraction times 100 becomes the bar value; 2048 of 8192 bytes gives 0.25, so the
            ' value is 25.
            Dim progress As Double = totalBytesDownloaded / totalFileSize
            progressBar1.Value = progress * 100
        End If

        Refresh()

    End Sub

    ' The downloaded file is assumed to be an compressed installer.  Find and 
    ' return the installer.  If we can't find it, abort and return nothing.
    Private Function extractIfNeeded(ByVal localFile As String) As String

        ' Only a .zip extension leads to extraction; any other file is treated as the installer
        ' itself.
        Dim extension As String = Path.GetExtension(localFile).ToLower
        If (extension <> ".zip") Then
            ' The downloaded file is already an installer.  Done
            Return localFile
        End If

        label1.Text = "Extracting... Please wait."

        ' Extract the one and only file in the zip.  Assumed to be an installer/. patcher.exe
        Dim installerPath As String
        Dim zipStream As New ZipInputStream(File.OpenRead(localFile))
        installerPath = Nothing

        Dim ze As ZipEntry
        ze = zipStream.GetNextEntry()
        Do While Not ze Is Nothing
            extension = Path.GetExtension(ze.Name).ToLower
            ' Takes the first entry whose name ends in .exe and resolves inside the temp folder;
            ' all other entries are skipped.
            If (extension = ".exe") AndAlso tempFilePath(ze.Name) IsNot Nothing Then

                ' found an install / patch file.  Extract it
                installerPath = tempFilePath(ze.Name)
                Dim outStream As FileStream = File.Create(installerPath)
                Dim buffer(2048) As Byte

                ' The shared counters are reused so the progress bar restarts for the extraction
                ' phase.
                totalBytesDownloaded = 0
                Dim bytesRead As Integer = zipStream.Read(buffer, 0, 2048)
                ' The entry size can be -1 when the archive does not record it; clamping to 0
                ' keeps the bar unchanged in that case.
                totalFileSize = Math.Max(ze.Size, 0)

                Do While (bytesRead > 0)
                    outStream.Write(buffer, 0, bytesRead)
                    totalBytesDownloaded += bytesRead
                    updateProgressBar()
                    bytesRead = zipStream.Read(buffer, 0, 2048)
                Loop
                outStream.Close()
                zipStream.Close()
                Exit Do

            End If
            ze = zipStream.GetNextEntry()
        Loop
        zipStream.Close()

        ' If no entry qualified, installerPath is still Nothing, File.Exists returns False for it,
        ' and Nothing is returned.
        If (Not File.Exists(installerPath)) Then
            installerPath = Nothing
        End If

        Return installerPath

    End Function
End Class
