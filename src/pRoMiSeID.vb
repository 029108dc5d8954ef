Imports System.Data.Odbc
Imports POSMySQL.POSControl

''' <summary>
''' Both overloads compute the next free ID for one of eight tables, then clamp it to that table's
''' IDRange row for the given product level.
''' </summary>
Public Class pRoMiSeID
    ''' <summary>
    ''' Member order fixes the enum values at 0 to 7. Both overloads look them up in IDRange as
    ''' IDRangeTypeID 1 to 8.
    ''' </summary>
    Enum IDRangeType
        ProductGroup
        ProductDept
        Products
        MemberGroup
        Members
        StaffRole
        Staffs
        ComputerName
    End Enum

    ''' <summary>
    ''' A single shared CDBUtil instance runs every query for both overloads.
    ''' </summary>
    Private Shared DBUtil As New CDBUtil

    'There are 2 Public prototype of this function
    Public Shared Function GetNewID(ByVal objCnn As OdbcConnection, ByVal productLevelID As Int32, ByVal IDType As IDRangeType) As Int32
        Dim dt As DataTable
        Dim sCommand As String
        Dim retID As Int32

        ' Each enum member chooses its own table and ID column, and all eight queries alias the
        ' result as NewID.
        Select Case IDType
            Case IDRangeType.ProductGroup
                sCommand = "Select Max(ProductGroupID) + 1 as NewID From ProductGroup "
            Case IDRangeType.ProductDept
                sCommand = "Select Max(ProductDeptID) + 1 as NewID From ProductDept "
            Case IDRangeType.Products
                sCommand = "Select Max(ProductID) + 1 as NewID From Products "
            Case IDRangeType.MemberGroup
                sCommand = "Select Max(MemberGroupID) + 1 as NewID From MemberGroup "
            Case IDRangeType.Members
                sCommand = "Select Max(MemberID) + 1 as NewID From Members "
            Case IDRangeType.StaffRole
                sCommand = "Select Max(StaffRoleID) + 1 as NewID From StaffRole "
            Case IDRangeType.Staffs
                sCommand = "Select Max(StaffID) + 1 as NewID From Staffs "
            Case IDRangeType.ComputerName
                sCommand = "Select Max(ComputerID) + 1 as NewID From ComputerName "
        End Select

        ' Max without a GROUP BY always returns one row, so reading Rows(0) below does not fail on
        ' an empty table.
        dt = DBUtil.List(sCommand, objCnn)

        ' Max over an empty table yields NULL, so numbering starts at 1.
        If Not IsDBNull(dt.Rows(0).Item("NewID")) Then
            retID = dt.Rows(0).Item("NewID")
        Else
            retID = 1
        End If

        'Get checking Range
        sCommand = "Select * From IDRange Where IDRangeTypeID = " & (IDType + 1) & " AND ProductLevelID = " & productLevelID
        dt = DBUtil.List(sCommand, objCnn)

        ' With no IDRange row for this type and level, the plain next ID is returned without any
        ' bounds.
        If dt.Rows.Count = 0 Then
            Return retID
        ElseIf retID = 1 Or retID < dt.Rows(0).Item("MinID") Then
            Return dt.Rows(0).Item("MinID")
        ElseIf dt.Rows(0).Item("MaxID") = -1 Then
            Return retID
        ElseIf dt.Rows(0).Item("MaxID") >= retID Then
            Return retID
        Else
            ' -1 means the range is used up, so callers must check for it before inserting.
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Runs both queries on objTrans, so rows added earlier in that transaction count toward the
    ''' maximum.
    ''' </summary>
    Public Shared Function GetNewID(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal productLevelID As Int32, ByVal IDType As IDRangeType) As Int32
        Dim dt As DataTable
        Dim sCommand As String
        Dim retID, IDTypeValue As Int32

        Select Case IDType
            Case IDRangeType.ProductGroup
                sCommand = "Select Max(ProductGroupID) + 1 as NewID From ProductGroup "
                ' IDRangeTypeID here is one above the enum value.
                IDTypeValue = 1
            Case IDRangeType.ProductDept
                sCommand = "Select Max(ProductDeptID) + 1 as NewID From ProductDept "
                IDTypeValue = 2
            Case IDRangeType.Products
                sCommand = "Select Max(ProductID) + 1 as NewID From Products "
                IDTypeValue = 3
            Case IDRangeType.MemberGroup
                sCommand = "Select Max(MemberGroupID) + 1 as NewID From MemberGroup "
                IDTypeValue = 4
            Case IDRangeType.Members
                sCommand = "Select Max(MemberID) + 1 as NewID From Members "
                IDTypeValue = 5
            Case IDRangeType.StaffRole
                sCommand = "Select Max(StaffRoleID) + 1 as NewID From StaffRole "
                IDTypeValue = 6
            Case IDRangeType.Staffs
                sCommand = "Select Max(StaffID) + 1 as NewID From Staffs "
                IDTypeValue = 7
            Case IDRangeType.ComputerName
                sCommand = "Select Max(ComputerID) + 1 as NewID From ComputerName "
                IDTypeValue = 8
        End Select

        ' Passing objTrans makes the query run inside that transaction.
        dt = DBUtil.List(sCommand, objCnn, objTrans)

        If Not IsDBNull(dt.Rows(0).Item("NewID")) Then
            retID = dt.Rows(0).Item("NewID")
        Else
            retID = 1
        End If

        'Get checking Range
        sCommand = "Select * From IDRange Where IDRangeTypeID = " & IDTypeValue & " AND ProductLevelID = " & productLevelID
        dt = DBUtil.List(sCommand, objCnn, objTrans)

        If dt.Rows.Count = 0 Then
            Return retID
        ElseIf retID = 1 Or retID < dt.Rows(0).Item("MinID") Then
            Return dt.Rows(0).Item("MinID")
        ElseIf dt.Rows(0).Item("MaxID") = -1 Then
            Return retID
        ElseIf dt.Rows(0).Item("MinID") <= retID And retID <= dt.Rows(0).Item("MaxID") Then
            Return retID
        Else
            Return -1
        End If
    End Function
End Class
