<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lays out the host program's files around a copy of the built programs, runs them as their users
''' do under Xvfb, and reaches the MariaDB that .ci/run starts.
''' </summary>
Public Module Host

    Public Const Server As String = "server=localhost;user=hwbackup;pwd=hwbackup;"

    ''' <summary>
    ''' A fresh folder laid out as the host program lays it: Root\HW\Tools holds the programs,
    ''' Root\HW the ini and hw2000.mdb, Root\TEMP the xml files, all from stubs/.
    ''' </summary>
    Public Function Lay() As String
        Dim Root As String = Path.Combine(Path.GetTempPath(), "hwtest_" & Guid.NewGuid().ToString("N"))
        Dim Stubs As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(Stubs, "stubs"))
            Stubs = Path.GetDirectoryName(Stubs.TrimEnd("/"c))
        Loop
        Stubs = Path.Combine(Stubs, "stubs")
        Directory.CreateDirectory(Path.Combine(Root, "HW", "Tools"))
        Directory.CreateDirectory(Path.Combine(Root, "TEMP"))
        For Each F As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(F, Path.Combine(Root, "HW", "Tools", Path.GetFileName(F)))
        Next
        For Each Name As String In {"hw2000.ini", "hw2000.mdb", "TEMP/TmpDBs.xml", "TEMP/hwExternDBs.xml"}
            File.Copy(Path.Combine(Stubs, Name), Path.Combine(Root, If(Name.StartsWith("TEMP"), "", "HW"), Name))
        Next
        Return Root
    End Function

    Public Function Mono(ByVal Program As String, ByVal Argument As String, Optional ByVal Test As String = "", Optional ByVal Options As String = "--debug") As Process
        Dim Start As New ProcessStartInfo("mono", Options & " """ & Program & """ " & Argument) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Start.EnvironmentVariables("MONO_IOMAP") = "all"
        Start.EnvironmentVariables("LANG") = "de_DE.UTF-8"
        Start.EnvironmentVariables("FORM_TEST") = Test
        Return Process.Start(Start)
    End Function

    Public Function Xdotool(ByVal Arguments As String) As String
        Dim P As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim Output As String = P.StandardOutput.ReadToEnd()
        P.WaitForExit()
        Return Output.Trim()
    End Function

    ''' <summary>
    ''' Runs the Lite program with its one argument, as the host program does, and answers each
    ''' of its messages by clicking OK until it ends. Returns the texts of the messages.
    ''' </summary>
    Public Function RunLite(ByVal Root As String, ByVal Argument As String) As List(Of String)
        Dim Output As String = "", Errors As String = ""
        ' The trace prints each message's text, as mono reads the arguments of MessageBox.Show.
        Run(Function() Mono(Path.Combine(Root, "HW", "Tools", "PNMySQLBackupLite.exe"), """" & Argument & """", "", "--debug --trace=M:System.Windows.Forms.MessageBox:Show"),
            Sub(P)
                Dim Clicked As String = ""
                Dim ClickedAt As Date
                Dim Deadline As Date = Now.AddMinutes(2)
                Do Until P.WaitForExit(300)
                    If Now > Deadline Then P.Kill() : Throw New TimeoutException("PNMySQLBackupLite did not end")
                    Dim Ok As String = Xdotool("search --onlyvisible --name ^OK$")
                    ' A message is clicked once; a click that came before the box took input is repeated.
                    If Ok <> "" AndAlso (Ok <> Clicked OrElse Now > ClickedAt.AddSeconds(2)) Then
                        Xdotool("mousemove --window " & Ok.Split()(0) & " 5 5 click 1")
                        Clicked = Ok
                        ClickedAt = Now
                    End If
                Loop
            End Sub, Output, Errors)
        Return Text.RegularExpressions.Regex.Matches(Output, "MessageBox:Show \(.*?\)\(\[STRING:0x[0-9a-f]+:(.*?)\](, |\))", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match).Select(Function(M) M.Groups(1).Value).ToList()
    End Function

    ''' <summary>
    ''' Starts a run with Start, waits for its end with WaitFor, and returns it with what it wrote.
    ''' Now and then mono can't open the display for a run's first window; as nothing of the
    ''' program has run then, that run is made once more.
    ''' </summary>
    Private Function Run(ByVal Start As Func(Of Process), ByVal WaitFor As Action(Of Process), ByRef Output As String, ByRef Errors As String) As Process
        Dim P As Process
        Dim Attempt As Integer = 0
        Do
            Attempt += 1
            P = Start()
            Dim Out As Task(Of String) = P.StandardOutput.ReadToEndAsync()
            Dim Err As Task(Of String) = P.StandardError.ReadToEndAsync()
            WaitFor(P)
            Output = Out.Result
            Errors = Err.Result
        Loop While P.ExitCode <> 0 AndAlso Attempt = 1 AndAlso Errors.Contains("Could not open display")
        Return P
    End Function

    Public Function ErrorLog(ByVal Root As String) As String
        Dim Name As String = Path.Combine(Root, "HW", "Tools", "Error.txt")
        Return If(File.Exists(Name), File.ReadAllText(Name), "")
    End Function

    Public Sub Sql(ByVal ParamArray Statements() As String)
        Using Conn As New MySqlConnection(Server)
            Conn.Open()
            For Each Statement As String In Statements
                Using Cmd As New MySqlCommand(Statement, Conn)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Query(ByVal Statement As String) As List(Of String)
        Dim Rows As New List(Of String)
        Using Conn As New MySqlConnection(Server)
            Conn.Open()
            Using Cmd As New MySqlCommand(Statement, Conn), Reader As MySqlDataReader = Cmd.ExecuteReader()
                Do While Reader.Read()
                    Rows.Add(Reader(0).ToString())
                Loop
            End Using
        End Using
        Return Rows
    End Function

    ''' <summary>
    ''' The two host databases of the samples: hw_adressen with the listed utf8 table Adressen, the
    ''' listed latin1 table Alt and the unlisted Kontakte; hw_daten with the listed Daten and Alt2.
    ''' </summary>
    Public Sub MakeHostDatabases()
        Sql("DROP DATABASE IF EXISTS hw_adressen", "DROP DATABASE IF EXISTS hw_daten",
            "CREATE DATABASE hw_adressen CHARACTER SET utf8mb4", "CREATE DATABASE hw_daten CHARACTER SET utf8mb4",
            "CREATE TABLE hw_adressen.Adressen (Nr INT PRIMARY KEY, Name VARCHAR(50)) CHARACTER SET utf8mb4",
            "CREATE TABLE hw_adressen.Kontakte (Nr INT PRIMARY KEY, Name VARCHAR(50)) CHARACTER SET utf8mb4",
            "CREATE TABLE hw_adressen.Alt (Nr INT PRIMARY KEY) CHARACTER SET latin1",
            "CREATE TABLE hw_daten.Daten (Nr INT PRIMARY KEY, Wert VARCHAR(50)) CHARACTER SET utf8mb4",
            "CREATE TABLE hw_daten.Alt2 (Nr INT PRIMARY KEY) CHARACTER SET latin1",
            "INSERT INTO hw_adressen.Adressen VALUES (1, 'Müller'), (2, 'Schmidt')",
            "INSERT INTO hw_adressen.Kontakte VALUES (1, 'Meier')",
            "INSERT INTO hw_daten.Daten VALUES (7, 'sieben')")
    End Sub

    ''' <summary>
    ''' Where a form test runs: in the test runner it lays a folder, runs the test again there as a
    ''' program, so that frmBackup finds its files beside and above its own folder, fails with
    ''' that run's output, and returns True. In that run it returns False and the test goes on.
    ''' </summary>
    Public Function RanInProgramFolder(ByVal Test As String) As Boolean
        If Environment.GetEnvironmentVariable("FORM_TEST") = Test Then Return False
        Dim Output As String = "", Errors As String = ""
        Dim P As Process = Run(Function() Mono(Path.Combine(Lay(), "HW", "Tools", "Tests.exe"), "", Test),
                               Sub(Child)
                                   If Not Child.WaitForExit(180000) Then Child.Kill()
                                   Child.WaitForExit()
                               End Sub, Output, Errors)
        Assert.True(P.ExitCode = 0, Output & Errors)
        Return True
    End Function

    ''' <summary>The run of one form test in the program's folder; the test is named in FORM_TEST.</summary>
    Public Function Main() As Integer
        Dim Test As Reflection.MethodInfo = GetType(FormTests).GetMethod(Environment.GetEnvironmentVariable("FORM_TEST"))
        Try
            Test.Invoke(New FormTests, Nothing)
            Return 0
        Catch ex As Reflection.TargetInvocationException
            Console.WriteLine(ex.InnerException.ToString())
            Return 1
        End Try
    End Function

End Module
