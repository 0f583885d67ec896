' Holds a reader and a DataSet as untyped public fields.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class UDataResult
    Public DataReader
    Public DataSet

End Class
