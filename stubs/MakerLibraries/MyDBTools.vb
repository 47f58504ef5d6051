' Stand-in for the maker's library MyDBTools, which can't be had here: only the members this program calls.
Namespace MyDBTools

    Public Class DBBaseTool
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class

    Public Class DBSQLTool
        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Dim objParam As New SqlParameter(parName, parType)
            objParam.Value = parValue
            Return objParam
        End Function

        ''' <summary>
        ''' Without a transaction: opens the web.config connection, begins a transaction and returns True.
        ''' With one: works on its connection and returns False.
        ''' </summary>
        Public Shared Function CheckConnection(ByRef parCmd As SqlCommand, ByRef parTrans As SqlTransaction, ByRef parCn As SqlConnection) As Boolean
            Dim blnOpened As Boolean = parTrans Is Nothing
            If blnOpened Then
                parCn = New SqlConnection(ConfigurationManager.ConnectionStrings("DBConnection").ConnectionString)
                parCn.Open()
                parTrans = parCn.BeginTransaction()
            Else
                parCn = parTrans.Connection
            End If
            parCmd = parCn.CreateCommand()
            parCmd.Transaction = parTrans
            Return blnOpened
        End Function

        Public Shared Sub CloseCn(ByVal parCn As SqlConnection, ByVal parCmd As SqlCommand, ByVal parTrans As SqlTransaction)
            If parTrans IsNot Nothing Then parTrans.Dispose()
            If parCmd IsNot Nothing Then parCmd.Dispose()
            If parCn IsNot Nothing Then parCn.Dispose()
        End Sub
    End Class

End Namespace
