Public Class clsSQL
    Public Enum DBSysEnum
        MSAccess
    End Enum

    ''' <summary>
    ''' Returns strText as a SQL string literal in single quotes, each ' doubled; strNullText
    ''' where the text is empty.
    ''' </summary>
    Public Shared Function CreateSQLText(strText As String, strNullText As String) As String
        If String.IsNullOrEmpty(strText) Then
            Return strNullText
        End If
        Return "'" & strText.Replace("'", "''") & "'"
    End Function
End Class
