''' <summary>
''' 001_PNMySQLBackupLite run as the host program runs it: a child process with the one argument,
''' in a folder laid out as the program expects, its messages answered with Return.
''' </summary>
Public Class LiteTests

    ''' <summary>
    ''' Returns the names of the .sql files in Folder, sorted. A folder the program never made gives
    ''' an empty array, so a test can assert that nothing was dumped without first checking for the
    ''' folder.
    ''' </summary>
    Private Shared Function Dumps(ByVal Folder As String) As String()
        Return If(Directory.Exists(Folder), Directory.GetFiles(Folder, "*.sql").Select(Function(F) Path.GetFileName(F)).OrderBy(Function(F) F).ToArray(), New String() {})
    End Function

    <Fact>
    Public Sub L1_ExportDumpsTheListedUtf8TablesOfEachDatabaseAndRotatesTheFolders()
        MakeHostDatabases()
        Dim Root As String = Lay()
        Dim Backup As String = Path.Combine(Root, "Backup")
        ' The markers was0, was1 and was2 show where each old folder moves.
        For Each N As String In {"0", "1", "2"}
            Directory.CreateDirectory(Path.Combine(Backup, N))
            File.WriteAllText(Path.Combine(Backup, N, "was" & N), "")
        Next

        ' One report for each database with a listed latin1 table, then the final message.
        Assert.Equal(3, RunLite(Root, "Export|" & Backup & "|3|||||Falsch|").Count)

        ' With a keep count of 3, the folders shift up by one and the oldest (2, holding was2)
        ' goes. So was0 now lies in 1, was1 in 2, and 0 is new.
        Assert.Equal({"0", "1", "2"}, Directory.GetDirectories(Backup).Select(Function(D) Path.GetFileName(D)).OrderBy(Function(D) D))
        Assert.True(File.Exists(Path.Combine(Backup, "1", "was0")))
        Assert.True(File.Exists(Path.Combine(Backup, "2", "was1")))
        Dim Files() As String = Dumps(Path.Combine(Backup, "0"))
        Assert.Equal(2, Files.Length)
        ' A name is the host database name in capitals, taken from ADRESSEN.MDB or DATEN.MDB,
        ' followed by a stamp of five number groups. Sorted, ADRESSEN comes first.
        Assert.Matches("^ADRESSEN_\d{4}_\d\d_\d\d_\d\d_\d\d\.sql$", Files(0))
        Assert.Matches("^DATEN_\d{4}_\d\d_\d\d_\d\d_\d\d\.sql$", Files(1))
        Dim Adressen As String = File.ReadAllText(Path.Combine(Backup, "0", Files(0)))
        Dim Daten As String = File.ReadAllText(Path.Combine(Backup, "0", Files(1)))
        ' Only listed utf8 tables are dumped: Adressen, with 'Müller' intact, but neither the
        ' unlisted Kontakte nor the latin1 Alt.
        Assert.Contains("INSERT INTO `Adressen`(`Nr`,`Name`) VALUES(1,'Müller'),(2,'Schmidt');", Adressen)
        Assert.DoesNotContain("`Kontakte`", Adressen)
        Assert.DoesNotContain("`Alt`", Adressen)
        Assert.Contains("INSERT INTO `Daten`(`Nr`,`Wert`) VALUES(7,'sieben');", Daten)
        Assert.DoesNotContain("`Alt2`", Daten)
        Dim Log As String = ErrorLog(Root)
        ' Single means each latin1 table is logged exactly once per run.
        Assert.Single(Text.RegularExpressions.Regex.Matches(Log, "Die Tabelle 'Alt' unterstützt keine UTF-8"))
        Assert.Single(Text.RegularExpressions.Regex.Matches(Log, "Die Tabelle 'Alt2' unterstützt keine UTF-8"))
    End Sub

    <Fact>
    Public Sub L1_ExportRotatesForTheFirstDatabaseExportedAndReportsOneThatCannotBeRead()
        MakeHostDatabases()
        ' With hw_wartung gone, the export of the first database fails with Unknown database.
        Sql("DROP DATABASE IF EXISTS hw_wartung")
        Dim Root As String = Lay()
        ' Wartung comes first and lists a table, but its schema is not on the server.
        File.WriteAllText(Path.Combine(Root, "TEMP", "TmpDBs.xml"), "<NewDataSet><TmpDBs><DBName>WARTUNG.MDB</DBName></TmpDBs><TmpDBs><DBName>ADRESSEN.MDB</DBName></TmpDBs><TmpDBs><DBName>DATEN.MDB</DBName></TmpDBs></NewDataSet>")
        Dim Listed As String = Path.Combine(Root, "TEMP", "hwExternDBs.xml")
        ' The Wartung listing is spliced in before the closing tag, which keeps the stub's other
        ' entries.
        File.WriteAllText(Listed, File.ReadAllText(Listed).Replace("</NewDataSet>", "<hwExternDBs><DBName>WARTUNG.MDB</DBName><TdfName>Wartung</TdfName></hwExternDBs></NewDataSet>"))
        Dim Backup As String = Path.Combine(Root, "Backup")
        ' There are eleven folders, 0 to 10, each with a marker, and the run is given a keep count
        ' of 11.
        For N As Integer = 0 To 10
            Directory.CreateDirectory(Path.Combine(Backup, N.ToString()))
            File.WriteAllText(Path.Combine(Backup, N.ToString(), "was" & N), "")
        Next

        Dim Messages As List(Of String) = RunLite(Root, "Export|" & Backup & "|11|||||Falsch|")

        ' The three messages are the two latin1 reports and then the failure message. The Wartung
        ' error causes the failure even though the other two databases are dumped.
        Assert.Equal(3, Messages.Count)
        Assert.Equal("Export der Daten war nicht erfolgreich", Messages(2))
        Assert.Contains("Unknown database 'hw_wartung'", ErrorLog(Root))
        ' Eleven folders kept: the oldest went, and the dumps are in the new 0.
        Assert.Equal(Enumerable.Range(0, 11).Select(Function(N) N.ToString()), Directory.GetDirectories(Backup).Select(Function(D) Path.GetFileName(D)).OrderBy(Function(D) CInt(D)))
        ' was9 lying in 10 shows that the folders shifted only once, although three databases were
        ' tried.
        Assert.True(File.Exists(Path.Combine(Backup, "10", "was9")))
        Assert.Equal(2, Dumps(Path.Combine(Backup, "0")).Length)
    End Sub

    <Fact>
    Public Sub L2_ExportOntoAShareDumpsOnlyAfterTheLogonSucceeds()
        MakeHostDatabases()
        Dim Root As String = Lay()
        Dim Share As String = Path.Combine(Root, "Share")
        Directory.CreateDirectory(Share)

        RunLite(Root, "Export|" & Share & "|3|" & Share & "|Benutzer|Geheim|Domäne|Wahr|")
        Assert.Equal(2, Dumps(Path.Combine(Share, "0")).Length)

        Dim Unreachable As String = Path.Combine(Root, "Backup")
        ' NoShare doesn't exist, so the logon fails and the run stops before dumping; the Backup
        ' folder is never made.
        RunLite(Root, "Export|" & Unreachable & "|3|" & Path.Combine(Root, "NoShare") & "|Benutzer|Geheim|Domäne|Wahr|")
        Assert.Empty(Dumps(Path.Combine(Unreachable, "0")))
        Assert.Contains("Backup konnte nicht gestartet werden. UNC-Anmeldung ist fehlgeschlagen", ErrorLog(Root))
    End Sub

    <Fact>
    Public Sub L3_ImportRestoresEveryListedFileAndSetsThePacketSizeBack()
        Sql("DROP DATABASE IF EXISTS hw_import", "CREATE DATABASE hw_import")
        Dim Root As String = Lay()
        Dim First As String = Path.Combine(Root, "eins.sql")
        Dim Second As String = Path.Combine(Root, "zwei.sql")
        File.WriteAllText(First, "CREATE TABLE Eins (Nr INT PRIMARY KEY, Name VARCHAR(20));" & vbLf & "INSERT INTO Eins VALUES (1, 'Äpfel'), (2, 'Birnen');" & vbLf)
        File.WriteAllText(Second, "CREATE TABLE Zwei (Nr INT PRIMARY KEY);" & vbLf & "INSERT INTO Zwei VALUES (3);" & vbLf)
        ' The packet size is kept to show that the run sets max_allowed_packet back after
        ' importing.
        Dim Before As List(Of String) = Query("SELECT @@global.max_allowed_packet")

        ' The files are separated and ended by ';'. An Import needs its ninth field, here 64, and
        ' the run ends with one message, its success.
        Assert.Equal(1, RunLite(Root, "Import|" & First & ";" & Second & ";|hw_import||||||64").Count)

        Assert.Equal({"Äpfel", "Birnen"}, Query("SELECT Name FROM hw_import.Eins ORDER BY Nr"))
        Assert.Equal({"3"}, Query("SELECT Nr FROM hw_import.Zwei"))
        Assert.Equal(Before, Query("SELECT @@global.max_allowed_packet"))
        ' No error was logged.
        Assert.Equal("", ErrorLog(Root))

        ' A broken dump before a good one: the error, and the run fails though the second is read.
        File.WriteAllText(First, "INSERT INTO Fehlt VALUES (1);" & vbLf)
        File.WriteAllText(Second, "INSERT INTO Zwei VALUES (4);" & vbLf)
        Dim Messages As List(Of String) = RunLite(Root, "Import|" & First & ";" & Second & ";|hw_import||||||64")
        Assert.Equal(2, Messages.Count)
        Assert.Equal("Import der Daten war nicht erfolgreich", Messages(1))
        ' Zwei already held 3 from the first run; 4 shows that the second file was read after the
        ' first one failed.
        Assert.Equal({"3", "4"}, Query("SELECT Nr FROM hw_import.Zwei ORDER BY Nr"))
        Assert.Contains("hw_import.Fehlt' doesn't exist", ErrorLog(Root))
    End Sub

    <Fact>
    Public Sub L4_RefusalsAreLoggedOrShownAndNothingIsDumped()
        MakeHostDatabases()
        Dim Root As String = Lay()
        Dim Backup As String = Path.Combine(Root, "Backup")
        Dim Ini As String = Path.Combine(Root, "HW", "hw2000.ini")
        Dim Log As String = Path.Combine(Root, "HW", "Tools", "Error.txt")
        ' The filler is one byte over 2 MiB, that is 2097153 bytes.
        File.WriteAllText(Log, New String("x"c, 2 * 1024 * 1024 + 1))

        ' A malformed argument: an Import without its ninth field. The full log is put aside first.
        Assert.Equal(0, RunLite(Root, "Import|" & Backup & "|hw_import").Count)
        ' The oversized log is expected to be renamed whole to Error.txt_ plus today's de-DE short
        ' date, with a new Error.txt started for this run's entry.
        Assert.Equal(2 * 1024 * 1024 + 1, New FileInfo(Log & "_" & Now.ToString("d", New Globalization.CultureInfo("de-DE"))).Length)
        Assert.Contains("CommandLines haben beim Laden einen Fehler verursacht", ErrorLog(Root))

        ' A server port where nothing listens: no table can be read, and the run fails.
        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("Port=3306", "Port=3307"))
        Assert.Equal({"Export der Daten war nicht erfolgreich"}, RunLite(Root, "Export|" & Backup & "|3|||||Falsch|"))
        Assert.Contains("Unable to connect to any of the specified MySQL hosts", ErrorLog(Root))

        File.Delete(Path.Combine(Root, "TEMP", "TmpDBs.xml"))
        ' TmpDBs.xml is checked before connecting: its absence is reported although the port is
        ' still wrong.
        Assert.Equal({"TmpDBs.xml wurde nicht gefunden. Vorgang wird abgebrochen."}, RunLite(Root, "Export|" & Backup & "|3|||||Falsch|"))

        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("Aktiviert=-1", "Aktiviert=0"))
        ' The Aktiviert switch is checked before TmpDBs.xml, since only this message comes.
        Assert.Equal({"MySQL ist nicht aktiv."}, RunLite(Root, "Export|" & Backup & "|3|||||Falsch|"))

        File.Delete(Ini)
        ' A missing ini yields no message at all, only a log entry.
        Assert.Empty(RunLite(Root, "Export|" & Backup & "|3|||||Falsch|"))
        Assert.Contains("HW2000.ini wurde nicht gefunden beim Laden", ErrorLog(Root))
        ' None of the refusing runs made the backup folder.
        Assert.False(Directory.Exists(Backup))
    End Sub

End Class
