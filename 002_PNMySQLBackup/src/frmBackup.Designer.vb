<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBackup))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnExportFile = New System.Windows.Forms.Button()
        Me.txtExportFile = New System.Windows.Forms.TextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cbDBs = New System.Windows.Forms.ComboBox()
        Me.btnSaveConfig = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.txtPW = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.cbProcedures = New System.Windows.Forms.CheckBox()
        Me.cbFunctions = New System.Windows.Forms.CheckBox()
        Me.cbEvents = New System.Windows.Forms.CheckBox()
        Me.cbViews = New System.Windows.Forms.CheckBox()
        Me.cbTrigger = New System.Windows.Forms.CheckBox()
        Me.btnUnselectAll = New System.Windows.Forms.Button()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.btnImportFile = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtImportFile = New System.Windows.Forms.TextBox()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "SQL-Datei"
        '
        'btnExportFile
        '
        Me.btnExportFile.Location = New System.Drawing.Point(312, 4)
        Me.btnExportFile.Name = "btnExportFile"
        Me.btnExportFile.Size = New System.Drawing.Size(31, 23)
        Me.btnExportFile.TabIndex = 15
        Me.btnExportFile.Text = "..."
        Me.btnExportFile.UseVisualStyleBackColor = True
        '
        'txtExportFile
        '
        Me.txtExportFile.Location = New System.Drawing.Point(129, 6)
        Me.txtExportFile.Name = "txtExportFile"
        Me.txtExportFile.Size = New System.Drawing.Size(164, 20)
        Me.txtExportFile.TabIndex = 14
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 386)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(863, 23)
        Me.ProgressBar1.TabIndex = 15
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BackgroundWorker1
        '
        '
        'BackgroundWorker2
        '
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(483, 91)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(361, 245)
        Me.ListView1.TabIndex = 18
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'ListView2
        '
        Me.ListView2.Location = New System.Drawing.Point(483, 6)
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(361, 79)
        Me.ListView2.TabIndex = 19
        Me.ListView2.UseCompatibleStateImageBehavior = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(867, 368)
        Me.TabControl1.TabIndex = 20
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.cbDBs)
        Me.TabPage1.Controls.Add(Me.btnSaveConfig)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txtPort)
        Me.TabPage1.Controls.Add(Me.txtPW)
        Me.TabPage1.Controls.Add(Me.txtUser)
        Me.TabPage1.Controls.Add(Me.txtServer)
        Me.TabPage1.Controls.Add(Me.cbProcedures)
        Me.TabPage1.Controls.Add(Me.cbFunctions)
        Me.TabPage1.Controls.Add(Me.cbEvents)
        Me.TabPage1.Controls.Add(Me.cbViews)
        Me.TabPage1.Controls.Add(Me.cbTrigger)
        Me.TabPage1.Controls.Add(Me.btnUnselectAll)
        Me.TabPage1.Controls.Add(Me.btnSelectAll)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.ListView1)
        Me.TabPage1.Controls.Add(Me.ListView2)
        Me.TabPage1.Controls.Add(Me.txtExportFile)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.btnExport)
        Me.TabPage1.Controls.Add(Me.btnExportFile)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(859, 342)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Export"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(375, 170)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(96, 31)
        Me.Label10.TabIndex = 39
        Me.Label10.Text = "ZENDAVIO-Datenbanken auswählen"
        '
        'cbDBs
        '
        Me.cbDBs.FormattingEnabled = True
        Me.cbDBs.Items.AddRange(New Object() {"Adressen", "Daten", "Material", "Wartung", "Lager", "Angebot", "Arbeit", "Auftrag", "Barverk", "Bestell", "BlgEinst", "Gaeb", "Gutschr", "Liefers", "Packen", "Projekt", "Rechnung", "Briefe", "Set", "HwSystem"})
        Me.cbDBs.Location = New System.Drawing.Point(375, 204)
        Me.cbDBs.Name = "cbDBs"
        Me.cbDBs.Size = New System.Drawing.Size(102, 21)
        Me.cbDBs.TabIndex = 38
        '
        'btnSaveConfig
        '
        Me.btnSaveConfig.Image = My.Resources.Resources.floppy_disk
        Me.btnSaveConfig.Location = New System.Drawing.Point(288, 254)
        Me.btnSaveConfig.Name = "btnSaveConfig"
        Me.btnSaveConfig.Size = New System.Drawing.Size(55, 43)
        Me.btnSaveConfig.TabIndex = 37
        Me.btnSaveConfig.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 276)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(26, 13)
        Me.Label9.TabIndex = 36
        Me.Label9.Text = "Port"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 253)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 13)
        Me.Label8.TabIndex = 35
        Me.Label8.Text = "Passwort"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 230)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "Benutzer"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 207)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 13)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "Server"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(129, 277)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(100, 20)
        Me.txtPort.TabIndex = 32
        '
        'txtPW
        '
        Me.txtPW.Location = New System.Drawing.Point(129, 254)
        Me.txtPW.Name = "txtPW"
        Me.txtPW.Size = New System.Drawing.Size(100, 20)
        Me.txtPW.TabIndex = 31
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(129, 230)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(100, 20)
        Me.txtUser.TabIndex = 30
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(129, 207)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(100, 20)
        Me.txtServer.TabIndex = 29
        '
        'cbProcedures
        '
        Me.cbProcedures.AutoSize = True
        Me.cbProcedures.Location = New System.Drawing.Point(389, 318)
        Me.cbProcedures.Name = "cbProcedures"
        Me.cbProcedures.Size = New System.Drawing.Size(80, 17)
        Me.cbProcedures.TabIndex = 28
        Me.cbProcedures.Text = "Procedures"
        Me.cbProcedures.UseVisualStyleBackColor = True
        '
        'cbFunctions
        '
        Me.cbFunctions.AutoSize = True
        Me.cbFunctions.Location = New System.Drawing.Point(389, 295)
        Me.cbFunctions.Name = "cbFunctions"
        Me.cbFunctions.Size = New System.Drawing.Size(72, 17)
        Me.cbFunctions.TabIndex = 27
        Me.cbFunctions.Text = "Functions"
        Me.cbFunctions.UseVisualStyleBackColor = True
        '
        'cbEvents
        '
        Me.cbEvents.AutoSize = True
        Me.cbEvents.Location = New System.Drawing.Point(389, 274)
        Me.cbEvents.Name = "cbEvents"
        Me.cbEvents.Size = New System.Drawing.Size(59, 17)
        Me.cbEvents.TabIndex = 26
        Me.cbEvents.Text = "Events"
        Me.cbEvents.UseVisualStyleBackColor = True
        '
        'cbViews
        '
        Me.cbViews.AutoSize = True
        Me.cbViews.Location = New System.Drawing.Point(389, 253)
        Me.cbViews.Name = "cbViews"
        Me.cbViews.Size = New System.Drawing.Size(54, 17)
        Me.cbViews.TabIndex = 25
        Me.cbViews.Text = "Views"
        Me.cbViews.UseVisualStyleBackColor = True
        '
        'cbTrigger
        '
        Me.cbTrigger.AutoSize = True
        Me.cbTrigger.Location = New System.Drawing.Point(389, 232)
        Me.cbTrigger.Name = "cbTrigger"
        Me.cbTrigger.Size = New System.Drawing.Size(64, 17)
        Me.cbTrigger.TabIndex = 24
        Me.cbTrigger.Text = "Triggers"
        Me.cbTrigger.UseVisualStyleBackColor = True
        '
        'btnUnselectAll
        '
        Me.btnUnselectAll.Image = My.Resources.Resources.checkbox_unchecked
        Me.btnUnselectAll.Location = New System.Drawing.Point(426, 119)
        Me.btnUnselectAll.Name = "btnUnselectAll"
        Me.btnUnselectAll.Size = New System.Drawing.Size(45, 38)
        Me.btnUnselectAll.TabIndex = 23
        Me.btnUnselectAll.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Image = My.Resources.Resources.checkbox
        Me.btnSelectAll.Location = New System.Drawing.Point(375, 119)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(45, 38)
        Me.btnSelectAll.TabIndex = 22
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(396, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Tabellen"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(396, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Datenbanken"
        '
        'btnExport
        '
        Me.btnExport.Image = My.Resources.Resources.export
        Me.btnExport.Location = New System.Drawing.Point(13, 78)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(330, 79)
        Me.btnExport.TabIndex = 9
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.ListView3)
        Me.TabPage2.Controls.Add(Me.btnImportFile)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.txtImportFile)
        Me.TabPage2.Controls.Add(Me.btnImport)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(859, 342)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Import"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(396, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 13)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Datenbanken"
        '
        'ListView3
        '
        Me.ListView3.Location = New System.Drawing.Point(483, 6)
        Me.ListView3.Name = "ListView3"
        Me.ListView3.Size = New System.Drawing.Size(361, 330)
        Me.ListView3.TabIndex = 21
        Me.ListView3.UseCompatibleStateImageBehavior = False
        '
        'btnImportFile
        '
        Me.btnImportFile.Location = New System.Drawing.Point(312, 4)
        Me.btnImportFile.Name = "btnImportFile"
        Me.btnImportFile.Size = New System.Drawing.Size(31, 23)
        Me.btnImportFile.TabIndex = 18
        Me.btnImportFile.Text = "..."
        Me.btnImportFile.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 9)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "SQL-Datei"
        '
        'txtImportFile
        '
        Me.txtImportFile.Location = New System.Drawing.Point(129, 6)
        Me.txtImportFile.Name = "txtImportFile"
        Me.txtImportFile.Size = New System.Drawing.Size(164, 20)
        Me.txtImportFile.TabIndex = 17
        '
        'btnImport
        '
        Me.btnImport.Image = My.Resources.Resources.import
        Me.btnImport.Location = New System.Drawing.Point(13, 78)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(330, 79)
        Me.btnImport.TabIndex = 16
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'BackgroundWorker3
        '
        '
        'frmBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(882, 421)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmBackup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MySQL Backup"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnExportFile As System.Windows.Forms.Button
    Friend WithEvents txtExportFile As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnImportFile As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtImportFile As System.Windows.Forms.TextBox
    Friend WithEvents btnUnselectAll As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ListView3 As System.Windows.Forms.ListView
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents cbFunctions As System.Windows.Forms.CheckBox
    Friend WithEvents cbEvents As System.Windows.Forms.CheckBox
    Friend WithEvents cbViews As System.Windows.Forms.CheckBox
    Friend WithEvents cbTrigger As System.Windows.Forms.CheckBox
    Friend WithEvents cbProcedures As System.Windows.Forms.CheckBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtPW As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSaveConfig As System.Windows.Forms.Button
    Friend WithEvents cbDBs As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label

End Class
