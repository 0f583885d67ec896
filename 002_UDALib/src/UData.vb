' Wraps one database connection, either SqlClient or OleDb depending on DBType, and runs every
' query through a single command created when the connection opens, so Open must come first.
' GetResultSet loads results either into one forward-only reader or as a named table in a shared
' DataSet, and each table gets an mDataSetDim entry holding its current row. The navigation
' methods take a result name: "datareader" in any letter case means the reader, and any other
' string names a table. Fill and ExecuteReader hand results to the caller without touching this
' cursor state.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient 

Public Class UDataAccess
    ''' <summary>
    ''' Compared case-sensitively with "SQL"; that value selects SqlClient and any other non-blank
    ''' value selects OleDb. If it is blank, the first open sets it.
    ''' </summary>
    Public DBType As String
    Public ConnectionString As String
    Public DBConnection 
    Public Command
    Public CommandText As String
    Public DataAdapter 
    Public DataReaders
    Public DataSet
    ''' <summary>
    ''' Row cursors for tables loaded by GetResultSet. Live entries occupy indexes 0 to UBound-1 and
    ''' the last slot stays empty, so every lookup loop scans only that range; after two loads
    ''' UBound is 2 and the entries sit at 0 and 1.
    ''' </summary>
    Public mDataSetDim() As UData
    ''' <summary>
    ''' End flag for the reader only, set from the result of Read each time the reader advances.
    ''' </summary>
    Public mEOF As Boolean

    ''' <summary>
    ''' Utname is a table name in DataSet and URow the zero-based index of that table's current row.
    ''' </summary>
    Public Structure UData
        Public Utname As String
        Public URow As Integer
    End Structure

    Public Sub Open()
        OpenMethod(ConnectionString)
    End Sub

    Public Sub Open(ConnectionString As String)
        OpenMethod(ConnectionString)
    End Sub

    Private Sub OpenMethod(ConnectionString As String)
        ' A "provider" keyword in the connection string, in any case, means OleDb. The inferred
        ' type stays in DBType, so later opens reuse it even with a different string.
        If Trim(DBType) = "" Then
            If InStr(1, LCase(ConnectionString), "provider") Then
                DBType = "OLEDB"
            Else
                DBType = "SQL"
            End If
        End If

        Dim SQLConn As SqlConnection
        Dim OLEDBConn As OleDbConnection

        If DBType = "SQL" Then
            SQLConn = New SqlClient.SqlConnection(ConnectionString)
            SQLConn.Open()
            DBConnection = SQLConn
        Else
            OLEDBConn = New OleDb.OleDbConnection(ConnectionString)
            OLEDBConn.Open()
            DBConnection = OLEDBConn
        End If


        If DBType = "SQL" Then
            Dim SQLComm As SqlClient.SqlCommand
            ' The command starts with empty text and stays bound to this connection; each query
            ' method sets the text before running it.
            SQLComm = New SqlClient.SqlCommand("", DBConnection)
            Command = SQLComm
        Else
            Dim OLEDBComm As OleDb.OleDbCommand
            OLEDBComm = New OleDb.OleDbCommand("", DBConnection)
            Command = OLEDBComm
        End If

    End Sub


    Public Sub Close()
        DBConnection.Close()
    End Sub

    Public Sub ReleaseResult(ResultType As String)
        If LCase(ResultType) = "datareader" Then
            DataReaders.Close()
            DataReaders = Nothing
        Else
            DataSet.Tables.Remove(ResultType)
            ' The released table's cursor entry loses its name, so a table loaded again under the
            ' same name is found at its own new entry.
            Dim i As Integer
            For i = 0 To UBound(mDataSetDim) - 1
                If mDataSetDim(i).Utname = ResultType Then
                    Exit For
                End If
            Next i
            mDataSetDim(i).Utname = Nothing
        End If
    End Sub

    Public Sub ReleaseAllResult()
        If Not IsNothing(DataReaders) Then
            DataReaders.Close()
            DataReaders = Nothing
        End If

        ' This drops the whole DataSet but leaves mDataSetDim as it is, so the next table load
        ' sees DataSet as Nothing, shrinks the array back to two slots and reuses slot 0.
        If Not IsNothing(DataSet) Then
            DataSet = Nothing
            DataAdapter = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs the CommandText field. When pDataSet is Nothing, a new DataSet is filled and returned
    ''' through it. The table stays with the caller, so the cursor methods cannot reach it; only the
    ''' adapter is kept.
    ''' </summary>
    Public Function Fill(ByRef pDataSet As Object, TableName As String)
        Dim oledba As OleDbDataAdapter
        Dim oleds As DataSet
        Dim sqlda As SqlDataAdapter
        Dim sqlds As DataSet

        Command.CommandText = CommandText

        If DBType <> "SQL" Then
            oledba = New OleDbDataAdapter
            oleds = New DataSet

            oledba.SelectCommand = Command

            If IsNothing(pDataSet) Then
                oledba.Fill(oleds, TableName)
                pDataSet = oleds
            Else
                oledba.Fill(pDataSet, TableName)
            End If

            DataAdapter = oledba
        Else
            sqlda = New SqlDataAdapter
            sqlds = New DataSet

            sqlda.SelectCommand = Command
            If IsNothing(pDataSet) Then
                sqlda.Fill(sqlds, TableName)
                pDataSet = sqlds
            Else
                sqlda.Fill(pDataSet, TableName)
            End If

            DataAdapter = sqlda
        End If

    End Function

    Public Function ExecuteReader()
        Command.CommandText = CommandText
        ' The reader goes to the caller and is not stored in DataReaders, so the reader forms of
        ' MoveNext, Move and EOF do not see it.
        ExecuteReader = Command.ExecuteReader()
    End Function

    Public Function ExecuteNonQuery() As Integer
        Command.CommandText = CommandText
        ExecuteNonQuery = Command.ExecuteNonQuery()
    End Function
    Public Function DataTables(TableName As String)
        DataTables = DataSet.Tables(TableName)
    End Function

    Public Function DataResults(ResultType As String)
        If LCase(ResultType) = "datareader" Then
            DataResults = DataReaders
        Else
            Dim i As Integer

            For i = 0 To UBound(mDataSetDim) - 1
                If mDataSetDim(i).Utname = ResultType Then
                    Exit For
                End If
            Next i
            ' Returns the DataRow at the table's cursor: after GetResultSet and two MoveNext
            ' calls, URow is 2 and the third row comes back. For the reader, the reader itself is
            ' returned, sitting on its current record.
            DataResults = DataSet.Tables(ResultType).Rows(mDataSetDim(i).URow)
        End If
    End Function

    Public Sub MoveFirst(ResultType As String)
        If LCase(ResultType) = "datareader" Then
            ' A forward-only reader cannot rewind, so this does nothing for it.
            Exit Sub
        End If
        Dim i As Integer
        For i = 0 To UBound(mDataSetDim) - 1
            If mDataSetDim(i).Utname = ResultType Then
                Exit For
            End If
        Next i

        mDataSetDim(i).URow = 0
    End Sub

    Public Sub MoveLast(ResultType As String)
        If LCase(ResultType) = "datareader" Then
            Exit Sub
        End If
        Dim i As Integer
        For i = 0 To UBound(mDataSetDim) - 1
            If mDataSetDim(i).Utname = ResultType Then
                Exit For
            End If
        Next i

        ' On an empty table this sets the cursor to -1.
        mDataSetDim(i).URow = DataSet.Tables(ResultType).Rows.Count - 1
    End Sub

    ''' <summary>
    ''' For the reader no value is assigned, so the function returns 0.
    ''' </summary>
    Public Function RecordCount(ResultType As String) As Integer
        If LCase(ResultType) <> "datareader" Then
            Dim i As Integer
            For i = 0 To UBound(mDataSetDim) - 1
                If mDataSetDim(i).Utname = ResultType Then
                    Exit For
                End If
            Next i

            RecordCount = DataSet.Tables(ResultType).Rows.Count
        End If
    End Function

    Public Sub MovePrevious(ResultType As String)
        If LCase(ResultType) = "datareader" Then
            Exit Sub
        End If

        Dim i As Integer
        For i = 0 To UBound(mDataSetDim) - 1
            If mDataSetDim(i).Utname = ResultType Then
                Exit For
            End If
        Next i

        ' No lower bound is applied: stepping back from row 0 gives -1, which EOF reports as not
        ' at end.
        mDataSetDim(i).URow -= 1
    End Sub

    Public Sub MoveNext(ResultType As String)
        If LCase(ResultType) = "datareader" Then
            mEOF = Not DataReaders.Read
        Else
            Dim i As Integer
            For i = 0 To UBound(mDataSetDim) - 1
                If mDataSetDim(i).Utname = ResultType Then
                    Exit For
                End If
            Next i
            mDataSetDim(i).URow += 1
        End If
    End Sub

    Public Sub Move(ResultType As String, n As Integer)
        If LCase(ResultType) = "datareader" Then
            Dim i As Integer
            ' Reads up to n records and stops at the first failed read; with n of zero or less
            ' nothing is read and mEOF keeps its value.
            For i = 0 To n - 1
                If DataReaders.Read Then
                    mEOF = False
                Else
                    mEOF = True
                    Exit For
                End If
            Next i
        Else
            Dim i As Integer
            For i = 0 To UBound(mDataSetDim) - 1
                If mDataSetDim(i).Utname = ResultType Then
                    Exit For
                End If
            Next i
            ' Table cursors move by n in either direction and are not clamped to the row range.
            mDataSetDim(i).URow = mDataSetDim(i).URow + n
        End If
    End Sub

    Public Function EOF(ResultType As String) As Boolean
        If LCase(ResultType) = "datareader" Then
            EOF = mEOF
        Else
            Dim i As Integer
            For i = 0 To UBound(mDataSetDim) - 1
                If mDataSetDim(i).Utname = ResultType Then
                    Exit For
                End If
            Next i
            ' The cursor is at end once it passes the last row: with 3 rows, URow 3 gives 3 < 4,
            ' True, while URow 2 gives 3 < 3, False.
            If DataSet.Tables(ResultType).Rows.Count < mDataSetDim(i).URow + 1 Then
                EOF = True
            Else
                EOF = False
            End If
        End If
    End Function

    Public Sub GetResultSet(ResultType As String, SQLText As String)
        Dim OLEReader As OleDbDataReader
        Dim SQLReader As SqlDataReader
        Dim OLEda As OleDbDataAdapter
        Dim OLEDs As DataSet
        Dim SQLda As SqlDataAdapter
        Dim SQLds As DataSet

        ' Uses SQLText, not the CommandText field.
        Command.CommandText = SQLText

        If LCase(ResultType) = "datareader" Then
            If DBType <> "SQL" Then
                OLEReader = Command.ExecuteReader
                DataReaders = OLEReader
                ' This first Read leaves the reader on the first record, so DataResults can use it
                ' before any MoveNext; an empty result sets mEOF at once.
                mEOF = Not DataReaders.Read
            Else
                SQLReader = Command.ExecuteReader
                DataReaders = SQLReader
                mEOF = Not DataReaders.Read
            End If
        Else
            If DBType <> "SQL" Then
                OLEda = New OleDbDataAdapter
                OLEDs = New DataSet

                OLEda.SelectCommand = Command

                If IsNothing(DataSet) Then
                    OLEda.Fill(OLEDs, ResultType)
                    DataSet = OLEDs
                    ' Upper bound 1 gives two slots: the first for this table and the second kept
                    ' empty.
                    ReDim Preserve mDataSetDim(1)
                    mDataSetDim(0).Utname = ResultType
                    mDataSetDim(0).URow = 0
                Else
                    OLEda.Fill(DataSet, ResultType)
                    ' Grows the array by one and writes into the previous spare slot, leaving the
                    ' new last slot empty.
                    ReDim Preserve mDataSetDim(UBound(mDataSetDim ) + 1)
                    mDataSetDim(UBound(mDataSetDim) - 1).Utname = ResultType
                    mDataSetDim(UBound(mDataSetDim ) - 1).URow = 0
                End If
                DataAdapter = OLEda

            Else
                SQLda = New SqlDataAdapter
                SQLds = New DataSet
                SQLda.SelectCommand = Command
                If IsNothing(DataSet) Then
                    SQLda.Fill(SQLds, ResultType)
                    DataSet = SQLds
                    ReDim Preserve mDataSetDim(1)
                    mDataSetDim(0).Utname = ResultType
                    mDataSetDim(0).URow = 0
                Else
                    SQLda.Fill(DataSet, ResultType)
                    ReDim Preserve mDataSetDim(UBound(mDataSetDim) + 1)
                    mDataSetDim(UBound(mDataSetDim) - 1).Utname = ResultType
                    mDataSetDim(UBound(mDataSetDim) - 1).URow = 0

                End If
                DataAdapter = SQLda
            End If

        End If
    End Sub


End Class
