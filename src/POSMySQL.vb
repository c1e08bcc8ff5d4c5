Namespace POSMySQL.POSControl

    ' Opens the connection to the inventory database named in Web.config
    Public Class CDBUtil
        ''' <summary>
        ''' Builds the connection from the "InventoryDB" connection string and returns it already
        ''' open, so the caller owns it and must close or dispose it when done.
        ''' </summary>
        Public Function EstablishConnection() As MySql.Data.MySqlClient.MySqlConnection
            Dim cnn As New MySql.Data.MySqlClient.MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("InventoryDB").ConnectionString)
            cnn.Open()
            Return cnn
        End Function
    End Class

    Public Class FormatClass
        ''' <summary>
        ''' These defaults apply whenever FormatParam finds no settings row; "#,##0.00" groups
        ''' thousands and keeps two decimals, so 1234.5 formats as "1,234.50".
        ''' </summary>
        Public CurrencyFormat As String = "#,##0.00"
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        ' Fills the number formats from the settings table
        Public Sub FormatParam(ByVal format As FormatClass, ByVal langID As Integer, ByVal cnn As MySql.Data.MySqlClient.MySqlConnection)
            ' Only one row of the settings table is read, with no ordering. The connection must
            ' already be open, as EstablishConnection returns it.
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT CurrencyFormat, MaterialQtyFormat FROM setting LIMIT 1", cnn)
                Using reader = cmd.ExecuteReader()
                    ' On an empty settings table both formats keep the values they already hold.
                    If reader.Read() Then
                        format.CurrencyFormat = reader.GetString(0)
                        format.MaterialQtyFormat = reader.GetString(1)
                    End If
                End Using
            End Using
        End Sub
    End Class

End Namespace
