''' <summary>
''' 002_PNMySQLBackup's window, the program's own frmBackup, run in the program's folder (see
''' RanInProgramFolder) and used as a user would.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' Application.StartupPath is the laid-out Root\HW\Tools, because RanInProgramFolder starts
    ''' Tests.exe from there. The two GetDirectoryName steps climb up to Root, so
    ''' /tmp/hwtest_ab12/HW/Tools gives /tmp/hwtest_ab12.
    ''' </summary>
    Private Shared ReadOnly Property Root As String
        Get
            Return Path.GetDirectoryName(Path.GetDirectoryName(Application.StartupPath))
        End Get
    End Property

    ''' <summary>
    ''' Ordinal order makes the comparison depend neither on the de_DE culture the child runs under
    ''' nor on the order in which the form fills a list. For example, {"Kontakte", "Adressen",
    ''' "Alt"} becomes {"Adressen", "Alt", "Kontakte"}.
    ''' </summary>
    Private Shared Function Sorted(ByVal Items As IEnumerable(Of String)) As String()
        Return Items.OrderBy(Function(I) I, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub F1_StartFillsTheConnectionAndListsTheDatabases()
        ' In the test runner this call runs the whole test as a child process in a freshly laid
        ' folder and returns True, so the rest is skipped there. The body below runs only inside
        ' that child.
        If RanInProgramFolder(NameOf(F1_StartFillsTheConnectionAndListsTheDatabases)) Then Return
        MakeHostDatabases()
        Using W As New Window
            ' The four fields are expected to come from the laid-out hw2000.ini, and they match
            ' the user and password of Host.Server.
            Assert.Equal({"localhost", "hwbackup", "hwbackup", "3306"}, W.Ui(Function() {"txtServer", "txtUser", "txtPW", "txtPort"}.Select(Function(N) W.Find(Of TextBox)(N).Text).ToArray()))
            ' The database lists keep the server's own order, so they are compared unsorted with
            ' what the same user sees.
            Assert.Equal(Query("SHOW DATABASES"), W.Items("ListView2"))
            Assert.Equal(Query("SHOW DATABASES"), W.Items("ListView3"))
            Assert.Contains("hw_adressen", W.Items("ListView2"))
        End Using

        Dim Ini As String = Path.Combine(Root, "HW", "hw2000.ini")
        ' Each test gets its own laid-out folder, so switching MySQL off in this ini reaches no
        ' other test. The second window then refuses to connect and lists nothing.
        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("Aktiviert=-1", "Aktiviert=0"))
        Using W As New Window
            Assert.Equal("MySQL ist nicht aktiv.", W.Message())
            Assert.Empty(W.Items("ListView2"))
        End Using
    End Sub

    <Fact>
    Public Sub F2_CheckingADatabaseLoadsItsTablesAndUnchecksTheOther()
        If RanInProgramFolder(NameOf(F2_CheckingADatabaseLoadsItsTablesAndUnchecksTheOther)) Then Return
        MakeHostDatabases()
        Using W As New Window
            W.ChooseExportDatabase("hw_adressen")
            ' All three tables of hw_adressen appear, including Kontakte, which the host lists
            ' don't name, and the latin1 table Alt.
            Assert.Equal({"Adressen", "Alt", "Kontakte"}, Sorted(W.Items("ListView1")))
            W.Check("ListView1", "Adressen")
            ' Choosing a second database leaves only that database checked and replaces the table
            ' list with its tables.
            W.ChooseExportDatabase("hw_daten")
            Assert.Equal({"hw_daten"}, W.CheckedItems("ListView2"))
            Assert.Equal({"Alt2", "Daten"}, Sorted(W.Items("ListView1")))
            ' The table checked in hw_adressen is none of hw_daten's: none is checked now.
            W.Ui(Sub() W.Find(Of TextBox)("txtExportFile").Text = Path.Combine(Root, "f2.sql"))
            ' With no table checked, the export asks whether to save the whole database; answered
            ' No, it writes nothing.
            W.Click("btnExport")
            Assert.Equal("Es wurden keine Tabellen ausgewählt. Soll die ganze Datenbank gesichert werden", W.Message("No"))

            ' Another database checked while the tables still load: its tables come next.
            W.Ui(Sub()
                     ' Both checks sit in one W.Ui call, so nothing runs between them and the
                     ' second arrives while hw_adressen's tables are still loading.
                     W.Check("ListView2", "hw_adressen")
                     W.Check("ListView2", "hw_daten")
                 End Sub)
            ' The hidden progress bar marks the end of loading; asserting earlier could catch the
            ' list mid-load.
            W.WaitFor(Function() Not W.Find(Of ProgressBar)("ProgressBar1").Visible)
            ' Had the first load finished last, this list would show Adressen, Alt and Kontakte
            ' instead.
            Assert.Equal({"Alt2", "Daten"}, Sorted(W.Items("ListView1")))
        End Using
    End Sub

    <Fact>
    Public Sub F3_TheButtonsCheckAndUncheckEveryTableAndTheCheckedOnesAreExported()
        If RanInProgramFolder(NameOf(F3_TheButtonsCheckAndUncheckEveryTableAndTheCheckedOnesAreExported)) Then Return
        MakeHostDatabases()
        Dim Dump As String = Path.Combine(Root, "f3.sql")
        Using W As New Window
            W.ChooseExportDatabase("hw_adressen")
            ' Select, unselect and select again show that both buttons act on every row, leaving 3
            ' tables checked and then none.
            W.Ui(Sub() W.Find(Of Button)("btnSelectAll").PerformClick())
            Assert.Equal(3, W.CheckedItems("ListView1").Count)
            W.Ui(Sub() W.Find(Of Button)("btnUnselectAll").PerformClick())
            Assert.Empty(W.CheckedItems("ListView1"))
            W.Ui(Sub() W.Find(Of Button)("btnSelectAll").PerformClick())
            ' Unchecking Alt leaves Adressen and Kontakte for the export.
            W.Check("ListView1", "Alt", False)

            W.Ui(Sub() W.Find(Of TextBox)("txtExportFile").Text = Dump)
            W.Click("btnExport")
            Assert.Equal("Export erfolgreich abgeschlossen", W.Message())
        End Using
        ' The dump is read only once the window is closed.
        Dim Text As String = File.ReadAllText(Dump)
        Assert.Contains("CREATE TABLE IF NOT EXISTS `Adressen`", Text)
        Assert.Contains("CREATE TABLE IF NOT EXISTS `Kontakte`", Text)
        ' The name is matched with its backticks, because the dump quotes table names that way.
        Assert.DoesNotContain("`Alt`", Text)
    End Sub

    <Fact>
    Public Sub F4_ChoosingAHostDatabaseMarksItsListedTables()
        If RanInProgramFolder(NameOf(F4_ChoosingAHostDatabaseMarksItsListedTables)) Then Return
        MakeHostDatabases()
        Using W As New Window
            W.ChooseExportDatabase("hw_adressen")
            ' Choosing the host database Adressen is expected to check its tables from hw2000.mdb
            ' and report the count: 2, namely Adressen and Kontakte.
            W.Act(Sub() W.Find(Of ComboBox)("cbDBs").SelectedItem = "Adressen")
            Assert.Equal("Es wurden 2 Tabellen markiert", W.Message())
            Assert.Equal({"Adressen", "Kontakte"}, Sorted(W.CheckedItems("ListView1")))

            ' hw2000.mdb lists no table for Lager: the error is only logged.
            W.Ui(Sub() W.Find(Of ComboBox)("cbDBs").SelectedItem = "Lager")
            Assert.Contains("No current record", File.ReadAllText(Path.Combine(Application.StartupPath, "Error.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub F5_ExportWritesTheCheckedTablesAndTheChosenObjects()
        If RanInProgramFolder(NameOf(F5_ExportWritesTheCheckedTablesAndTheChosenObjects)) Then Return
        MakeHostDatabases()
        ' The trigger is made after MakeHostDatabases, because that call drops and recreates
        ' hw_adressen. It gives the cbTrigger option something to write.
        Sql("CREATE TRIGGER hw_adressen.Neu BEFORE INSERT ON hw_adressen.Adressen FOR EACH ROW SET NEW.Name = UPPER(NEW.Name)")
        Dim Dump As String = Path.Combine(Root, "f5.sql")
        Dim Whole As String = Path.Combine(Root, "ganz.sql")
        Using W As New Window
            ' The refusals come in order: database first, then export file, then tables.
            W.Click("btnExport")
            Assert.Equal("Es wurde keine Datenbank ausgewählt. Export-Vorgang wird abgebrochen", W.Message())
            W.ChooseExportDatabase("hw_adressen")
            W.Click("btnExport")
            Assert.Equal("Es wurde keine Export-Datei ausgewählt. Export-Vorgang wird abgebrochen", W.Message())

            W.Ui(Sub() W.Find(Of TextBox)("txtExportFile").Text = Whole)
            W.Click("btnExport")
            ' Answered Yes, the whole of hw_adressen is exported while cbTrigger is still off.
            Assert.Equal("Es wurden keine Tabellen ausgewählt. Soll die ganze Datenbank gesichert werden", W.Message("Yes"))
            Assert.Equal("Export erfolgreich abgeschlossen", W.Message())

            W.Check("ListView1", "Adressen")
            W.Ui(Sub()
                     W.Find(Of TextBox)("txtExportFile").Text = Dump
                     W.Find(Of CheckBox)("cbTrigger").Checked = True
                 End Sub)
            ' A second click while the export runs starts nothing.
            W.Ui(Sub()
                     ' Both clicks share one W.Ui call, so the second lands while the first export
                     ' runs; only one success message is awaited.
                     W.Find(Of Button)("btnExport").PerformClick()
                     W.Find(Of Button)("btnExport").PerformClick()
                 End Sub)
            Assert.Equal("Export erfolgreich abgeschlossen", W.Message())
        End Using
        Dim Text As String = File.ReadAllText(Dump)
        Assert.Contains("CREATE TABLE IF NOT EXISTS `Adressen`", Text)
        Assert.Contains("CREATE TRIGGER hw_adressen.Neu", Text)
        ' Only the checked table is written, so Kontakte stays out.
        Assert.DoesNotContain("`Kontakte`", Text)
        Assert.Contains("CREATE TABLE IF NOT EXISTS `Kontakte`", File.ReadAllText(Whole))
        ' The whole-database dump was made before cbTrigger was set, so it holds no trigger.
        Assert.DoesNotContain("TRIGGER", File.ReadAllText(Whole))
    End Sub

    <Fact>
    Public Sub F6_ImportRestoresTheFileIntoTheCheckedDatabase()
        If RanInProgramFolder(NameOf(F6_ImportRestoresTheFileIntoTheCheckedDatabase)) Then Return
        ' A fresh, empty hw_import is the target; the host databases aren't needed here.
        Sql("DROP DATABASE IF EXISTS hw_import", "CREATE DATABASE hw_import")
        Dim Dump As String = Path.Combine(Root, "f6.sql")
        Dim Broken As String = Path.Combine(Root, "kaputt.sql")
        ' 'Äpfel' checks that non-ASCII text reaches the server unchanged through the import.
        File.WriteAllText(Dump, "CREATE TABLE Eins (Nr INT PRIMARY KEY, Name VARCHAR(20));" & vbLf & "INSERT INTO Eins VALUES (1, 'Äpfel');" & vbLf)
        File.WriteAllText(Broken, "INSERT INTO Fehlt VALUES (1);" & vbLf)
        Using W As New Window
            ' Tab 1 holds the import controls.
            W.Ui(Sub() W.Find(Of TabControl)("TabControl1").SelectedIndex = 1)
            W.Click("btnImport")
            ' Without a file, the import stops before it looks for a database.
            Assert.Equal("Es wurde keine Import-Datei ausgewählt. Import-Vorgang wird abgebrochen", W.Message())
            W.Ui(Sub() W.Find(Of TextBox)("txtImportFile").Text = Dump)
            ' A database checked and unchecked again is no target.
            W.Check("ListView3", "hw_import")
            W.Check("ListView3", "hw_import", False)
            W.Click("btnImport")
            Assert.Equal("Es wurde keine Datenbank ausgewählt. Import-Vorgang wird abgebrochen", W.Message())

            W.Check("ListView3", "hw_import")
            ' A second click while the import runs starts nothing.
            W.Ui(Sub()
                     W.Find(Of Button)("btnImport").PerformClick()
                     W.Find(Of Button)("btnImport").PerformClick()
                 End Sub)
            ' The success message names both the file path and the target database.
            Assert.Equal("Die Datei '" & Dump & "' wurde erfolgreich in die Datenbank 'hw_import' eingelesen.", W.Message())
            Assert.Equal({"Äpfel"}, Query("SELECT Name FROM hw_import.Eins"))

            W.Ui(Sub() W.Find(Of TextBox)("txtImportFile").Text = Broken)
            W.Click("btnImport")
            ' The server's error is shown first, then the program's own failure message.
            Assert.Contains("hw_import.Fehlt' doesn't exist", W.Message())
            Assert.Equal("Import fehlerhaft unterbrochen", W.Message())
        End Using
    End Sub

    <Fact>
    Public Sub F7_SaveTakesTheTypedConnectionIntoUseAndReloadsTheLists()
        If RanInProgramFolder(NameOf(F7_SaveTakesTheTypedConnectionIntoUseAndReloadsTheLists)) Then Return
        ' hwleser may only read hw_f7, so the server shows it hw_f7 and information_schema, which
        ' is the set both lists must show after Save.
        Sql("DROP DATABASE IF EXISTS hw_f7", "CREATE DATABASE hw_f7", "DROP USER IF EXISTS 'hwleser'@'localhost'",
            "CREATE USER 'hwleser'@'localhost' IDENTIFIED BY 'leser'", "GRANT SELECT ON hw_f7.* TO 'hwleser'@'localhost'")
        Dim Ini As String = Path.Combine(Root, "HW", "hw2000.ini")
        ' The ini text is kept so the end of the test can prove that hw2000.ini is unchanged.
        Dim Before As String = File.ReadAllText(Ini)
        Using W As New Window
            Assert.Contains("hw_f7", W.Items("ListView3"))
            ' Before Save, hwbackup's lists also hold mysql, which hwleser can't see.
            Assert.Contains("mysql", W.Items("ListView3"))
            ' This import target is checked so the test can show that the reload drops it.
            W.Check("ListView3", "hw_f7")
            W.Ui(Sub()
                     W.Find(Of TextBox)("txtUser").Text = "hwleser"
                     W.Find(Of TextBox)("txtPW").Text = "leser"
                     W.Find(Of Button)("btnSaveConfig").PerformClick()
                 End Sub)
            Assert.Equal({"hw_f7", "information_schema"}, Sorted(W.Items("ListView2")))
            Assert.Equal({"hw_f7", "information_schema"}, Sorted(W.Items("ListView3")))
            ' The import target checked before went with the lists.
            File.WriteAllText(Path.Combine(Root, "f7.sql"), "SELECT 1;" & vbLf)
            W.Ui(Sub()
                     W.Find(Of TabControl)("TabControl1").SelectedIndex = 1
                     W.Find(Of TextBox)("txtImportFile").Text = Path.Combine(Root, "f7.sql")
                 End Sub)
            W.Click("btnImport")
            Assert.Equal("Es wurde keine Datenbank ausgewählt. Import-Vorgang wird abgebrochen", W.Message())

            ' A port where no server listens: the error, then empty lists. The message is answered
            ' aside, so that the click's own end, and a fault after the message, reaches the test.
            Dim Answer As Task(Of String) = Task.Run(Function() W.Message())
            W.Ui(Sub()
                     W.Find(Of TabControl)("TabControl1").SelectedIndex = 0
                     W.Find(Of TextBox)("txtPort").Text = "3307"
                     W.Find(Of Button)("btnSaveConfig").PerformClick()
                 End Sub)
            ' Answer.Result waits until the background Message call returns the box's text, here
            ' the connection error from port 3307.
            Assert.Contains("Unable to connect to any of the specified MySQL hosts", Answer.Result)
            Assert.Empty(W.Items("ListView2"))
            Assert.Empty(W.Items("ListView3"))
        End Using
        ' Neither Save wrote to hw2000.ini: the typed connections were taken into use without
        ' being stored.
        Assert.Equal(Before, File.ReadAllText(Ini))
    End Sub

End Class
