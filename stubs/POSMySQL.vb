' Stand-in for the vendor assembly POSMySQL: the POS programs' MySQL access object (CDBUtil).
Namespace POSMySQL

    ' Containers the library only imports.
    Public Class POSMySQL
    End Class

    Public Class POSMySQLClass
    End Class

    Public Class POSExportData
        Public Class FoodData
        End Class
    End Class

End Namespace

Namespace POSMySQL.POSControl

    ''' <summary>Runs SQL on the connection it is given; errors are thrown to the caller.</summary>
    Public Class CDBUtil

        Public Sub New()
        End Sub

        ''' <summary>Fills an editable DataTable from a SELECT.</summary>
        Public Function List(ByVal sql As String, ByVal cn As MySqlConnection) As DataTable
            Return FillTable(New MySqlCommand(sql, cn))
        End Function

        Public Function sqlExecute(ByVal sql As String, ByVal cn As MySqlConnection) As Integer
            Return New MySqlCommand(sql, cn).ExecuteNonQuery()
        End Function

        Public Function sqlExecute(ByVal sql As String, ByVal cn As MySqlConnection, ByVal trans As MySqlTransaction) As Integer
            Return New MySqlCommand(sql, cn, trans).ExecuteNonQuery()
        End Function

        ''' <summary>Fills a DataTable from the command; every column is left writable and nullable,
        ''' so callers can write "" over DBNull.</summary>
        Friend Shared Function FillTable(ByVal cmd As MySqlCommand) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            For Each col As DataColumn In dt.Columns
                col.ReadOnly = False
                col.AllowDBNull = True
            Next
            Return dt
        End Function

    End Class

End Namespace
