''' <summary>
''' Stores a few fixed rows in a SQLite file and reads them back, first with the forward-only
''' reader, then as a named table. The connection string is the first argument, else example.db
''' in the current folder.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim db As New UDALib.UDataAccess
        db.ConnectionString = If(args.Length > 0, args(0), "Data Source=example.db")
        db.Open()
        Console.WriteLine("DBType: " & db.DBType)

        For Each sql In {"DROP TABLE IF EXISTS Goods",
                         "CREATE TABLE Goods (Code TEXT, Name TEXT, Price INTEGER)",
                         "INSERT INTO Goods VALUES ('G001', 'Pencil', 80), ('G002', 'Notebook', 150), ('G003', 'Eraser', 60)"}
            db.CommandText = sql
            db.ExecuteNonQuery()
        Next

        Console.WriteLine("datareader:")
        db.GetResultSet("datareader", "SELECT Code, Name, Price FROM Goods ORDER BY Code")
        Do Until db.EOF("datareader")
            Dim row = db.DataResults("datareader")
            Console.WriteLine("  " & row("Code") & " " & row("Name") & " " & row("Price"))
            db.MoveNext("datareader")
        Loop
        db.ReleaseResult("datareader")

        db.GetResultSet("Goods", "SELECT Code, Name, Price FROM Goods ORDER BY Price")
        Console.WriteLine("Goods: " & db.RecordCount("Goods") & " rows")
        db.MoveLast("Goods")
        Dim dearest = db.DataResults("Goods")
        Console.WriteLine("  dearest: " & dearest("Name") & " " & dearest("Price"))

        db.Close()
    End Sub
End Module
