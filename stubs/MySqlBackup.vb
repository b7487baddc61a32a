' Stand-in: MySqlBackup as the programs call it, in the namespace their files import. The served
' package MySqlBackup.NET.MySqlConnector does the dump and restore; this class adds only what the
' programs call and the package lacks.

Namespace MySql.Data.MySqlClient

    Public Class MySqlBackup
        Inherits MySqlConnector.MySqlBackup

        Public Shadows ImportInfo As New ImportInformations

        Public Sub New(ByVal cmd As MySqlCommand)
            MyBase.New(cmd)
            MyBase.ImportInfo = ImportInfo
        End Sub

        ''' <summary>
        ''' Raises the error that the package only keeps in LastError.
        ''' </summary>
        Public Shadows Sub ExportToFile(ByVal FilePath As String)
            MyBase.ExportToFile(FilePath)
            If LastError IsNot Nothing Then Throw LastError
        End Sub

        ''' <summary>
        ''' Restores the dump into ImportInfo.TargetDatabase, read with ImportInfo.DatabaseDefaultCharSet
        ''' where these are set, and raises the error that the package only keeps in LastError.
        ''' </summary>
        Public Shadows Sub ImportFromFile(ByVal FilePath As String)
            If ImportInfo.TargetDatabase <> "" Then Command.Connection.ChangeDatabase(ImportInfo.TargetDatabase)
            If ImportInfo.DatabaseDefaultCharSet <> "" Then
                Command.CommandText = "SET character_set_client = @cs, character_set_connection = @cs, character_set_results = @cs"
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@cs", ImportInfo.DatabaseDefaultCharSet)
                Command.ExecuteNonQuery()
                Command.Parameters.Clear()
            End If
            MyBase.ImportFromFile(FilePath)
            If LastError IsNot Nothing Then Throw LastError
        End Sub

    End Class

    Public Class ImportInformations
        Inherits MySqlConnector.ImportInformations

        ''' <summary>The database the dump is restored into.</summary>
        Public Property TargetDatabase As String = ""

        ''' <summary>The character set the dump is read with.</summary>
        Public Property DatabaseDefaultCharSet As String = ""
    End Class

End Namespace
