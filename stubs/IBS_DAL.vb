' Stand-in for the host's IBS_DAL library: its DataContext over a SQLite database file made from
' schema.sql. The tables are read with plain SELECTs, and the plug-in's LINQ query runs over the rows.
Imports Mono.Data.Sqlite

Namespace IBS_DAL
    Public Class IBSDataContext
        Inherits Data.Linq.DataContext

        Public Sub New(sDatabaseFile As String)
            MyBase.New(New SqliteConnection("Data Source=" & sDatabaseFile))
        End Sub

        Public ReadOnly Property TranHeads As IEnumerable(Of TranHead)
            Get
                Return ExecuteQuery(Of TranHead)("SELECT THTranCode, THDate, THLedger, THTotValueF FROM TranHead")
            End Get
        End Property

        Public ReadOnly Property TranCodes As IEnumerable(Of TranCode)
            Get
                Return ExecuteQuery(Of TranCode)("SELECT TCCode, TCUsesLines FROM TranCode")
            End Get
        End Property
    End Class

    Public Class TranHead
        Public Property THTranCode As String
        Public Property THDate As Date
        Public Property THLedger As String
        Public Property THTotValueF As Decimal
    End Class

    Public Class TranCode
        Public Property TCCode As String
        Public Property TCUsesLines As String
    End Class
End Namespace
