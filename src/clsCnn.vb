''' <summary>
''' Creates the connection to the main DB from the connection setting "MainDB" of the program's
''' config.
''' </summary>
Public Class clsCnn
    ''' <summary>
    ''' Returns the connection closed, or Nothing where the setting is missing or its provider
    ''' can't be had.
    ''' </summary>
    Public Shared Function InitConnection() As Common.DbConnection
        Dim xSetting As Configuration.ConnectionStringSettings = Configuration.ConfigurationManager.ConnectionStrings("MainDB")
        If xSetting Is Nothing Then
            Return Nothing
        End If

        Try
            Dim xCnn As Common.DbConnection = Common.DbProviderFactories.GetFactory(xSetting.ProviderName).CreateConnection
            xCnn.ConnectionString = xSetting.ConnectionString
            Return xCnn
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
