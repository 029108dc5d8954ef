Namespace Global.POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Runs sCommand on objCnn, inside objTrans where one is given, and returns its rows.
        ''' </summary>
        Public Function List(ByVal sCommand As String, ByVal objCnn As OdbcConnection, Optional ByVal objTrans As OdbcTransaction = Nothing) As DataTable
            Dim dt As New DataTable
            Using cmd As New OdbcCommand(sCommand, objCnn, objTrans), da As New OdbcDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace
