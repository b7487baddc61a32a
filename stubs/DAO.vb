' Stand-in for DAO and the Jet engine, which this machine doesn't have: the database file is read as
' DataSet XML, and "Select * From <table> Where <condition>" runs through DataTable.Select.

Namespace DAO

    Public Class DBEngine

        Public Function OpenDatabase(ByVal Name As String) As Database
            Dim DS As New DataSet
            DS.ReadXml(Name)
            Return New Database(DS)
        End Function

    End Class

    Public Class Database

        Private ReadOnly Source As DataSet

        Friend Sub New(ByVal Source As DataSet)
            Me.Source = Source
        End Sub

        Public Function OpenRecordset(ByVal Name As String) As Recordset
            Dim Query As Match = Regex.Match(Name, "^\s*Select\s+\*\s+From\s+(\w+)(?:\s+Where\s+(.+))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not Query.Success Then Throw New ArgumentException("Unsupported query: " & Name)
            Dim Table As DataTable = Source.Tables(Query.Groups(1).Value)
            If Table Is Nothing Then Throw New ArgumentException("Table not found: " & Query.Groups(1).Value)
            Return New Recordset(Table.Select(Query.Groups(2).Value))
        End Function

        ''' <summary>The file was read whole when it was opened, so there is nothing to release.</summary>
        Public Sub Close()
        End Sub

    End Class

    Public Class Recordset

        Private ReadOnly Rows() As DataRow
        Private Position As Integer

        Friend Sub New(ByVal Rows() As DataRow)
            Me.Rows = Rows
        End Sub

        ''' <summary>As in DAO, there is no current record to move to in an empty recordset.</summary>
        Public Sub MoveFirst()
            If Rows.Length = 0 Then Throw New InvalidOperationException("No current record.")
            Position = 0
        End Sub

        Public Sub MoveNext()
            Position += 1
        End Sub

        ''' <summary>The rows are held in memory, so there is nothing to release.</summary>
        Public Sub Close()
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Length
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Return New Field(Rows(Position)(Name))
            End Get
        End Property

    End Class

    Public Class Field

        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal Value As Object)
            Me.Value = Value
        End Sub

    End Class

End Namespace
