''' <summary>
''' Each test runs through UDataAccess on a new SQLite file, once with a plain connection string
''' (DBType SQL) and once with a Provider key (DBType OLEDB).
''' </summary>
Public Class UDataAccessTests
    ''' <summary>
    ''' The {0} placeholder takes a data file path. Without a Provider key the tests expect DBType
    ''' SQL, and with one they expect OLEDB.
    ''' </summary>
    Public Const Plain = "Data Source={0}"
    Public Const WithProvider = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}"
    ''' <summary>
    ''' MemberData theories take each string here in turn, so every such test runs once per
    ''' connection style.
    ''' </summary>
    Public Shared ReadOnly Connections As New TheoryData(Of String) From {Plain, WithProvider}

    ' Opens a new file holding Items with the rows (1, 'a'), (2, 'b') and (3, 'c').
    Private Shared Function OpenWithItems(connection As String) As UDALib.UDataAccess
        Dim db As New UDALib.UDataAccess
        ' GetTempFileName creates a new empty file on each call, so each test starts with its own
        ' database and no tables left by other tests.
        db.ConnectionString = String.Format(connection, IO.Path.GetTempFileName())
        db.Open()
        db.CommandText = "CREATE TABLE Items (Id INTEGER, Name TEXT)"
        db.ExecuteNonQuery()
        db.CommandText = "INSERT INTO Items VALUES (1, 'a'), (2, 'b'), (3, 'c')"
        ' ExecuteNonQuery is expected to return the affected row count, so one INSERT of three
        ' rows gives 3.
        Assert.Equal(3, db.ExecuteNonQuery())
        Return db
    End Function

    ' The Name field of the row that DataResults gives for the result.
    Private Shared Function NameAt(db As UDALib.UDataAccess, result As String) As String
        ' DataResults returns the current row of the named result, and that row is indexed by
        ' column name.
        Return db.DataResults(result)("Name")
    End Function

    <Theory>
    <InlineData(Plain, "SQL", GetType(SqlClient.SqlCommand))>
    <InlineData(WithProvider, "OLEDB", GetType(OleDb.OleDbCommand))>
    Public Sub OpenInfersDBTypeAndCloseClosesTheConnection(connection As String, dbType As String, commandType As Type)
        Dim db = OpenWithItems(connection)
        Assert.Equal(dbType, db.DBType)
        Assert.IsType(commandType, db.Command)

        ' Only Ids 2 and 3 match Id > 1, so two rows change.
        db.CommandText = "UPDATE Items SET Name = 'z' WHERE Id > 1"
        Assert.Equal(2, db.ExecuteNonQuery())

        db.Close()
        Assert.Equal(ConnectionState.Closed, db.DBConnection.State)
    End Sub

    <Fact>
    Public Sub DBTypeOtherThanSQLTakesTheOleDbBranchEverywhere()
        Dim db As New UDALib.UDataAccess
        ' DBType is set before Open and the connection string has no Provider key. The test
        ' expects the connection to be OleDb anyway, so a set DBType other than SQL decides the
        ' branch.
        db.DBType = "oledb"
        db.Open(String.Format(Plain, IO.Path.GetTempFileName()))
        Assert.IsType(Of OleDb.OleDbConnection)(db.DBConnection)

        ' The name "datareader" takes the forward-only reader path. Any other name, such as
        ' "table" below, gives a table in DataSet.
        db.GetResultSet("datareader", "SELECT 'a' AS Name")
        Assert.Equal("a", NameAt(db, "datareader"))
        db.ReleaseResult("datareader")
        db.GetResultSet("table", "SELECT 'b' AS Name")
        Assert.Equal("b", NameAt(db, "table"))
        db.CommandText = "SELECT 'c' AS Name"
        ' Fill is given Nothing here and is expected to build a DataSet holding the named table,
        ' which is then reached late-bound through Object.
        Dim made As Object = Nothing
        db.Fill(made, "filled")
        Assert.Equal("c", made.Tables("filled").Rows(0)("Name").ToString())
        db.Close()
    End Sub

    <Theory, MemberData(NameOf(Connections))>
    Public Sub ExecuteReaderReadsCommandTextsResult(connection As String)
        Dim db = OpenWithItems(connection)
        db.CommandText = "SELECT Name FROM Items WHERE Id >= 2 ORDER BY Id"
        Dim reader = db.ExecuteReader()
        Assert.True(reader.Read())
        Assert.Equal("b", CStr(reader("Name")))
        Assert.True(reader.Read())
        Assert.Equal("c", CStr(reader("Name")))
        Assert.False(reader.Read())
        reader.Close()
        db.Close()
    End Sub

    <Theory, MemberData(NameOf(Connections))>
    Public Sub FillMakesOrAddsToADataSet(connection As String)
        Dim db = OpenWithItems(connection)
        db.CommandText = "SELECT * FROM Items"
        Dim made As Object = Nothing
        db.Fill(made, "All")
        Assert.Equal(3, made.Tables("All").Rows.Count)

        Dim given As New DataSet
        given.Tables.Add("Other")
        db.CommandText = "SELECT * FROM Items WHERE Id = 2"
        db.Fill(given, "Two")
        Assert.Equal(2, given.Tables.Count)
        Assert.Equal("b", given.Tables("Two").Rows(0)("Name").ToString())
        db.Close()
    End Sub

    <Theory, MemberData(NameOf(Connections))>
    Public Sub DataReaderResultWalksToEOF(connection As String)
        Dim db = OpenWithItems(connection)
        ' The result is opened as "DataReader" but read as "datareader", so the test expects names
        ' to match without regard to case.
        db.GetResultSet("DataReader", "SELECT Name FROM Items ORDER BY Id")
        Assert.False(db.EOF("datareader"))
        Assert.Equal("a", NameAt(db, "datareader"))
        db.MoveNext("datareader")
        Assert.Equal("b", NameAt(db, "datareader"))
        ' A move of 1 steps from row b to row c. The later move of 5 passes the end, so EOF
        ' becomes True.
        db.Move("datareader", 1)
        Assert.False(db.EOF("datareader"))
        Assert.Equal("c", NameAt(db, "datareader"))
        db.Move("datareader", 5)
        Assert.True(db.EOF("datareader"))
        db.ReleaseResult("datareader")

        ' No row has Id > 9, so EOF is True right after GetResultSet without any move.
        db.GetResultSet("datareader", "SELECT Name FROM Items WHERE Id > 9")
        Assert.True(db.EOF("datareader"))
        db.ReleaseResult("datareader")
        db.Close()
    End Sub

    <Theory, MemberData(NameOf(Connections))>
    Public Sub NamedResultsKeepTheirOwnRow(connection As String)
        Dim db = OpenWithItems(connection)
        db.GetResultSet("all", "SELECT Name FROM Items ORDER BY Id")
        ' "last" is sorted descending, so its first row is c.
        db.GetResultSet("last", "SELECT Name FROM Items ORDER BY Id DESC")
        Assert.Equal(3, db.RecordCount("all"))

        ' Moving "all" must leave "last" on its own row. Each named table keeps its own position.
        db.MoveLast("all")
        Assert.Equal("c", NameAt(db, "all"))
        Assert.Equal("c", NameAt(db, "last"))
        db.MovePrevious("all")
        Assert.Equal("b", NameAt(db, "all"))
        db.MoveFirst("all")
        Assert.Equal("a", NameAt(db, "all"))
        ' "last" runs c, b, a. Moving 2 from c reaches a, and one MoveNext after that goes past
        ' the end.
        db.Move("last", 2)
        Assert.Equal("a", NameAt(db, "last"))
        Assert.False(db.EOF("last"))
        db.MoveNext("last")
        Assert.True(db.EOF("last"))
        Assert.False(db.EOF("all"))
        db.MoveNext("all")
        Assert.Equal("b", NameAt(db, "all"))

        ' DataTables gives the same object as DataSet.Tables, not a copy.
        Assert.Same(db.DataSet.Tables("last"), db.DataTables("last"))
        db.Close()
    End Sub

    <Theory, MemberData(NameOf(Connections))>
    Public Sub ReleasedResultsGoAndGetResultSetWorksAgain(connection As String)
        Dim db = OpenWithItems(connection)
        db.GetResultSet("first", "SELECT Name FROM Items ORDER BY Id")
        db.GetResultSet("second", "SELECT * FROM Items")
        db.MoveLast("first")
        ' Releasing "first" removes only that table, and "second" stays.
        db.ReleaseResult("first")
        Assert.False(db.DataSet.Tables.Contains("first"))
        Assert.True(db.DataSet.Tables.Contains("second"))
        ' A released name can be opened again, and it starts on its first row.
        db.GetResultSet("first", "SELECT Name FROM Items ORDER BY Id")
        Assert.Equal("a", NameAt(db, "first"))

        db.GetResultSet("datareader", "SELECT * FROM Items")
        ' ReleaseAllResult sets both DataSet and DataReaders to Nothing. A later GetResultSet
        ' still has to work, as the lines below check.
        db.ReleaseAllResult()
        Assert.Null(db.DataSet)
        Assert.Null(db.DataReaders)

        db.GetResultSet("again", "SELECT Name FROM Items WHERE Id = 3")
        Assert.Equal(1, db.RecordCount("again"))
        Assert.Equal("c", NameAt(db, "again"))
        db.Close()
    End Sub
End Class
