Imports System.Net
Imports System.IO

Public Class FormAutoDownload

#Region "Funzioni e Librerie"
    ''' <summary>
    ''' Declared WithEvents so that its progress and completion events reach the handlers below.
    ''' StartDownloadFromFenviNor replaces it with a new instance for every file, and the handlers
    ''' stay attached because they are bound to the field.
    ''' </summary>
    Private WithEvents DownLoader As WebClient
    ''' <summary>
    ''' This is the archive currently being downloaded, including ".zip". The completion, progress,
    ''' unzip and update routines all read it, so only one download can be tracked at a time.
    ''' </summary>
    Private FileNameToDownload As String
    ''' <summary>
    ''' Holds the TemporaryFile folder under the startup path, with a trailing backslash. It is set
    ''' in FormAutoDownload_Load before any download can start.
    ''' </summary>
    Private FilePathToDownload As String


    Private listFiles As ArrayList
    Private BBLupgrade As ClassBBloggerUpd

    Private FileAggiornati As Boolean

    ''' <summary>
    ''' BtnOk_Click spins on this flag while a file is being processed. Whichever routine ends that
    ''' file's work clears it: a failed or tiny download, UnZipTerminate, AggiornaBBLogger, or a
    ''' failure to start the download.
    ''' </summary>
    Private inProgress As Boolean

    ''' <summary>
    ''' Holds the result of parsing one server line. IsUpgrade decides whether the file is offered,
    ''' and fileName is the check-list text, which always ends with " : " and the bare name.
    ''' </summary>
    Structure DBfile
        Dim fileName As String
        Dim IsUpgrade As Boolean
    End Structure

    ''' <summary>
    ''' Downloads the checked items strictly one after another. It starts each download, then pumps
    ''' messages with DoEvents until inProgress is false, so the asynchronous WebClient and unzip
    ''' events can run on the UI thread meanwhile.
    ''' </summary>
    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click

        Cursor = Cursors.WaitCursor
        BtnOk.Enabled = False

        Dim strFileName As String = ""

        ListBox1.Items.Clear()

        For Item As Int16 = 0 To CheckFile.Items.Count - 1

            If CheckFile.GetItemChecked(Item) = True Then

                strFileName = CheckFile.Items.Item(Item).ToString

                ' Keeps only the text after the first colon and the following space. For example,
                ' "File Database ... : DXCC" gives "DXCC", and StartDownloadFromFenviNor then adds
                ' ".zip" to it.
                strFileName = strFileName.Substring(strFileName.IndexOf(":") + 2).Trim

                ' Set before the download starts, so the wait loop below holds even if no progress
                ' event has arrived yet.
                inProgress = True

                StartDownloadFromFenviNor(strFileName)

                Do While inProgress = True
                    Application.DoEvents()
                Loop

            End If

        Next

        ' Restarting Timer1 rebuilds the list, so files that are now up to date drop out of it.
        Timer1.Start()
        BtnOk.Enabled = True
        Cursor = Cursors.Default

    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click

        End

    End Sub

    ''' <summary>
    ''' Parses a line of the form "&lt;NAME&gt;value&lt;...". BB-prefixed libraries and database
    ''' files compare value as a yyyyMMdd date against the local file's modified date. BBLOGGER
    ''' compares value as a number against the exe's assembly version. A missing local file always
    ''' counts as an upgrade. Any parse exception returns the default, with IsUpgrade False.
    ''' </summary>
    Private Function LoadDBfile(arg As String) As DBfile

        LoadDBfile = New DBfile

        Try

            Dim dbName As String = ""
            Dim FileCurr As String = ""
            Dim FileDBa As String = ""
            Dim dateStr As String = ""

            ' The name is the text between the leading character and the first ">".
            dbName = arg.Substring(1, arg.IndexOf(">") - 1)

            dateStr = arg.Substring(arg.IndexOf(">") + 1)

            ' Cuts value at the next "<". A line with no closing "<" throws here and ends up as
            ' not an upgrade.
            dateStr = dateStr.Substring(0, dateStr.IndexOf("<"))

            If dbName.StartsWith("BB") = True Then

                If dbName <> "BBLOGGER" Then
                    FileCurr = Application.StartupPath & "\" & dbName & ".dll"
                    If File.Exists(FileCurr) Then
                        ' Reformats to yyyy/MM/dd so IsDate and Convert.ToDateTime can parse it. A
                        ' value that is not a date leaves the entry unoffered.
                        dateStr = dateStr.Substring(0, 4) & "/" & dateStr.Substring(4, 2) & "/" & dateStr.Substring(6, 2)
                        If IsDate(dateStr) Then
                            ' The local modified time is reduced to its date in the same format,
                            ' so both sides compare as whole days.
                            FileDBa = FileDateTime(FileCurr).ToString("yyyyMMdd")
                            FileDBa = FileDBa.Substring(0, 4) & "/" & FileDBa.Substring(4, 2) & "/" & FileDBa.Substring(6, 2)
                            Dim DataServer As Date = Convert.ToDateTime(dateStr)
                            Dim DataLocale As Date = Convert.ToDateTime(FileDBa)
                            ' The difference is positive only when the server date is at least one
                            ' calendar day after the local file's date. A file dated the same day
                            ' counts as current.
                            If DateDiff(DateInterval.Day, DataLocale, DataServer, vbSunday) > 0 Then
                                LoadDBfile.IsUpgrade = True
                                LoadDBfile.fileName = "File BBLogger " & BBLupgrade.GetResource("StringFileavl") & " : " & dbName
                            End If

                        End If
                    Else
                        LoadDBfile.IsUpgrade = True
                        LoadDBfile.fileName = "File BBLogger " & BBLupgrade.GetResource("StringFileavl") & " : " & dbName
                    End If
                Else
                    FileCurr = Application.StartupPath & "\" & dbName & ".exe"
                    If File.Exists(FileCurr) Then
                        ' Loads the local exe only to read its FullName, whose second
                        ' comma-separated part is "Version=a.b.c.d".
                        Dim curr As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(FileCurr)
                        Dim ver As Long = Val(curr.FullName.Split(",")(1).Replace("Version=", "").Trim.Replace(".", ""))
                        Dim verServer As Long = Val(dateStr)
                        If verServer > ver Then
                            LoadDBfile.IsUpgrade = True
                            LoadDBfile.fileName = "File BBLogger " & "<" & verServer & "> " & BBLupgrade.GetResource("StringFileavl") & " : " & dbName
                        End If
                    Else
                        LoadDBfile.IsUpgrade = True
                        LoadDBfile.fileName = "File BBLogger" & BBLupgrade.GetResource("StringFileavl") & " : " & dbName
                    End If
                End If

            Else

                dateStr = dateStr.Substring(0, 4) & "/" & dateStr.Substring(4, 2) & "/" & dateStr.Substring(6, 2)
                If IsDate(dateStr) = True Then
                    ' MANAGER and DXCC are looked up in FilesDatabase and every other name in
                    ' FilesAward. This matches where UnZipTerminate moves the extracted file.
                    If dbName = "MANAGER" OrElse dbName = "DXCC" Then
                        FileCurr = Application.StartupPath & "\" & "FilesDatabase" & "\" & dbName & ".mdb"
                    Else
                        FileCurr = Application.StartupPath & "\" & "FilesAward" & "\" & dbName & ".mdb"
                    End If
                    If File.Exists(FileCurr) Then
                        FileDBa = FileDateTime(FileCurr).ToString("yyyyMMdd")
                        FileDBa = FileDBa.Substring(0, 4) & "/" & FileDBa.Substring(4, 2) & "/" & FileDBa.Substring(6, 2)
                        Dim DataServer As Date = Convert.ToDateTime(dateStr)
                        Dim DataLocale As Date = Convert.ToDateTime(FileDBa)
                        If DateDiff(DateInterval.Day, DataLocale, DataServer, vbSunday) > 0 Then
                            LoadDBfile.IsUpgrade = True
                            LoadDBfile.fileName = "File Database " & BBLupgrade.GetResource("StringFileavl") & " : " & dbName
                        End If
                    Else
                        LoadDBfile.IsUpgrade = True
                        LoadDBfile.fileName = "File Database " & BBLupgrade.GetResource("StringFileavl") & " : " & dbName
                    End If
                End If

            End If

        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Gestione Form"

    ''' <summary>
    ''' Creates the helper, sets the localized captions, makes sure TemporaryFile and FilesAward
    ''' exist, then starts Timer1 so the list is built by the tick handler.
    ''' </summary>
    Private Sub FormAutoDownload_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        BBLupgrade = New ClassBBloggerUpd

        Me.Text = BBLupgrade.GetResource("String2")
        LblTitoloagg.Text = BBLupgrade.GetResource("String3")
        BtnCancel.Text = BBLupgrade.GetResource("Btnannulla")
        LblTitoloScelta.Text = BBLupgrade.GetResource("String4")

        Cursor = Cursors.WaitCursor

        DownLoader = New WebClient

        PBprogress.Value = 0

        'Directory temporanea
        FilePathToDownload = Application.StartupPath & "\" & "TemporaryFile\"
        If IO.Directory.Exists(FilePathToDownload) = False Then
            IO.Directory.CreateDirectory(FilePathToDownload)
        End If

        'Contiene gli award
        Dim TPath As String = Application.StartupPath & "\" & "FilesAward\"
        If IO.Directory.Exists(TPath) = False Then
            IO.Directory.CreateDirectory(TPath)
        End If

        Timer1.Start()


    End Sub

    ''' <summary>
    ''' Works as a one-shot: it stops itself, then fills CheckFile with the upgradable entries from
    ''' UploadInfo, each checked by default. The form closes with a message when the network is
    ''' unavailable or when nothing needs updating.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Timer1.Stop()

        BtnOk.Enabled = False

        CheckFile.Items.Clear()

        If ReteDisponibile() Then

            Dim elenc() As String
            ' Splits on CR only; Trim below removes any LF left at the start of a line. Only lines
            ' starting with "<" are parsed.
            elenc = BBLupgrade.UploadInfo.Split(vbCr)

            Dim FileDB As DBfile = New DBfile

            For i As Int16 = 0 To elenc.Length - 1
                If elenc(i).Trim <> "" Then
                    If elenc(i).Trim.StartsWith("<") Then
                        FileDB = LoadDBfile(elenc(i).Trim)
                        If FileDB.IsUpgrade = True Then
                            CheckFile.Items.Add(FileDB.fileName, True)
                        End If
                    End If
                End If
            Next

            If CheckFile.Items.Count = 0 Then
                MsgBox(BBLupgrade.GetResource("String1"), vbInformation)
                Me.Close()
            End If

        Else

            MsgBox(BBLupgrade.GetResource("MsgNoRete"), vbCritical)
            Me.Close()

        End If

        BtnOk.Enabled = True

        Cursor = Cursors.Default

    End Sub

#End Region

#Region "Evento completamento Download"

    ''' <summary>
    ''' The archive first lands in the startup folder. On error the partial file is deleted and the
    ''' error rethrown into the Catch, which logs it to ListBox1 and releases the wait loop. Files
    ''' of 1000 bytes or less are deleted silently. Larger files are moved to the temp folder and
    ''' unzipped, and inProgress stays set until UnZipTerminate runs.
    ''' </summary>
    Private Sub DownLoader_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles DownLoader.DownloadFileCompleted

        Try

            Dim percorso As String = Application.StartupPath & "\" & FileNameToDownload
            Dim fileName As String = FilePathToDownload & FileNameToDownload

            If e.Error IsNot Nothing Then
                File.Delete(percorso)
                Throw e.Error
            End If

            ' Removes any earlier copy from the temp folder so the Move below does not fail on an
            ' existing target.
            If File.Exists(fileName) = True Then
                File.Delete(fileName)
            End If

            If File.Exists(percorso) = True Then

                Dim fInfo1 As FileInfo = New FileInfo(percorso)

                If fInfo1.Length > 1000 Then

                    IO.File.Move(percorso, fileName)
                    Dim dcz As ClassZIP = New ClassZIP
                    ' UnZipTerminate, reached through unzipComplete, is what clears inProgress on
                    ' this path.
                    AddHandler dcz.unzipComplete, AddressOf UnZipTerminate
                    dcz.Uncompress(fileName, FilePathToDownload)

                Else

                    IO.File.Delete(percorso)
                    PBprogress.Value = 0
                    LblInfo2.Text = ""
                    inProgress = False

                End If

            Else

                inProgress = False

            End If

        Catch ex As Exception

            ListBox1.Items.Add(FileNameToDownload & " > " & ex.Message)
            PBprogress.Value = 0
            LblInfo2.Text = ""
            inProgress = False

        End Try


    End Sub


    Private Sub DownLoader_DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles DownLoader.DownloadProgressChanged

        Try

            ' Keeps the flag set while bytes arrive.
            inProgress = True

            LblInfo2.Text = BBLupgrade.GetResource("StrDownIncorso") & "  >> " & FileNameToDownload & " ... " & e.ProgressPercentage & " %"
            PBprogress.Value = e.ProgressPercentage

        Catch ex As Exception

            PBprogress.Value = 0
            LblInfo2.Text = ""
            inProgress = False

        End Try


    End Sub

    ''' <summary>
    ''' Expects the archive to have produced NAME.mdb in the temp folder and routes it by name
    ''' prefix. BB names go to AggiornaBBLogger; others replace the copy in FilesDatabase or
    ''' FilesAward. Award files are counted before and after the replacement to report the
    ''' difference. The temp folder is then emptied and the wait loop released.
    ''' </summary>
    Private Sub UnZipTerminate()

        Dim strMsg As String = ""

        Try

            ' For example, "DXCC.zip" becomes "DXCC", which is used for the .mdb names and the
            ' Select Case below.
            Dim strFileAgg As String = FileNameToDownload.Replace(".zip", "")
            Dim percorso As String = Application.StartupPath & "\" & "TemporaryFile" & "\"

            Dim sorgente As String = percorso & strFileAgg & ".mdb"
            Dim destinazione As String
            Dim NoRecord As Long = 0
            Dim NoRecordNew As Long = 0

            LblInfo2.Text = BBLupgrade.GetResource("StrDownloadCompl")
            PBprogress.Value = 0

            If strFileAgg.StartsWith("MANAGER") = True Or strFileAgg.StartsWith("DXCC") = True Then
                destinazione = Application.StartupPath & "\" & "FilesDatabase" & "\" & strFileAgg & ".mdb"
            ElseIf strFileAgg.StartsWith("BB") = True Then
                'Aggiornamento BBLogger
                AggiornaBBLogger()
                ' Leaving here skips the cleanup below, because AggiornaBBLogger empties the temp
                ' folder and clears inProgress itself.
                Exit Sub
            Else
                destinazione = Application.StartupPath & "\" & "FilesAward" & "\" & strFileAgg & ".mdb"
            End If

            If File.Exists(sorgente) Then

                If File.Exists(destinazione) Then
                    ' The old record count must be read before the file is deleted, since after
                    ' the move only the new file exists.
                    NoRecord = BBLupgrade.GetRecordCountAward(strFileAgg)
                    File.Delete(destinazione)
                    Threading.Thread.Sleep(1000)
                End If

                File.Move(sorgente, destinazione)

                Select Case strFileAgg

                    Case "MANAGER"

                        strMsg = BBLupgrade.GetResource("StrAggFilecompletato") & " > " & strFileAgg

                        BBLupgrade.LoadPersonalManager()
                    Case "DXCC"

                        strMsg = BBLupgrade.GetResource("StrAggFilecompletato") & " > " & strFileAgg

                    Case Else

                        NoRecordNew = BBLupgrade.GetRecordCountAward(strFileAgg)

                        strMsg = BBLupgrade.GetResource("StrAggFilecompletato") & " > " & strFileAgg

                        ' The gain is shown only when both counts are positive. For example, 120
                        ' before and 135 after reports 15 and a total of 135.
                        If NoRecord > 0 And NoRecordNew > 0 Then
                            strMsg = strMsg & Space(1) & BBLupgrade.GetResource("String5")
                            strMsg = strMsg & Space(1) & (NoRecordNew - NoRecord) & Space(1)
                            strMsg = strMsg & BBLupgrade.GetResource("String6") & " : " & NoRecordNew
                        End If

                End Select

                ListBox1.Items.Add(strMsg)

            End If

            ' Empties the temp folder so the next archive's extraction starts without leftovers.
            destinazione = Application.StartupPath & "\" & "TemporaryFile" & "\"
            For Each FileDel As String In IO.Directory.GetFiles(destinazione)
                IO.File.Delete(FileDel)
            Next

        Catch ex As Exception

            ListBox1.Items.Add(FileNameToDownload & " > " & ex.Message)

        End Try

        LblInfo2.Text = ""
        PBprogress.Value = 0

        inProgress = False

    End Sub

    ''' <summary>
    ''' Kills a running "bblogger" process, renames the current exe or dll to a timestamped backup,
    ''' and copies the new file from the temp folder. If the copy fails while the backup exists, the
    ''' backup is copied back over the target and the error is rethrown to be logged. For BBLOGGER
    ''' the application ends after cleanup.
    ''' </summary>
    Private Sub AggiornaBBLogger()

        Dim msg As String = ""

        Try

            Dim strFileAgg As String = FileNameToDownload.Replace(".zip", "")
            Dim FileDel As String = ""

            Dim Sorgente As String = ""
            Dim Destinazione As String
            Dim DestinazioneDel As String

            Dim RunningProc() As Process = Process.GetProcessesByName("bblogger")
            ' The process is killed only when exactly one instance is found; with none or several,
            ' nothing is killed.
            If RunningProc.Length = 1 Then
                RunningProc(0).Kill()
            End If

            If strFileAgg = "BBLOGGER" Then

                Sorgente = Application.StartupPath & "\" & "TemporaryFile" & "\" & strFileAgg & ".exe"
                Destinazione = Application.StartupPath & "\" & strFileAgg & ".exe"
                ' RenameFile takes a bare name, so the backup stays in the startup folder as NAME_
                ' followed by yyyyMMddHHmm and the extension.
                DestinazioneDel = strFileAgg & "_" & Now.ToString("yyyyMMddHHmm") & ".exe" 'ESTENSIONE modificata ver. 20180909.15

            Else

                Sorgente = Application.StartupPath & "\" & "TemporaryFile" & "\" & strFileAgg & ".dll"
                Destinazione = Application.StartupPath & "\" & strFileAgg & ".dll"
                DestinazioneDel = strFileAgg & "_" & Now.ToString("yyyyMMddHHmm") & ".dll"

            End If

            If File.Exists(Sorgente) Then

                If File.Exists(Destinazione) Then
                    My.Computer.FileSystem.RenameFile(Destinazione, DestinazioneDel)
                    Threading.Thread.Sleep(1000)
                End If

                Try
                    File.Copy(Sorgente, Destinazione)
                Catch When File.Exists(Application.StartupPath & "\" & DestinazioneDel)
                    File.Copy(Application.StartupPath & "\" & DestinazioneDel, Destinazione, True)
                    Throw
                End Try

                msg = BBLupgrade.GetResource("StrAggFilecompletato") & " > " & strFileAgg

                ListBox1.Items.Add(msg)

            End If

            Sorgente = Application.StartupPath & "\" & "TemporaryFile" & "\"

            For Each FileDel In IO.Directory.GetFiles(Sorgente)
                IO.File.Delete(FileDel)
            Next

            ' End terminates the whole application at once, so for BBLOGGER the label reset and
            ' inProgress reset after the Try never run.
            If strFileAgg = "BBLOGGER" Then
                'Termina processo corrente x consentire copia BBLogger.exe
                'ver. 20190102.1
                End
            End If

        Catch ex As Exception

            ListBox1.Items.Add(FileNameToDownload & " > " & ex.Message)

        End Try

        LblInfo2.Text = ""
        PBprogress.Value = 0

        inProgress = False

    End Sub

#End Region

#Region "Avvio Download"

    ''' <summary>
    ''' Disposes the previous WebClient and assigns a new one to the WithEvents field, so the
    ''' handlers are bound to the new instance. The base address comes from the UpdateFilesUrl key
    ''' of MainConfiguration and is simply concatenated with the file name, so it must end with a
    ''' slash.
    ''' </summary>
    Private Sub StartDownloadFromFenviNor(ParFileNameToDownload As String)

        Try

            If DownLoader IsNot Nothing Then
                DownLoader.Dispose()
            End If

            FileNameToDownload = ParFileNameToDownload & ".zip"

            PBprogress.Value = 0

            DownLoader = New WebClient

            Dim UpdateFilesUrl As String = LeggeFileIniBBLogger("MainConfiguration", "UpdateFilesUrl")
            ' An empty setting falls back to the built-in base address.
            If UpdateFilesUrl = "" Then UpdateFilesUrl = "https://www.updates.example/upd/"
            ' The download target is the startup folder; DownLoader_DownloadFileCompleted later
            ' moves the file into the temp folder.
            Dim Uri As System.Uri = New System.Uri(UpdateFilesUrl & FileNameToDownload)

            'Avvio download sul direttorio dell'applicazione
            'Nella sub di completamento download avverà la copia del file sulla directory dedicata.

            DownLoader.DownloadFileAsync(Uri, Application.StartupPath & "\" & FileNameToDownload)

        Catch ex As Exception

            ' A failure to start, such as a malformed URI, clears the flag so the loop in
            ' BtnOk_Click moves on to the next checked item.
            LblInfo2.Text = ""
            BtnOk.Enabled = True
            inProgress = False
            MsgBox(BBLupgrade.GetResource("MsgNoRete"), vbCritical)

        End Try

    End Sub

#End Region

End Class
