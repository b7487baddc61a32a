' Backs up and restores MySQL databases from a Windows form, using the MySqlBackup helper over
' MySql.Data connections. On load, the connection settings come from hw2000.ini in the parent of
' the startup folder. The server's databases then fill two checkbox lists: ListView2 picks the
' single export source and ListView3 the single import target. Checking an export source loads its
' base tables into ListView1 on BackgroundWorker3, and the tables checked there collect in
' listTables, which limits the export. Export and import each run on their own BackgroundWorker,
' set a success flag, and report it when the worker completes; errors go to Error.txt beside the
' executable.
Imports MySql.Data
Imports MySql.Data.MySqlClient

Imports System.IO
Public Class frmBackup
    Private Server As String
    Private User As String
    Private PW As String
    ''' <summary>
    ''' Name of the checked export database. It is also the default database of every connection
    ''' except the import's, and the schema that ShowTables lists.
    ''' </summary>
    Private Database As String
    Private Port As String
    ''' <summary>
    ''' Name of the database checked in ListView3, used as the default database of the import
    ''' connection.
    ''' </summary>
    Private ImportDatabase As String
    ''' <summary>
    ''' Written by Import on the worker thread and read by BackgroundWorker1_RunWorkerCompleted
    ''' after it ends; SuccessExport pairs the same way with DoExport and BackgroundWorker2.
    ''' </summary>
    Private SuccessImport As Boolean = False
    Private SuccessExport As Boolean = False
    ''' <summary>
    ''' Filled by LoadTables on BackgroundWorker3 and shown in ListView1 when that worker completes.
    ''' </summary>
    Private dtTables As New DataTable
    ''' <summary>
    ''' Names of the tables checked in ListView1, kept up to date by ListView1_ItemCheck; when
    ''' empty, DoExport leaves the table list at the helper's default and the whole database is
    ''' exported.
    ''' </summary>
    Private listTables As New List(Of String)

    Private Sub frmBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ProgressBar1.Visible = False

        ' When the ini file is missing, the lists stay empty and no tooltips are set.
        If File.Exists(getHandwerkDirectory() & "\hw2000.ini") Then

            Dim ConfigDat As New ConfigFile(getHandwerkDirectory() & "\hw2000.ini")
            ' The connection settings are read only when Aktiviert holds "-1"; any other value
            ' leaves the fields unset and only shows the message.
            Dim Mysqlaktiviert As String = ConfigDat.ReadValue("SQLServer", "Aktiviert", "", 1024)
            If Mysqlaktiviert = "-1" Then
                Server = ConfigDat.ReadValue("SQLServer", "Server", "", 1024)
                Port = ConfigDat.ReadValue("SQLServer", "Port", "", 1024)
                User = ConfigDat.ReadValue("SQLServer", "User", "", 1024)
                PW = ConfigDat.ReadValue("SQLServer", "PASSWORD", "", 1024)
                txtServer.Text = Server
                txtPort.Text = Port
                txtUser.Text = User
                txtPW.Text = PW
                ConfigDat = Nothing

                ' Both database lists are filled from the same query result, so the export and
                ' import choices offer the same names.
                Dim dtDatabases As DataTable = ShowDatabases()

                ListView2.View = View.Details
                ListView2.CheckBoxes = True
                ShowDataInLvw(dtDatabases, ListView2)

                ListView3.View = View.Details
                ListView3.CheckBoxes = True
                ShowDataInLvw(dtDatabases, ListView3)

            Else
                MessageBox.Show("MySQL ist nicht aktiv.")
            End If
            ' The tooltips are set whenever the ini file exists, whether or not MySQL is active.
            Dim t As New ToolTip()
            t.AutoPopDelay = 5000
            t.InitialDelay = 1000
            t.ReshowDelay = 500
            t.ShowAlways = True
            t.SetToolTip(btnExport, "Daten exportieren")
            t.SetToolTip(btnImport, "Daten importieren")
            t.SetToolTip(btnExportFile, "Wählen Sie eine SQL-Datei aus in welche exportiert werden soll")
            t.SetToolTip(btnImportFile, "Wählen Sie eine SQL-Datei aus der importiert werden soll")
            t.SetToolTip(btnSelectAll, "Alle Tabellen markieren")
            t.SetToolTip(btnUnselectAll, "Alle Tabellen demarkieren")
            t.SetToolTip(cbTrigger, "Alle Trigger exportieren")
            t.SetToolTip(cbEvents, "Alle Events exportieren")
            t.SetToolTip(cbViews, "Alle Views exportieren")
            t.SetToolTip(cbFunctions, "Alle Functions exportieren")
            t.SetToolTip(cbProcedures, "Alle Procedures exportieren")
            t.SetToolTip(btnSaveConfig, "Connection-String speichern")
        End If


    End Sub
    ''' <summary>
    ''' Runs SHOW DATABASES and returns one row per database in a single column. On any error, the
    ''' full exception text is shown and the empty table is still returned.
    ''' </summary>
    Private Function ShowDatabases() As DataTable
        Dim conn As MySqlConnection
        Dim dt As New DataTable
        ' Built from the fields, not the text boxes, so edited connection values take effect only
        ' after btnSaveConfig_Click copies them over.
        Dim strConn As String = "server=" & Server & ";port=" & Port & ";user=" & User & ";pwd=" & PW & ";database=" & Database & ";"
        conn = New MySqlConnection(strConn)

        Using conn
            Using cmd As MySqlCommand = New MySqlCommand("SHOW DATABASES", conn)
                Try
                    conn.Open()
                    Dim da As MySqlDataAdapter = New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                    conn.Close()
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End Using
        End Using
        Return dt
    End Function
    ''' <summary>
    ''' Lists the base tables of the schema named in Database, passed as a parameter, so views are
    ''' left out. The result has one table_name column, and on error only the message is shown.
    ''' </summary>
    Private Function ShowTables() As DataTable
        Dim conn As MySqlConnection
        Dim dt As New DataTable
        Dim strConn As String = "server=" & Server & ";port=" & Port & ";user=" & User & ";pwd=" & PW & ";database=" & Database & ";"
        conn = New MySqlConnection(strConn)

        Using conn
            Using cmd As MySqlCommand = New MySqlCommand("Select table_name from information_schema.tables WHERE Table_SCHEMA = @schema AND TABLE_TYPE = 'BASE TABLE'", conn)
                cmd.Parameters.AddWithValue("@schema", Database)
                Try
                    conn.Open()
                    Dim da As MySqlDataAdapter = New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                    conn.Close()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using
        End Using
        Return dt
    End Function
    ''' <summary>
    ''' Rebuilds the list from scratch: one header per DataColumn, the first column as item text,
    ''' and the remaining columns as subitems in order. For example, the row (a, b, c) becomes item
    ''' a with subitems b and c.
    ''' </summary>
    Private Sub ShowDataInLvw(data As DataTable, lvw As ListView)
        lvw.View = View.Details
        lvw.GridLines = True
        lvw.Columns.Clear()
        lvw.Items.Clear()
        For Each col As DataColumn In data.Columns
            lvw.Columns.Add(col.ToString)
        Next
        ' A failed query gives a table without columns, and then there is no column to size.
        If lvw.Columns.Count > 0 Then lvw.Columns.Item(0).Width = -2 ' automatische Breite
        For Each dr As DataRow In data.Rows
            Dim lvwItem As ListViewItem = lvw.Items.Add(If(dr(0) IsNot Nothing, dr(0).ToString, ""))
            For i As Integer = 1 To data.Columns.Count - 1
                lvwItem.SubItems.Add(If(dr(i) IsNot Nothing, dr(i).ToString, ""))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns the parent of the startup folder, e.g. C:\Prog for C:\Prog\bin. Any exception, such
    ''' as a root folder having no parent, gives an empty string instead.
    ''' </summary>
    Private Function getHandwerkDirectory() As String
        Try
            Dim WorkingDirectory As String = Application.StartupPath
            Dim dirInfo As New DirectoryInfo(WorkingDirectory)
            Dim dirParent As New DirectoryInfo(dirInfo.Parent.FullName)
            Return dirParent.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Exports to the file in txtExportFile over a connection whose default database is the checked
    ''' export source. It runs on BackgroundWorker2, and the outcome reaches the UI only through
    ''' SuccessExport.
    ''' </summary>
    Private Sub DoExport()
        Try

            Dim strConn As String = "server=" & Server & ";port=" & Port & ";user=" & User & ";pwd=" & PW & ";database=" & Database & ";"
            Dim sFile As String = txtExportFile.Text
            ' Create Sql Connection
            Using conn As New MySqlConnection(strConn)

                ' Create Command
                Using cmd As New MySqlCommand
                    ' Create Backup Helper
                    Using mb As New MySqlBackup(cmd)

                        ' Set Connection
                        cmd.Connection = conn
                        ' Open Connection
                        conn.Open()
                        ' The trigger, view, event, function and procedure options follow their
                        ' checkboxes at the moment the export starts.
                        With mb.ExportInfo
                            .ExportTriggers = cbTrigger.Checked
                            .ExportViews = cbViews.Checked
                            .ExportEvents = cbEvents.Checked
                            .ExportFunctions = cbFunctions.Checked
                            .ExportProcedures = cbProcedures.Checked
                            ' The table list is handed over only when at least one table is
                            ' checked, which matches the whole-database prompt in btnExport_Click.
                            If listTables.Count > 0 Then
                                .TablesToBeExportedList = listTables
                            End If
                        End With
                        ' Export
                        mb.ExportToFile(sFile)
                        ' Close Connection
                        conn.Close()
                        ' Reached only when ExportToFile returns without an exception; any failure
                        ' goes through the Catch, which clears the flag.
                        SuccessExport = True

                    End Using
                End Using
            End Using


        Catch ex As Exception
            MsgBox(ex.Message)
            WriteErrorLog(ex.Message & "_" & ex.StackTrace)
            SuccessExport = False
        End Try
    End Sub

    ''' <summary>
    ''' Folder of the entry executable, where Error.txt is kept.
    ''' </summary>
    Private Function ApplicationPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
    End Function
    ''' <summary>
    ''' Runs the SQL script in txtImportFile against ImportDatabase on BackgroundWorker1, and
    ''' reports the outcome only through SuccessImport.
    ''' </summary>
    Private Sub Import()
        Try

            ' ImportDatabase is the default database here, so script statements that name no
            ' database act on the checked import target.
            Dim strConn As String = "server=" & Server & ";port=" & Port & ";user=" & User & ";pwd=" & PW & ";database=" & ImportDatabase & ";"

            ' Create Sql Connection
            Using conn As New MySqlConnection(strConn)

                ' Create Command
                Using cmd As New MySqlCommand
                    ' MySqlCommand.CommandTimeout is in seconds, so long scripts are not cut off
                    ' by the usual limit.
                    cmd.CommandTimeout = 80000
                    ' Create Restore Helper
                    Using mb As New MySqlBackup(cmd)
                        ' Set Connection
                        cmd.Connection = conn
                        ' Open Connection
                        conn.Open()

                        ' Import From .sql File
                        mb.ImportFromFile(txtImportFile.Text)

                        ' Close Connection
                        conn.Close()
                        SuccessImport = True
                    End Using
                End Using
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
            WriteErrorLog(ex.Message & "_" & ex.StackTrace)
            SuccessImport = False
        End Try
    End Sub
    ''' <summary>
    ''' Appends a timestamped entry to Error.txt beside the executable. Every exception inside is
    ''' swallowed, so logging never interrupts the caller.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal ErrorMessage As String)
        Try
            Dim fname As String = ApplicationPath() & "\Error.txt"
            If fname <> "" Then
                Dim fi As New System.IO.FileInfo(fname)
                If fi.Exists Then
                    ' 2097152 bytes is 2 MiB (2 * 1024 * 1024). A larger log is renamed to
                    ' Error.txt_ followed by the short date ('/' read as '.'), and the time too
                    ' when that day's name is taken, and a new Error.txt is started below.
                    If fi.Length > 2097152 Then
                        Dim newFileName As String = fname & "_" & Now.ToShortDateString.Replace("/", ".")
                        If IO.File.Exists(newFileName) Then newFileName = newFileName & "_" & Format(Now, "HH_mm_ss")
                        fi.MoveTo(newFileName)
                    End If

                End If
                ' OpenOrCreate keeps existing content, and the seek to the end turns the write
                ' into an append.
                Dim fa As New System.IO.FileStream(fname, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
                Dim s As New StreamWriter(fa)
                s.BaseStream.Seek(0, SeekOrigin.End)
                ' Each entry is a blank line, the current time, the message, and a dashed
                ' separator line.
                s.WriteLine()
                s.Write(Now)
                s.Write(" " & ErrorMessage & vbCrLf & _
                       "---------------------------------------------------------------------------------------------------------------------------------")
                s.Close()
                fa.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread; Import catches its own errors, so the completed handler learns
    ''' the outcome from SuccessImport alone.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Import()
    End Sub

    ''' <summary>
    ''' Runs back on the UI thread, where the progress bar and the button can be changed again.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ProgressBar1.Visible = False
        btnImport.Enabled = True
        If SuccessImport = True Then
            MessageBox.Show("Die Datei '" & txtImportFile.Text & "' wurde erfolgreich in die Datenbank '" & ImportDatabase & "' eingelesen.", "Wiederherstellung")
        Else
            MessageBox.Show("Import fehlerhaft unterbrochen")
        End If
    End Sub

    ''' <summary>
    ''' Runs DoExport on the worker thread; like Import, it catches its own errors and sets
    ''' SuccessExport.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        DoExport()
    End Sub

    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        ProgressBar1.Visible = False
        btnExport.Enabled = True
        If SuccessExport = True Then
            MessageBox.Show("Export erfolgreich abgeschlossen")
        Else
            MessageBox.Show("Export fehlerhaft unterbrochen")
        End If
    End Sub

    ''' <summary>
    ''' The checks run in order: a database name, an export file, then a checked database in
    ''' ListView2. The first one that fails shows its message and stops.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        If Database = "" Then
            MessageBox.Show("Es wurde keine Datenbank ausgewählt. Export-Vorgang wird abgebrochen")
        ElseIf txtExportFile.Text = "" Then
            MessageBox.Show("Es wurde keine Export-Datei ausgewählt. Export-Vorgang wird abgebrochen")
        ElseIf ListView2.CheckedItems.Count = 0 Then
            MessageBox.Show("Es wurde keine Datenbank ausgewählt. Export-Vorgang wird abgebrochen")
        Else
            ' With no tables checked, the user must confirm a whole-database backup; No cancels
            ' before anything starts.
            If listTables.Count = 0 Then
                If MessageBox.Show("Es wurden keine Tabellen ausgewählt. Soll die ganze Datenbank gesichert werden", "", MessageBoxButtons.YesNo) = DialogResult.No Then
                    Exit Sub
                End If
            End If
            ProgressBar1.Visible = True
            ProgressBar1.Style = ProgressBarStyle.Marquee
            ProgressBar1.MarqueeAnimationSpeed = 30

            ' Disabled until the export ends, as the worker can't start again while it runs.
            btnExport.Enabled = False
            BackgroundWorker2.RunWorkerAsync()
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the database list and the table list of the current Database in one step, on the
    ''' UI thread rather than on BackgroundWorker3.
    ''' </summary>
    Private Sub btnShowTables_Click(sender As Object, e As EventArgs)
        Dim dtDatabases As DataTable = ShowDatabases()

        ListView2.View = View.Details
        ListView2.CheckBoxes = True
        ShowDataInLvw(dtDatabases, ListView2)

        dtDatabases = ShowTables()

        ListView1.View = View.Details
        ListView1.CheckBoxes = True
        ShowDataInLvw(dtDatabases, ListView1)
    End Sub

    ''' <summary>
    ''' The one checked database becomes the export source, and its tables load on
    ''' BackgroundWorker3; while it is busy, they load when it is done.
    ''' </summary>
    Private Sub ListView2_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListView2.ItemChecked
        ' CheckedItems holds at most one item, because ListView2_ItemCheck unchecks all the
        ' others, so the loop takes the name of the one checked database.
        For Each item As ListViewItem In ListView2.CheckedItems
            If item.Checked = True Then
                Database = item.Text

            Else
                Database = ""
            End If
            ProgressBar1.Visible = True
            ProgressBar1.Style = ProgressBarStyle.Marquee
            ProgressBar1.MarqueeAnimationSpeed = 30
            ' When the worker is busy, the new Database is not lost: its completed handler sees
            ' that the name changed and starts again.
            If BackgroundWorker3.IsBusy = False Then BackgroundWorker3.RunWorkerAsync(Database)
        Next
    End Sub

    ''' <summary>
    ''' Runs on BackgroundWorker3, so the query does not block the form; the table is shown only in
    ''' the completed handler.
    ''' </summary>
    Private Sub LoadTables()

        dtTables = ShowTables()
    End Sub

    ''' <summary>
    ''' Checking or unchecking any item unchecks every other item, so at most one export database
    ''' stays checked.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        For Each item As ListViewItem In ListView2.Items
            If Not item.Index = e.Index Then
                item.Checked = False

            End If
        Next
    End Sub

    ''' <summary>
    ''' Each check fires ListView1_ItemCheck, which adds the table name to listTables;
    ''' btnUnselectAll_Click removes the names the same way.
    ''' </summary>
    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        For Each item As ListViewItem In ListView1.Items
            item.Checked = True
        Next
    End Sub

    Private Sub btnUnselectAll_Click(sender As Object, e As EventArgs) Handles btnUnselectAll.Click
        For Each item As ListViewItem In ListView1.Items
            item.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' A new dialog starts with an empty FileName, so cancelling leaves the current export path in
    ''' place.
    ''' </summary>
    Private Sub btnExportFile_Click(sender As Object, e As EventArgs) Handles btnExportFile.Click
        Dim sfd As New SaveFileDialog

        sfd.Filter = "SQL files (*.sql)|*.sql"
        sfd.Title = "Wählen Sie eine SQL-Datei aus ..."
        sfd.ShowDialog()
        If sfd.FileName <> "" Then
            txtExportFile.Text = sfd.FileName
        End If
    End Sub

    ''' <summary>
    ''' Both a file and a target database must be chosen first; the checks run in that order.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        If txtImportFile.Text = "" Then
            MessageBox.Show("Es wurde keine Import-Datei ausgewählt. Import-Vorgang wird abgebrochen")
        ElseIf ImportDatabase = "" Then
            MessageBox.Show("Es wurde keine Datenbank ausgewählt. Import-Vorgang wird abgebrochen")
        Else
            Dim f As New IO.FileInfo(txtImportFile.Text)
            ' When the chosen file no longer exists, nothing starts and no message is shown.
            If f.Exists Then
                ProgressBar1.Visible = True
                ProgressBar1.Style = ProgressBarStyle.Marquee
                ProgressBar1.MarqueeAnimationSpeed = 30

                ' Disabled until the import ends, as the worker can't start again while it runs.
                btnImport.Enabled = False
                BackgroundWorker1.RunWorkerAsync()
            End If

        End If
    End Sub

    Private Sub btnImportFile_Click(sender As Object, e As EventArgs) Handles btnImportFile.Click

        OpenFileDialog1.Title = "Wählen Sie eine SQL-Datei aus ..."
        OpenFileDialog1.Filter = "SQL files (*.sql)|*.sql"

        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.RestoreDirectory = True

        ' Cleared so that the dialog does not suggest the previous file name.
        OpenFileDialog1.FileName = ""


        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtImportFile.Text = OpenFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Same rule as ListView2_ItemCheck: at most one import database stays checked.
    ''' </summary>
    Private Sub ListView3_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView3.ItemCheck
        For Each item As ListViewItem In ListView3.Items
            If Not item.Index = e.Index Then
                item.Checked = False

            End If
        Next
    End Sub

    Private Sub ListView3_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListView3.ItemChecked
        ' With nothing checked, there is no import target.
        ImportDatabase = ""
        ' Takes the name of the single item that stays checked, if there is one.
        For Each item As ListViewItem In ListView3.CheckedItems
            If item.Checked = True Then
                ImportDatabase = item.Text

            Else
                ImportDatabase = ""
            End If

        Next
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so the old and new values tell whether the
    ''' table is being checked or unchecked. SubItems(0) is the item text, which is the table name.
    ''' Errors are ignored, so a failed add or remove leaves listTables as it was.
    ''' </summary>
    Private Sub ListView1_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView1.ItemCheck
        If e.CurrentValue = CheckState.Checked And e.NewValue = CheckState.Unchecked Then
            Try
                listTables.Remove(ListView1.Items(e.Index).SubItems(0).Text)
            Catch ex As Exception

            End Try

        End If
        If e.CurrentValue = CheckState.Unchecked And e.NewValue = CheckState.Checked Then
            Try
                listTables.Add(ListView1.Items(e.Index).SubItems(0).Text)
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' The argument only records which database was requested; ShowTables reads the Database field
    ''' itself when the query runs.
    ''' </summary>
    Private Sub BackgroundWorker3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        LoadTables()
        ' Passes the requested name on to the completed handler, which compares it with the
        ' current selection.
        e.Result = e.Argument
    End Sub
    ''' <summary>
    ''' Shows the loaded tables, resets the checked-table list, and loads again if the export
    ''' selection changed in the meantime.
    ''' </summary>
    Private Sub BackgroundWorker3_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        ProgressBar1.Visible = False

        ListView1.View = View.Details
        ListView1.CheckBoxes = True
        ' The tables checked so far belong to the list that is replaced here.
        listTables.Clear()
        ShowDataInLvw(dtTables, ListView1)
        ' ShowDataInLvw names columns after the DataTable columns; the header is renamed
        ' afterwards, where the query gave one.
        If ListView1.Columns.Count > 0 Then ListView1.Columns.Item(0).Text = "Tabellen Name"
        ' A database checked while these tables loaded is loaded now.
        If e.Result <> Database Then
            ProgressBar1.Visible = True
            BackgroundWorker3.RunWorkerAsync(Database)
        End If
    End Sub

    ''' <summary>
    ''' Copies the connection values from the text boxes into the fields, drops every selection and
    ''' loaded table, and relists the databases with the new settings. It does not write to the ini
    ''' file.
    ''' </summary>
    Private Sub btnSaveConfig_Click(sender As Object, e As EventArgs) Handles btnSaveConfig.Click
        Server = txtServer.Text
        Port = txtPort.Text
        User = txtUser.Text
        PW = txtPW.Text
        Database = ""
        ImportDatabase = ""

        ' ListView.Clear removes the columns as well as the items; ShowDataInLvw adds them back.
        ListView1.Clear()
        ListView2.Clear()
        ListView3.Clear()
        dtTables = Nothing
        listTables.Clear()

        Dim dtDatabases As DataTable = ShowDatabases()

        ListView2.View = View.Details
        ListView2.CheckBoxes = True
        ShowDataInLvw(dtDatabases, ListView2)

        ListView3.View = View.Details
        ListView3.CheckBoxes = True
        ShowDataInLvw(dtDatabases, ListView3)
    End Sub

    ''' <summary>
    ''' Checks, in ListView1, the tables that hw2000.mdb lists for the chosen entry and reports how
    ''' many were checked. Each check goes through ListView1_ItemCheck, so these tables also land in
    ''' listTables and limit the export.
    ''' </summary>
    Private Sub cbDBs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbDBs.SelectedIndexChanged
        Dim Engine As New DAO.DBEngine
        Dim db As DAO.Database = Nothing
        Dim rst As DAO.Recordset = Nothing
        Dim pfad As String
        Dim counter As Integer = 0
        Try
            pfad = getHandwerkDirectory() & "\hw2000.mdb"
            db = Engine.OpenDatabase(pfad)
            ' The chosen name gets ".mdb" appended, and each quote is doubled to keep the literal
            ' intact; for example, A'B becomes 'A''B.mdb'.
            rst = db.OpenRecordset("Select * From hwExternDBs Where DBName = '" & Replace(cbDBs.Text, "'", "''") & ".mdb'")

            ' When no row matches, MoveFirst raises an error that the Catch only logs, so no count
            ' message is shown.
            rst.MoveFirst()
            Do Until rst.EOF
                For Each item As ListViewItem In ListView1.Items
                    ' Compared without regard to case; a name that matches several list items
                    ' counts once for each item.
                    If item.Text.ToLower = rst.Fields("TdfName").Value.ToString.ToLower Then
                        item.Checked = True
                        counter += 1
                    End If
                Next
                rst.MoveNext()
            Loop
            ' The counter totals the matches across all rows, including items that were already
            ' checked.
            MessageBox.Show("Es wurden " & counter & " Tabellen markiert")
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        Finally
            ' Releases the file, whether or not the tables were found.
            If rst IsNot Nothing Then rst.Close()
            If db IsNot Nothing Then db.Close()
        End Try

    End Sub

End Class
