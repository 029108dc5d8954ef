''' <summary>
''' Checks the ID that IDs.GetNewID picks against rows placed in Products, MemberGroup and IDRange,
''' with and without a transaction. The constructor opens one ODBC connection from the POS_ODBC
''' environment variable and empties all three tables, so each test starts from no rows. Exec runs
''' every setup statement on that connection, inside trans once a test has begun one, so setup and
''' lookup see the same uncommitted rows.
''' </summary>
Public Class GetNewIDTests
    Implements IDisposable

    Private ReadOnly cnn As New OdbcConnection(Environment.GetEnvironmentVariable("POS_ODBC"))
    Private trans As OdbcTransaction

    Public Sub New()
        cnn.Open()
        Exec("Delete From Products")
        Exec("Delete From MemberGroup")
        Exec("Delete From IDRange")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cnn.Close()
    End Sub

    ''' <summary>
    ''' ODBC parameters are positional, so the values bind in order to the ? markers and the empty
    ''' names are not used.
    ''' </summary>
    Private Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As New OdbcCommand(sql, cnn, trans)
            For Each value In values
                cmd.Parameters.AddWithValue("", value)
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub AddRange(ByVal typeID As Int32, ByVal minID As Int32, ByVal maxID As Int32)
        Exec("Insert Into IDRange (IDRangeTypeID, ProductLevelID, MinID, MaxID) Values (?, 1, ?, ?)", typeID, minID, maxID)
    End Sub

    <Fact>
    Public Sub PlainOverloadGivesMaxPlusOne()
        Exec("Insert Into Products (ProductID) Values (?), (?)", 4, 7)
        Assert.Equal(8, IDs.GetNewID(cnn, 1, IDs.IDRangeType.Products))
        AddRange(3, 100, 200)
        Assert.Equal(100, IDs.GetNewID(cnn, 1, IDs.IDRangeType.Products))
    End Sub

    <Fact>
    Public Sub TransactionOverloadCountsRowsAddedInTheTransaction()
        AddRange(3, 1, 100)
        Exec("Insert Into Products (ProductID) Values (?)", 4)
        trans = cnn.BeginTransaction()
        Exec("Insert Into Products (ProductID) Values (?)", 9)
        ' Expected 10 is the highest ProductID, 9, which exists only inside trans, plus one.
        Assert.Equal(10, IDs.GetNewID(cnn, trans, 1, IDs.IDRangeType.Products))
        Exec("Update IDRange Set MinID = ?", 50)
        ' Raising MinID to 50 makes 50 the expected answer, though 9 is still the highest
        ' ProductID.
        Assert.Equal(50, IDs.GetNewID(cnn, trans, 1, IDs.IDRangeType.Products))
    End Sub

    <Fact>
    Public Sub EmptyTableStartsAtMinIDOfItsOwnRangeRowElseOne()
        AddRange(3, 500, 502)
        Assert.Equal(500, IDs.GetNewID(cnn, 1, IDs.IDRangeType.Products))
        Assert.Equal(1, IDs.GetNewID(cnn, 1, IDs.IDRangeType.MemberGroup))
        trans = cnn.BeginTransaction()
        Assert.Equal(500, IDs.GetNewID(cnn, trans, 1, IDs.IDRangeType.Products))
        Assert.Equal(1, IDs.GetNewID(cnn, trans, 1, IDs.IDRangeType.MemberGroup))
    End Sub

    <Fact>
    Public Sub MaxIDBoundsTheRangeUnlessMinusOne()
        AddRange(3, 1, -1)
        AddRange(4, 1, 5)
        Exec("Insert Into Products (ProductID) Values (?)", 1000)
        Exec("Insert Into MemberGroup (MemberGroupID) Values (?)", 5)
        trans = cnn.BeginTransaction()
        Assert.Equal(1001, IDs.GetNewID(cnn, trans, 1, IDs.IDRangeType.Products))
        ' The MemberGroup range ends at 5 and ID 5 is taken, so -1 is expected, while the Products
        ' range with MaxID -1 gives 1001.
        Assert.Equal(-1, IDs.GetNewID(cnn, trans, 1, IDs.IDRangeType.MemberGroup))
    End Sub
End Class
