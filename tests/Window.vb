''' <summary>
''' The program's own frmBackup, shown on a UI thread of its own and used as a user would: check
''' list items, type, choose, click, and answer its messages.
''' </summary>
Public Class Window
    Implements IDisposable

    Private Form As PN_MySQL_Backup.frmBackup
    Private ReadOnly Loaded As New Threading.ManualResetEvent(False)

    ''' <summary>Opens the window; its Load may bring a message that the test answers first.</summary>
    Public Sub New()
        Dim UiThread As New Threading.Thread(Sub()
                                                 Form = New PN_MySQL_Backup.frmBackup
                                                 AddHandler Form.Load, Sub() Loaded.Set()
                                                 Application.Run(Form)
                                             End Sub)
        UiThread.SetApartmentState(Threading.ApartmentState.STA)
        UiThread.IsBackground = True
        UiThread.Start()
    End Sub

    Public Function Find(Of T As Control)(ByVal Name As String) As T
        Return CType(Form.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>Does something on the UI thread and waits for it; for what brings no message.</summary>
    Public Function Ui(Of T)(ByVal Action As Func(Of T)) As T
        Loaded.WaitOne(60000)
        Return CType(Form.Invoke(Action), T)
    End Function

    Public Sub Ui(ByVal Action As Action)
        Loaded.WaitOne(60000)
        Form.Invoke(Action)
    End Sub

    ''' <summary>Does something on the UI thread without waiting, as a message may follow.</summary>
    Public Sub Act(ByVal Action As Action)
        Loaded.WaitOne(60000)
        Form.BeginInvoke(Action)
    End Sub

    Public Sub Click(ByVal Name As String)
        Act(Sub() Find(Of Button)(Name).PerformClick())
    End Sub

    Public Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Deadline As Date = Now.AddSeconds(60)
        Do Until Ui(Condition)
            If Now > Deadline Then Throw New TimeoutException("The window did not get there")
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Waits for a message box, clicks its button Answer and returns its text.</summary>
    Public Function Message(Optional ByVal Answer As String = "OK") As String
        Dim Deadline As Date = Now.AddSeconds(60)
        Do
            Dim Box As Form = Nothing
            Try
                Box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(F) F.GetType().Name = "MessageBoxForm" AndAlso F.Visible)
            Catch ex As InvalidOperationException
            End Try
            If Box IsNot Nothing Then
                Dim Text As String = CStr(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                Box.Invoke(Sub() Box.Controls.OfType(Of Button).First(Function(B) B.Text = Answer).PerformClick())
                Do While Box.Visible
                    Threading.Thread.Sleep(50)
                Loop
                Return Text
            End If
            If Now > Deadline Then Throw New TimeoutException("No message came")
            Threading.Thread.Sleep(100)
        Loop
    End Function

    Public Function Items(ByVal ListView As String) As List(Of String)
        Return Ui(Function() Find(Of ListView)(ListView).Items.Cast(Of ListViewItem).Select(Function(I) I.Text).ToList())
    End Function

    Public Function CheckedItems(ByVal ListView As String) As List(Of String)
        Return Ui(Function() Find(Of ListView)(ListView).CheckedItems.Cast(Of ListViewItem).Select(Function(I) I.Text).ToList())
    End Function

    Public Sub Check(ByVal ListView As String, ByVal Item As String, Optional ByVal Checked As Boolean = True)
        Ui(Sub() Find(Of ListView)(ListView).Items.Cast(Of ListViewItem).First(Function(I) I.Text = Item).Checked = Checked)
    End Sub

    ''' <summary>Checks a database on the Export tab and waits for its tables.</summary>
    Public Sub ChooseExportDatabase(ByVal Database As String)
        Check("ListView2", Database)
        WaitFor(Function() Not Find(Of ProgressBar)("ProgressBar1").Visible)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ui(Sub() Form.Close())
    End Sub

End Class
