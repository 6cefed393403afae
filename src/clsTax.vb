Public Class clsTax
    ''' <summary>
    ''' Writes the discount matrix of one substance for one tax type: one TaxTypSTCond row for each
    ''' combination of Patentschutz, AnzAnbiet1 and AutIdem (eight rows), each with dblRabFakt.
    ''' With blnDeleteOld the existing rows of that TaxTypID and STID are deleted first. All of it
    ''' runs inside ta.
    ''' </summary>
    Public Shared Sub InsertTaxTypSTCondMatrix(cnn As Common.DbConnection, intTaxTypID As Integer, intSTID As Integer, dblRabFakt As Double, blnDeleteOld As Boolean, Optional ta As Common.DbTransaction = Nothing)
        Dim xCmd As Common.DbCommand = cnn.CreateCommand
        xCmd.Transaction = ta

        If blnDeleteOld Then
            xCmd.CommandText = "DELETE FROM TaxTypSTCond WHERE TaxTypID=@TaxTypID AND STID=@STID"
            AddParameter(xCmd, "@TaxTypID", intTaxTypID)
            AddParameter(xCmd, "@STID", intSTID)
            xCmd.ExecuteNonQuery()
        End If

        xCmd.CommandText = "INSERT INTO TaxTypSTCond (TaxTypID, STID, Patentschutz, AnzAnbiet1, AutIdem, RabFakt) " &
                           "VALUES (@TaxTypID, @STID, @Patentschutz, @AnzAnbiet1, @AutIdem, @RabFakt)"
        For Each blnPatentschutz As Boolean In {False, True}
            For Each blnAnzAnbiet1 As Boolean In {False, True}
                For Each blnAutIdem As Boolean In {False, True}
                    xCmd.Parameters.Clear()
                    AddParameter(xCmd, "@TaxTypID", intTaxTypID)
                    AddParameter(xCmd, "@STID", intSTID)
                    AddParameter(xCmd, "@Patentschutz", blnPatentschutz)
                    AddParameter(xCmd, "@AnzAnbiet1", blnAnzAnbiet1)
                    AddParameter(xCmd, "@AutIdem", blnAutIdem)
                    AddParameter(xCmd, "@RabFakt", dblRabFakt)
                    xCmd.ExecuteNonQuery()
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Parameters are added in the order of the SQL text, so that positional binding (OleDb)
    ''' and named binding both serve.
    ''' </summary>
    Friend Shared Sub AddParameter(xCmd As Common.DbCommand, strName As String, objValue As Object)
        Dim xPar As Common.DbParameter = xCmd.CreateParameter
        xPar.ParameterName = strName
        xPar.Value = objValue
        xCmd.Parameters.Add(xPar)
    End Sub
End Class
