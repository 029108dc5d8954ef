''' <summary>
''' Parses a connection string, product level and range type name from the command line, then prints
''' one ID from GetNewID outside a transaction and one inside it.
''' </summary>
Module Program
    ' Usage: dotnet run --project example -- "<ODBC connection string>" <ProductLevelID> <IDRangeType name>
    Sub Main(ByVal args() As String)
        Dim level As Int32 = args(1)
        Dim type As IDs.IDRangeType = [Enum].Parse(GetType(IDs.IDRangeType), args(2))
        Using cnn As New OdbcConnection(args(0))
            cnn.Open()
            Console.WriteLine("GetNewID: " & IDs.GetNewID(cnn, level, type))
            Dim trans As OdbcTransaction = cnn.BeginTransaction()
            Console.WriteLine("GetNewID in a transaction: " & IDs.GetNewID(cnn, trans, level, type))
            ' The transaction is rolled back and never committed.
            trans.Rollback()
        End Using
    End Sub
End Module
