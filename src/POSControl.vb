' The point-of-sale back office's own helpers that the report pages use.
Namespace POSMySQL.POSControl

    Public Class CDBUtil
        ''' <summary>Opens a connection to the database of the POS connection string in Web.config.</summary>
        Public Function EstablishConnection() As OdbcConnection
            Dim objCnn As New OdbcConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>Runs the query on the connection and returns its rows.</summary>
        Public Function List(ByVal qstr As String, ByVal objCnn As OdbcConnection) As DataTable
            Dim dt As New DataTable
            Dim da As New OdbcDataAdapter(qstr, objCnn)
            da.Fill(dt)
            Return dt
        End Function
    End Class

    Public Class MyDateTime
        ''' <summary>The present moment as "yyyy-MM-dd HH:mm:ss".</summary>
        Public Function CurrentDateTime() As String
            Return Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
