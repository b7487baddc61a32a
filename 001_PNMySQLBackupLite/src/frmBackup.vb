' Runs a one-shot MySQL backup or restore, chosen by a single pipe-separated command-line
' argument, and then closes the form. On load it reads the server login and a map of twenty .MDB
' names to schema names from hw2000.ini, one level above the startup folder. It then starts a
' background worker for Export or Import, while a 5 ms timer copies the shared StatusText into the
' status label. Export takes the databases listed in TmpDBs.xml and the tables named for them in
' hwExternDBs.xml, keeps only tables with a utf8 collation, rotates numbered backup subfolders
' once and writes one .sql file per database with MySqlBackup, optionally after logging in to a
' UNC share. Import raises the server's global max_allowed_packet, loads each listed .sql file
' into one schema and restores the old limit afterwards, and failures are written to Error.txt
' beside the executable.
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.IO.Compression
Imports UNCAccessWithCredentials
Public Class frmBackup

    ''' <summary>
    ''' Login values read from hw2000.ini in Load; every connection string in this class is built
    ''' from them by plain concatenation.
    ''' </summary>
    Dim Server As String = String.Empty
    Dim User As String = String.Empty
    Dim PW As String = String.Empty
    Dim Port As String = String.Empty
    ''' <summary>
    ''' Keyed by the .MDB names of the application's databases (e.g., "DATEN.MDB") and valued with
    ''' the MySQL schema name from the SQLServerKataloge section; looking up a name that Load did
    ''' not add raises KeyNotFoundException in DoExport.
    ''' </summary>
    Dim DB_List As New Dictionary(Of String, String)
    ''' <summary>
    ''' Per-database working lists, cleared at the start of each DoExport iteration: utf8 tables to
    ''' export, and tables left out because their collation is not utf8.
    ''' </summary>
    Dim listTables As New List(Of String)
    Dim listErrorTables As New List(Of String)

    ''' <summary>
    ''' SuccessExport is overwritten for each database; FailedExport is set by any database that
    ''' could not be read or exported, so the final message reports a failure even when a later
    ''' database succeeds.
    ''' </summary>
    Dim SuccessExport As Boolean = False
    Dim FailedExport As Boolean = False
    ''' <summary>
    ''' Filled from TmpDBs.xml before the export worker starts; an empty list makes DoExport return
    ''' at once without any final message.
    ''' </summary>
    Dim DB_List_ToExport As New List(Of String)

    ''' <summary>
    ''' Root backup folder from the command line; DoExport replaces it with its "\0" subfolder after
    ''' rotation.
    ''' </summary>
    Dim ExportFolder As String = String.Empty
    Dim ImportFiles As String = String.Empty
    ''' <summary>
    ''' Written by the worker threads and read only by Timer1_Tick, which is how progress text
    ''' reaches the label without the workers touching the control.
    ''' </summary>
    Dim StatusText As String = String.Empty
    Dim AppAccess As String = String.Empty
    ''' <summary>
    ''' Number of numbered backup subfolders to keep, the third field of an Export argument.
    ''' </summary>
    Dim ExportFolderCount As Integer
    Dim Action As String = String.Empty
    Dim ImportDB As String = String.Empty

    ''' <summary>
    ''' UNC share login, fields four to seven of an Export argument; used only when UNC_Using is
    ''' True.
    ''' </summary>
    Dim UNC_Path As String = String.Empty
    Dim UNC_User As String = String.Empty
    Dim UNC_PW As String = String.Empty
    Dim UNC_Domain As String = String.Empty
    Dim UNC_Using As Boolean = False

    ''' <summary>
    ''' Packet limit for Import in MB, the ninth field of an Import argument; 0 means 100 MB.
    ''' </summary>
    Dim max_AllowedPacket As Long


    Private Sub frmBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Argument parsing must run first, because Action, the folders and the UNC data it fills
        ' decide which branch below runs.
        If GetCommandLines() = True Then

            ' hw2000.ini sits in the parent of the startup folder, e.g., a startup folder
            ' C:\HW\Tools gives C:\HW\hw2000.ini.
            If IO.File.Exists(getHandwerkDirectory & "\hw2000.ini") = True Then

                Dim ConfigFile As New ConfigFile(getHandwerkDirectory & "\hw2000.ini")
                Dim SQLServerAktivierung As String

                SQLServerAktivierung = ConfigFile.ReadValue("SQLServer", "Aktiviert", "", 1024)

                ' Only the exact text "-1" counts as active; any other value ends the run with a
                ' message.
                If SQLServerAktivierung = "-1" Then

                    Me.Server = ConfigFile.ReadValue("SQLServer", "Server", "", 1024)
                    Me.Port = ConfigFile.ReadValue("SQLServer", "Port", "", 1024)
                    Me.User = ConfigFile.ReadValue("SQLServer", "User", "", 1024)
                    Me.PW = ConfigFile.ReadValue("SQLServer", "PASSWORD", "", 1024)

                    ' Dictionary.Add throws on a duplicate key, so each .MDB name may appear only
                    ' once here.
                    DB_List.Add("ADRESSEN.MDB", ConfigFile.ReadValue("SQLServerKataloge", "adressen", "", 1024))
                    DB_List.Add("DATEN.MDB", ConfigFile.ReadValue("SQLServerKataloge", "daten", "", 1024))
                    DB_List.Add("WARTUNG.MDB", ConfigFile.ReadValue("SQLServerKataloge", "wartung", "", 1024))
                    DB_List.Add("LAGER.MDB", ConfigFile.ReadValue("SQLServerKataloge", "lager", "", 1024))
                    DB_List.Add("ANGEBOT.MDB", ConfigFile.ReadValue("SQLServerKataloge", "angebot", "", 1024))
                    DB_List.Add("ARBEIT.MDB", ConfigFile.ReadValue("SQLServerKataloge", "arbeit", "", 1024))
                    DB_List.Add("AUFTRAG.MDB", ConfigFile.ReadValue("SQLServerKataloge", "auftrag", "", 1024))
                    DB_List.Add("BARVERK.MDB", ConfigFile.ReadValue("SQLServerKataloge", "barverk", "", 1024))
                    DB_List.Add("BESTELL.MDB", ConfigFile.ReadValue("SQLServerKataloge", "bestell", "", 1024))
                    DB_List.Add("BLGEINST.MDB", ConfigFile.ReadValue("SQLServerKataloge", "blgeinst", "", 1024))
                    DB_List.Add("GAEB.MDB", ConfigFile.ReadValue("SQLServerKataloge", "gaeb", "", 1024))
                    DB_List.Add("GUTSCHR.MDB", ConfigFile.ReadValue("SQLServerKataloge", "gutschr", "", 1024))
                    DB_List.Add("LIEFERS.MDB", ConfigFile.ReadValue("SQLServerKataloge", "liefers", "", 1024))
                    DB_List.Add("PACKEN.MDB", ConfigFile.ReadValue("SQLServerKataloge", "packen", "", 1024))
                    DB_List.Add("PROJEKT.MDB", ConfigFile.ReadValue("SQLServerKataloge", "projekt", "", 1024))
                    DB_List.Add("RECHNUNG.MDB", ConfigFile.ReadValue("SQLServerKataloge", "rechnung", "", 1024))
                    DB_List.Add("BRIEFE.MDB", ConfigFile.ReadValue("SQLServerKataloge", "briefe", "", 1024))
                    DB_List.Add("SET.MDB", ConfigFile.ReadValue("SQLServerKataloge", "set", "", 1024))
                    DB_List.Add("HWSYSTEM.MDB", ConfigFile.ReadValue("SQLServerKataloge", "hwsystem", "", 1024))
                    DB_List.Add("MATERIAL.MDB", ConfigFile.ReadValue("SQLServerKataloge", "material", "", 1024))

                    ConfigFile = Nothing

                    Select Case Me.Action

                        Case "Export"

                            ' Both XML files live in the TEMP folder found by getTempDirectory;
                            ' export cannot choose databases or tables without them.
                            If IO.File.Exists(getTempDirectory() & "\TmpDBs.xml") = False Then
                                MessageBox.Show("TmpDBs.xml wurde nicht gefunden. Vorgang wird abgebrochen.")
                                Me.Close()
                                Exit Sub
                            End If

                            If IO.File.Exists(getTempDirectory() & "\hwExternDBs.xml") = False Then
                                MessageBox.Show("hwExternDBs.xml wurde nicht gefunden. Vorgang wird abgebrochen.")
                                Me.Close()
                                Exit Sub
                            End If

                            ' The database list is filled on the UI thread before the worker
                            ' starts, so the worker only reads it.
                            Me.FillListDB_ToExport()
                            ' The timer polls StatusText every 5 ms; the marquee bar shows
                            ' activity because no percentage is reported.
                            Me.Timer1.Interval = 5
                            Me.Timer1.Start()
                            Me.ProgressBar1.Visible = True
                            Me.ProgressBar1.Style = ProgressBarStyle.Marquee
                            Me.ProgressBar1.MarqueeAnimationSpeed = 27
                            Me.BackgroundWorker1.RunWorkerAsync()

                        Case "Import"

                            Me.Timer1.Interval = 5
                            Me.Timer1.Start()
                            Me.ProgressBar1.Visible = True
                            Me.ProgressBar1.Style = ProgressBarStyle.Marquee
                            Me.ProgressBar1.MarqueeAnimationSpeed = 27
                            Me.BackgroundWorker2.RunWorkerAsync()

                        ' An unknown or empty action closes the form without doing any work.
                        Case Else
                            Me.Close()
                    End Select


                Else
                    MessageBox.Show("MySQL ist nicht aktiv.")
                    Me.Close()
                End If



            Else
                WriteErrorLog("HW2000.ini wurde nicht gefunden beim Laden")
                Me.Close()
            End If
        Else
            WriteErrorLog("CommandLines haben beim Laden einen Fehler verursacht")
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Reads the TmpDBs table of TmpDBs.xml into a DataSet and adds each row's DBName, an .MDB name
    ''' that must be a key of DB_List. A missing file leaves the list empty; a missing table or
    ''' column, or a read error, is logged and keeps only the names added up to that point.
    ''' </summary>
    Private Sub FillListDB_ToExport()

        Try

            Dim FI As New FileInfo(Me.getTempDirectory() & "\TmpDBs.xml")

            If FI.Exists = True Then

                Dim DS As New DataSet

                DS.ReadXml(Me.getTempDirectory() & "\TmpDBs.xml")

                For Each DR As DataRow In DS.Tables("TmpDBs").Rows
                    Me.DB_List_ToExport.Add(DR("DBName"))
                Next

            End If

        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the parent of the startup folder, or "" after logging when the startup folder has no
    ''' parent, since Parent is Nothing at a drive root.
    ''' </summary>
    Private Function getHandwerkDirectory() As String

        Dim retAppPath As String

        Try
            Dim dirInfo As New System.IO.DirectoryInfo(System.Windows.Forms.Application.StartupPath)
            Dim dirParent As New System.IO.DirectoryInfo(dirInfo.Parent.FullName)

            retAppPath = dirParent.ToString

        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & " " & ex.StackTrace)
            retAppPath = ""
        End Try

        Return retAppPath

    End Function

    ''' <summary>
    ''' Goes one level further up than getHandwerkDirectory and appends TEMP, e.g., startup
    ''' C:\A\B\Tools gives C:\A\B, whose parent C:\A gives C:\A\TEMP.
    ''' </summary>
    Private Function getTempDirectory() As String

        Dim retAppPath As String

        Try
            Dim dirInfo As New System.IO.DirectoryInfo(Me.getHandwerkDirectory)
            Dim dirParent As New System.IO.DirectoryInfo(dirInfo.Parent.FullName)

            retAppPath = dirParent.ToString & "\TEMP"

        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & " " & ex.StackTrace)
            retAppPath = ""
        End Try

        Return retAppPath

    End Function

    ''' <summary>
    ''' Directory of the entry assembly's file, used as the home of Error.txt.
    ''' </summary>
    Private Function ApplicationPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
    End Function

    ''' <summary>
    ''' Appends to Error.txt next to the executable. Above 2 MB (2,097,152 bytes) the file is
    ''' renamed with the short date appended ('/' read as '.'), and the time too when that day's
    ''' name is taken, and a new file is started. All exceptions are
    ''' swallowed, so this can be called from catch blocks without raising again.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal ErrorMessage As String)

        Try

            Dim FileN As String

            FileN = ApplicationPath() & "\" & "Error.txt"
            If FileN <> "" Then

                Dim strmFile As FileStream
                Dim strmWriter As StreamWriter

                Dim FI As New IO.FileInfo(FileN)

                If FI.Exists = True Then

                    If FI.Length > (1024 * 1024 * 2) Then

                        Dim fileNameNew As String = FileN & "_" & Now.ToShortDateString.Replace("/", ".")
                        If IO.File.Exists(fileNameNew) Then fileNameNew = fileNameNew & "_" & Format(Now, "HH_mm_ss")

                        FI.MoveTo(fileNameNew)


                    End If

                End If

                ' OpenOrCreate combined with a seek to the end appends to the file; each entry is
                ' a blank line, the current time, the message and a dashed separator line.
                strmFile = New FileStream(FileN, FileMode.OpenOrCreate, FileAccess.Write)

                strmWriter = New StreamWriter(strmFile)
                strmWriter.BaseStream.Seek(0, SeekOrigin.End)

                strmWriter.WriteLine()
                strmWriter.Write(Now())
                strmWriter.Write(" " & ErrorMessage & vbCrLf & "---------------------------------------------------------------------------------------------------------------------------------")

                strmWriter.Close()
                strmFile.Close()

            End If


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Exports each database in DB_List_ToExport to one .sql file. For each database it matches the
    ''' table names listed for it in hwExternDBs.xml against the schema's base tables and rotates
    ''' the backup folders before the first file is written. It records the outcome in SuccessExport
    ''' and FailedExport for the message at the end.
    ''' </summary>
    Private Sub DoExport()

        Try

            If Me.DB_List_ToExport.Count < 1 Then
                Exit Sub
            End If

            Dim Rotated As Boolean = False

            For i As Integer = 0 To Me.DB_List_ToExport.Count - 1

                Me.listTables.Clear()
                Me.listErrorTables.Clear()
                Me.StatusText = "Exportiere Datenbank: " & Me.DB_List_ToExport(i).Replace(".MDB", "")

                Dim DatabaseFolder As String = Me.getHandwerkDirectory() & "\" & Me.AppAccess

                Dim strConn As String

                Dim DS As New DataSet
                ' hwExternDBs.xml is read again for every database; its hwExternDBs table holds
                ' one row per DBName and TdfName pair, naming the tables to back up.
                DS.ReadXml(Me.getTempDirectory() & "\hwExternDBs.xml")

                ' The filter text embeds the .MDB name; when no row matches, no table is collected
                ' and the database is skipped below.
                Dim DRT() As DataRow = DS.Tables("hwExternDBs").Select("DBName = '" & Me.DB_List_ToExport(i) & "'")

                For Each DR As DataRow In DRT

                    ' The schema query runs once per matching row, so the server's table list is
                    ' fetched again for each listed table name.
                    strConn = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & Me.DB_List(Me.DB_List_ToExport(i)) & ";"

                    Dim connTmp As New MySqlConnection(strConn)
                    Dim tmpDT As New DataTable

                    Using connTmp

                        Using cmdTmp As New MySqlCommand("Select table_name, TABLE_COLLATION from information_schema.tables WHERE Table_SCHEMA = @schema AND TABLE_TYPE = 'BASE TABLE'", connTmp)

                            cmdTmp.Parameters.AddWithValue("@schema", Me.DB_List(Me.DB_List_ToExport(i)))

                            Try
                                connTmp.Open()

                                Dim da As New MySqlDataAdapter(cmdTmp)
                                da.Fill(tmpDT)
                                connTmp.Close()

                            Catch ex As Exception
                                ' A failed read is logged and marks the run failed, but it leaves
                                ' tmpDT empty, so this row simply adds no table.
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                Me.FailedExport = True
                            End Try

                        End Using

                    End Using

                    For Each tableRow As DataRow In tmpDT.Rows

                        ' Contains("utf8") also accepts collations such as utf8mb4_general_ci. The
                        ' table name is compared case-insensitively with TdfName, so server tables
                        ' not named in hwExternDBs.xml are never exported.
                        If tableRow("TABLE_COLLATION").ToString.Contains("utf8") = True Then
                            If tableRow("Table_Name").ToString.ToLower = DR("TdfName").ToString.ToLower Then
                                Me.listTables.Add(tableRow("Table_Name").ToString)
                            End If
                        Else
                            If tableRow("Table_Name").ToString.ToLower = DR("TdfName").ToString.ToLower Then
                                Me.listErrorTables.Add(tableRow("Table_Name").ToString)
                            End If
                        End If

                    Next


                Next

                ' A database with no exportable table is skipped, with no file and no message of
                ' its own; one whose tables could not be read makes the final message a failure.
                If Me.listTables.Count < 1 Then
                    Continue For
                Else

                    ' Non-utf8 tables are reported only for a database that also has at least one
                    ' exportable table, because this check sits in the Else branch.
                    If Me.listErrorTables.Count > 0 Then

                        For t As Integer = 0 To Me.listErrorTables.Count - 1
                            WriteErrorLog("Die Tabelle '" & Me.listErrorTables(t) & "' unterstützt keine UTF-8 Zeichenkodierung und kann nicht exportiert werden.")
                        Next

                        ' The message box blocks the worker thread until it is dismissed, so the
                        ' export pauses here.
                        MsgBox("Es konnte/n " & Me.listErrorTables.Count & " Tabelle/n nicht exportiert werden, da keine UTF-8 Zeichenkodierung verwendet wird." & vbNewLine &
                               "Bitte prüfen Sie im Anwendungsverzeichnis die Fehlerdatei")

                    End If

                    Me.StatusText = "Exportiere Datenbank: " & Me.DB_List_ToExport(i).Replace(".MDB", "") & " - " & Me.listTables.Count & " Tabellen"

                    ' Rotation and the switch of ExportFolder to its "\0" subfolder happen only
                    ' for the first database exported, so later databases write into the same folder.
                    If Rotated = False Then

                        CheckSubFolder_AndDelete(Me.ExportFolder, Me.ExportFolderCount)
                        Me.ExportFolder = Me.ExportFolder & "\0"
                        Rotated = True

                        ' If the root folder did not exist, CheckSubFolder_AndDelete only logged
                        ' an error; CreateDirectory then builds the root and its "0" subfolder in
                        ' one call.
                        If IO.Directory.Exists(Me.ExportFolder) = False Then
                            IO.Directory.CreateDirectory(Me.ExportFolder)
                        End If

                    End If

                    strConn = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & Me.DB_List(Me.DB_List_ToExport(i)) & "; Connection Timeout=99999 "
                    ' For example, DATEN.MDB becomes DATEN_ followed by the current date and time
                    ' in yyyy_MM_dd_HH_mm form and .sql, so two exports of one database in the
                    ' same minute get the same name.
                    Dim fName As String = Me.ExportFolder & "\" & Me.DB_List_ToExport(i).Replace(".MDB", "") & "_" & Format(Now(), "yyyy_MM_dd") & "_" & Format(Now(), "HH_mm") & ".sql"

                    ' getMySQLVariables returns "" when its query fails, and CInt("") then throws;
                    ' the outer Catch turns that into the end of the whole export loop with
                    ' SuccessExport False.
                    Dim NetWriteTimeout As Integer = CInt(getMySQLVariables(Me.DB_List(Me.DB_List_ToExport(i)), "net_write_timeout"))
                    Dim NetReadTimeout As Integer = CInt(getMySQLVariables(Me.DB_List(Me.DB_List_ToExport(i)), "net_read_timeout"))

                    Using conn As New MySqlConnection(strConn)

                        Using cmd As New MySqlCommand

                            ' MySqlBackup works through this command, which must be given the
                            ' opened connection before ExportToFile.
                            Using bk As New MySqlBackup(cmd)

                                cmd.Connection = conn

                                conn.Open()

                                bk.ExportInfo.ExportTriggers = True
                                bk.ExportInfo.ExportViews = True
                                bk.ExportInfo.ExportEvents = True
                                bk.ExportInfo.ExportFunctions = True
                                bk.ExportInfo.ExportProcedures = True
                                ' Limits the table export to the utf8 tables collected above;
                                ' triggers, views, events, functions and procedures are exported
                                ' as enabled.
                                bk.ExportInfo.TablesToBeExportedList = Me.listTables

                                ' With UNC_Using set, the share login must succeed first. If it
                                ' fails, no file is written for this database and the run is
                                ' marked failed, but later databases are still tried.
                                If Me.UNC_Using = True Then

                                    Using Uncc As New UNCAccessWithCredentials.UNCAccessWithCredentials

                                        If Uncc.NetUseWithCredentials(Me.UNC_Path, Me.UNC_User, Me.UNC_Domain, Me.UNC_PW) = True Then

                                            Try
                                                bk.ExportToFile(fName)
                                                Me.SuccessExport = True
                                            Catch myEx As Exception
                                                Me.WriteErrorLog(myEx.Message & "_" & myEx.StackTrace)
                                                MsgBox(myEx.Message)
                                                Me.SuccessExport = False
                                                Me.FailedExport = True
                                            End Try

                                        Else
                                            Me.WriteErrorLog("Backup konnte nicht gestartet werden. UNC-Anmeldung ist fehlgeschlagen")
                                            MsgBox("Backup konnte nicht gestartet werden. UNC-Anmeldung ist fehlgeschlagen")
                                            Me.SuccessExport = False
                                            Me.FailedExport = True
                                        End If

                                    End Using


                                Else
                                    Try
                                        bk.ExportToFile(fName)
                                        Me.SuccessExport = True
                                    Catch myEx As Exception
                                        Me.WriteErrorLog(myEx.Message & "_" & myEx.StackTrace)
                                        MsgBox(myEx.Message)
                                        Me.SuccessExport = False
                                        Me.FailedExport = True
                                    End Try
                                End If


                                conn.Close()

                            End Using

                        End Using

                    End Using


                End If

            Next

        Catch ex As Exception
            ' An exception outside the inner catches stops the loop for the remaining databases;
            ' FailedExport is not set here, but SuccessExport False is enough to produce the
            ' failure message.
            Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
            Me.SuccessExport = False
        End Try

        ' When every database was skipped for having no exportable table, SuccessExport is still
        ' False and the failure message is shown.
        If Me.SuccessExport = True AndAlso Me.FailedExport = False Then
            MsgBox("Export der Daten erfolgreich abgeschlossen")
        Else
            MsgBox("Export der Daten war nicht erfolgreich")
        End If

    End Sub

    ''' <summary>
    ''' Makes room for a new backup by deleting the oldest numbered subfolders of Folder, shifting
    ''' the rest up by one and then creating an empty "0". With MaxNumberOfSubFolders 3 and folders
    ''' 0, 1 and 2, folder "2" reaches Count 3 and is deleted, then "1" moves to "2", "0" moves to
    ''' "1" and a new "0" is created. Any error is logged, and the steps after it are skipped.
    ''' </summary>
    Private Sub CheckSubFolder_AndDelete(ByVal Folder As String, ByVal MaxNumberOfSubFolders As Integer)

        Try

            Dim Count As Integer = 0
            Dim ListFoldersToRemove As New List(Of String)
            Dim ListFolders As New List(Of String)

            Dim dinfo As New DirectoryInfo(Folder)


            ' Count starts at 1 for the first folder, so once the limit is reached only the first
            ' Max-1 folders in number order, the newest, are kept; folders whose names are not
            ' numeric come last. The new "0" brings the total back to Max.
            If dinfo.GetDirectories.Count >= MaxNumberOfSubFolders Then

                For Each SubDinfo As DirectoryInfo In dinfo.GetDirectories.OrderBy(Function(d) If(IsNumeric(d.Name), Val(d.Name), Double.MaxValue))

                    Count = Count + 1

                    ' With a limit of 0 or 1, every existing subfolder lands here and is deleted.
                    If Count >= MaxNumberOfSubFolders Then
                        ListFoldersToRemove.Add(SubDinfo.FullName)
                    Else
                        ListFolders.Add(SubDinfo.FullName)
                    End If

                Next

                For Each strFolder As String In ListFoldersToRemove

                    Dim FolderTest As New DirectoryInfo(strFolder)

                    If FolderTest.Exists = True Then
                        FolderTest.Delete(True)
                    End If

                Next

            Else

                ' Below the limit nothing is deleted, and every subfolder is shifted.
                For Each SubDinfo As DirectoryInfo In dinfo.GetDirectories
                    ListFolders.Add(SubDinfo.FullName)
                Next

            End If

            ' The list is sorted as full-path strings and walked from its end, so normally a
            ' folder's next number has been vacated before it moves. A folder that still finds its
            ' next number taken keeps counting up to the first free number.
            ListFolders.Sort()

            For i As Integer = ListFolders.Count - 1 To 0 Step -1

                Dim subFolder As New DirectoryInfo(ListFolders(i))
                Dim Folder_Name As String = subFolder.Name


                ' Folders with non-numeric names are never renamed, but they count toward the
                ' limit and, being ordered last, are the first deleted.
                If IsNumeric(Folder_Name) = True Then

                    Dim Folder_Name_Number As Integer = Convert.ToInt32(Folder_Name)
                    Dim Done As Boolean = False

                    Do Until Done = True

                        Folder_Name_Number = Folder_Name_Number + 1

                        Dim subFolder_Renumber As New DirectoryInfo(ListFolders(i))
                        If IO.Directory.Exists(Folder & "\" & Folder_Name_Number) = False Then
                            subFolder_Renumber.MoveTo(Folder & "\" & Folder_Name_Number)
                            Done = True
                        End If

                    Loop

                End If

            Next

            ' Also created by DoExport; CreateDirectory raises no error if "0" already exists.
            IO.Directory.CreateDirectory(Folder & "\" & "0")


        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Parses the second command-line element, a pipe-separated string: Action|folder or
    ''' files|count or database|UNC path|UNC user|UNC password|UNC domain|UNC flag|packet MB. Field
    ''' two is the backup folder for Export or the ';'-separated .sql files for Import; field three
    ''' is the folder count for Export or the target schema for Import. Returns False only when
    ''' parsing throws.
    ''' </summary>
    Private Function GetCommandLines() As Boolean

        Try

            ' Element 0 is the executable's own path, so a count of 1 means no argument was given;
            ' elements after the second are ignored.
            If Environment.GetCommandLineArgs.Count <> 1 Then

                Dim acount As Integer

                For Each arg As String In Environment.GetCommandLineArgs

                    Select Case acount
                        Case 1

                            Dim chrArray() As Char = {"|"}
                            Dim ValArray() As String = arg.Split(chrArray)

                            Me.Action = ValArray(0)
                            ' An argument with fewer than nine pipe-separated fields makes one of
                            ' these indexes throw IndexOutOfRangeException, so both actions need
                            ' all nine fields, empty ones included. A non-numeric count or packet
                            ' value fails CInt or CLng in the same way.
                            If ValArray(1) IsNot Nothing Then
                                If Me.Action = "Export" Then Me.ExportFolder = ValArray(1)
                                If Me.Action = "Import" Then Me.ImportFiles = ValArray(1)
                            End If
                            If ValArray(2) IsNot Nothing Then
                                If Me.Action = "Export" Then Me.ExportFolderCount = CInt(ValArray(2))
                                If Me.Action = "Import" Then Me.ImportDB = ValArray(2)
                            End If
                            If ValArray(3) IsNot Nothing Then
                                If Me.Action = "Export" Then Me.UNC_Path = ValArray(3)
                            End If
                            If ValArray(4) IsNot Nothing Then
                                If Me.Action = "Export" Then Me.UNC_User = ValArray(4)
                            End If
                            If ValArray(5) IsNot Nothing Then
                                If Me.Action = "Export" Then Me.UNC_PW = ValArray(5)
                            End If
                            If ValArray(6) IsNot Nothing Then
                                If Me.Action = "Export" Then Me.UNC_Domain = ValArray(6)
                            End If
                            If ValArray(7) IsNot Nothing Then
                                If Me.Action = "Export" Then
                                    ' Only the exact text "Wahr" turns UNC access on.
                                    If ValArray(7) = "Wahr" Then
                                        Me.UNC_Using = True
                                    Else
                                        Me.UNC_Using = False
                                    End If
                                End If
                            End If

                            If ValArray(8) IsNot Nothing Then
                                If Me.Action = "Import" Then
                                    Me.max_AllowedPacket = CLng(ValArray(8))
                                End If
                            End If
                    End Select

                    acount = acount + 1

                Next

            Else
                Me.Close()
            End If

            Return True

        Catch ex As Exception

            Me.WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' When the export worker finishes, whether or not it succeeded, the form closes.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        Me.ProgressBar1.Visible = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs on the UI thread, copying the latest text a worker stored; it keeps running until the
    ''' form closes.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.lblStatus.Text = Me.StatusText
    End Sub

    ''' <summary>
    ''' The worker thread does all export I/O; this Catch only sees what DoExport itself lets
    ''' through.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Try
            Me.DoExport()
        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the export worker there is no Catch here; anything Import lets through reaches
    ''' RunWorkerCompleted, which closes the form either way.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork

        Me.Import()

    End Sub

    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted

        Me.ProgressBar1.Visible = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns the Value column of the first row of SHOW VARIABLES for VarName, which without
    ''' GLOBAL is the new connection's session value. Returns "" when the connection or query fails
    ''' or no such variable exists.
    ''' </summary>
    Private Function getMySQLVariables(ByVal DBName As String, ByVal VarName As String) As String

        Dim strConn As String = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & DBName & ";"
        Dim conn As New MySqlConnection(strConn)
        Dim myDT As New DataTable

        Using conn

            Using cmd As New MySqlCommand("SHOW VARIABLES WHERE Variable_name = @varName", conn)

                cmd.Parameters.AddWithValue("@varName", VarName)

                Try
                    conn.Open()
                    Dim da As MySqlDataAdapter = New MySqlDataAdapter(cmd)
                    da.Fill(myDT)
                    conn.Close()
                Catch ex As Exception
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return ""
                End Try

                If myDT.Rows.Count > 0 Then
                    For Each DRV As DataRow In myDT.Rows
                        Return DRV("Value").ToString()
                    Next
                End If

            End Using

        End Using

        Return ""

    End Function

    ''' <summary>
    ''' Sets the global net_write_timeout and net_read_timeout, in seconds, over one connection. As
    ''' global values they apply to connections opened later, and setting them needs the privilege
    ''' for global variables. Errors are not caught here and reach the caller.
    ''' </summary>
    Private Function SetMySQL_Timeout(ByVal DBName As String, ByVal Write_Timeout As Integer, ByVal Read_Timeout As Integer)

        Dim strConn As String
        strConn = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & DBName & ";"
        Dim conn As New MySqlConnection(strConn)

        Using conn

            conn.Open()
            Dim cmdW As New MySqlCommand("set @@global.net_write_timeout=" & Write_Timeout, conn)
            cmdW.ExecuteNonQuery()
            Dim cmdR As New MySqlCommand("set @@global.net_read_timeout=" & Read_Timeout, conn)
            cmdR.ExecuteNonQuery()

            conn.Close()

        End Using

        Return Nothing

    End Function

    ''' <summary>
    ''' The server evaluates ValueMB*1024*1024, e.g., 100 gives 104857600 bytes. Only connections
    ''' opened afterwards see the new global limit, which is why Import calls this before opening
    ''' its own connection. Failures are logged and swallowed, so the import proceeds with the old
    ''' limit.
    ''' </summary>
    Private Sub Set_MySQL_MaxAllowedPacket(ByVal DBName As String, ByVal ValueMB As Integer)

        Try

            Dim strConn As String
            strConn = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & DBName & ";"

            Dim conn As New MySqlConnection(strConn)

            Using conn

                Using MyCommand As New MySqlCommand

                    MyCommand.Connection = conn

                    conn.Open()
                    MyCommand.CommandText = "SET GLOBAL max_allowed_packet=" & ValueMB & "*1024*1024;"
                    MyCommand.ExecuteNonQuery()
                    conn.Close()

                End Using
            End Using

        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
        End Try

    End Sub

    Private Function Get_MySQL_ShowGlobalVar(ByVal DBName As String, ByVal VarName As String) As String

        Try

            Dim strConn As String
            strConn = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & DBName & ";"

            Dim conn As New MySqlConnection(strConn)

            Dim DT As New DataTable

            Using conn

                Using MyCommand As New MySqlCommand

                    MyCommand.Connection = conn

                    conn.Open()
                    MyCommand.CommandText = "SELECT @@Global." & VarName

                    Dim da As MySqlDataAdapter = New MySqlDataAdapter(MyCommand)
                    da.Fill(DT)

                    conn.Close()

                End Using

            End Using

            If DT.Rows.Count > 0 Then
                For Each dr In DT.Rows
                    Return dr("@@Global." & VarName).ToString()
                Next
            End If

            Return ""

        Catch ex As Exception
            Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Loads each ';'-separated file of ImportFiles into the ImportDB schema with MySqlBackup,
    ''' through one connection that is opened and closed for each file. The global
    ''' max_allowed_packet is raised first so that large statements in the dump are accepted, and
    ''' the previous value is put back in Finally.
    ''' </summary>
    Private Sub Import()

        ' ImpOK is overwritten for each file; ImpFailed is set by any file that fails, so the final
        ' message reports a failure even when a later file succeeds. If no listed file exists,
        ' ImpOK stays False.
        Dim ImpOK As Boolean = False
        Dim ImpFailed As Boolean = False
        Dim MaxAllowedPacketBefore As Integer = 0

        Try

            ' The string result is converted to Integer implicitly; a "" left by a failed read
            ' throws, which skips the whole import and leaves MaxAllowedPacketBefore at 0, so
            ' nothing is restored.
            MaxAllowedPacketBefore = Get_MySQL_ShowGlobalVar(Me.ImportDB, "max_allowed_packet")

            ' A packet field of 0 falls back to 100 MB; the Long is then passed to an Integer
            ' parameter.
            If Me.max_AllowedPacket = 0 Then Me.max_AllowedPacket = 100

            Set_MySQL_MaxAllowedPacket(Me.ImportDB, Me.max_AllowedPacket)

            ' The schema named by ImportDB must already exist, since the connection selects it
            ' when it opens.
            Dim strConn = "server=" & Me.Server & ";port=" & Me.Port & ";user=" & Me.User & ";pwd=" & Me.PW & ";database=" & Me.ImportDB & ";"

            Dim conn As New MySqlConnection(strConn)

            Using conn

                Dim ImportCMD As New MySqlCommand
                ImportCMD.CommandTimeout = 99999

                ' Empty items, e.g., from a trailing ';', are skipped, and files that do not exist
                ' are passed over without a message or failure flag.
                Dim SplitImportFiles() As String = Me.ImportFiles.Split(";")

                For Each fName As String In SplitImportFiles

                    If fName <> "" Then

                        Dim fi As New IO.FileInfo(fName)

                        If fi.Exists = True Then

                            Me.StatusText = "Importiere " & fName & " in die " & Me.ImportDB & " - Datenbank"

                            ' A new MySqlBackup is made for each file but reuses ImportCMD; the
                            ' connection is opened for each file and closed again below even when
                            ' the import throws.
                            Using MySqlB As New MySqlBackup(ImportCMD)

                                ImportCMD.Connection = conn
                                conn.Open()

                                MySqlB.ImportInfo.TargetDatabase = Me.ImportDB
                                MySqlB.ImportInfo.DatabaseDefaultCharSet = "utf8"

                                Try

                                    MySqlB.ImportFromFile(fName)
                                    ImpOK = True

                                Catch ex As Exception
                                    ImpOK = False
                                    ImpFailed = True
                                    MsgBox(ex.Message)
                                    Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
                                End Try
                                ' A non-empty ErrorLogFile is treated as a failure for this file,
                                ' even when ImportFromFile returned normally.
                                If MySqlB.ImportInfo.ErrorLogFile <> "" Then
                                    ImpOK = False
                                    ImpFailed = True
                                    Me.WriteErrorLog(MySqlB.ImportInfo.ErrorLogFile)
                                    MsgBox(MySqlB.ImportInfo.ErrorLogFile)
                                End If
                                conn.Close()

                            End Using

                        End If

                    End If

                Next

            End Using

        Catch ex As Exception
            ImpFailed = True
            MsgBox(ex.Message)
            Me.WriteErrorLog(ex.Message & "_" & ex.StackTrace)
        Finally
            ' Integer division turns bytes back into MB for the setter, which multiplies by
            ' 1024*1024 again. For example, 67108864 \ 1048576 = 64, giving 64 MB. A value that is
            ' not a whole number of MB is rounded down. It is set back after a failure too, unless
            ' the value could not be read at all.
            If MaxAllowedPacketBefore > 0 Then Set_MySQL_MaxAllowedPacket(Me.ImportDB, MaxAllowedPacketBefore \ 1048576)
        End Try

        If ImpOK = True AndAlso ImpFailed = False Then
            MsgBox("Import der Daten ist erfolgreich abgeschlossen")
        Else
            MsgBox("Import der Daten war nicht erfolgreich")
        End If


    End Sub

End Class
