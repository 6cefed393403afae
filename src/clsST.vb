Public Class clsST
    ''' <summary>
    ''' Returns the STID of the ST row whose STHTaxID is strSTHTaxID, 0 where there is none. The
    ''' command takes part in ta when it is given.
    ''' </summary>
    Public Shared Function GetSTIDFromSTHTaxID(cnn As Common.DbConnection, strSTHTaxID As String, Optional ta As Common.DbTransaction = Nothing) As Integer
        Dim xCmd As Common.DbCommand = cnn.CreateCommand
        xCmd.Transaction = ta
        xCmd.CommandText = "SELECT STID FROM ST WHERE STHTaxID=@STHTaxID"
        clsTax.AddParameter(xCmd, "@STHTaxID", strSTHTaxID)

        Dim objSTID As Object = xCmd.ExecuteScalar
        If objSTID Is Nothing OrElse IsDBNull(objSTID) Then
            Return 0
        End If
        Return CInt(objSTID)
    End Function
End Class
