Namespace Passwordstate
    Public Module Setup
        ''' <summary>
        ''' Opens a new connection for each call and binds the values in order to the "?" markers,
        ''' since OLE DB parameters are positional. It returns the first column of the first row, or
        ''' Nothing when there is none; for UPDATE and INSERT the result is ignored.
        ''' </summary>
        Private Function Query(sql As String, ParamArray values() As Object) As Object
            ' The configured connection string is prefixed with the provider keyword.
            Dim conn As New OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            conn.Open()
            Dim cmd As New OleDb.OleDbCommand(sql, conn)
            For Each value In values
                cmd.Parameters.AddWithValue("?", value)
            Next
            Query = cmd.ExecuteScalar
            cmd.Dispose()
            conn.Dispose()
        End Function

        Public Sub Read_SetupStage()
            ' Stores the raw scalar unconverted, so the session holds Nothing if SystemSettings
            ' has no row.
            System.Web.HttpContext.Current.Session("SetupStage") = Query("SELECT SetupStage FROM SystemSettings")
            System.Web.HttpContext.Current.Session("FormsBasedAuthentication") = System.Web.Security.FormsAuthentication.IsEnabled
        End Sub

        Public Sub Write_SetupStage(stage As String)
            Query("UPDATE SystemSettings SET SetupStage = ?", stage)
            ' Updates the session together with the table, so later checks in this session see the
            ' new stage without calling Read_SetupStage again.
            System.Web.HttpContext.Current.Session("SetupStage") = stage
        End Sub

        Public Sub Read_HighAvailabilityOption()
            System.Web.HttpContext.Current.Session("HighAvailabilityOption") = Query("SELECT HighAvailabilityOption FROM SystemSettings")
        End Sub

        Public Sub QueryFIPSMode()
            System.Web.HttpContext.Current.Session("FIPSMode") = System.Security.Cryptography.CryptoConfig.AllowOnlyFipsAlgorithms
        End Sub

        Public Sub UpdateInstallLogFile(message As String)
            ' File.AppendAllText creates the log if it is absent. Each entry is the current time
            ' in the server's culture, a space and the message.
            System.IO.File.AppendAllText(System.Web.HttpRuntime.AppDomainAppPath & "App_Data/InstallLog.txt", Now & " " & message & Environment.NewLine)
        End Sub

        Public Sub Setup_AddFirstUser(userID As String, firstName As String, surname As String, emailAddress As String)
            ' With no column list, the four values fill the table's columns in declaration order,
            ' so this depends on that layout.
            Query("INSERT INTO UserAccounts VALUES (?, ?, ?, ?)", userID, firstName, surname, emailAddress)
        End Sub

        Public Sub SetUpAddPrivilegedAccountsPermissions(userID As String)
            Query("INSERT INTO PrivilegedAccountPermissions VALUES (?)", userID)
        End Sub
    End Module
End Namespace
