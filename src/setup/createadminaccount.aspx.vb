' Setup wizard page that collects the first administrator's domain account. On first load it reads
' the setup stage and options and fills the UserID box with a domain prefix from the database. It
' then redirects away if forms-based authentication is on or the session stage is not "Create
' Admin Account". On Next it checks those conditions again, validates the input, creates the user
' and its privileged-account permissions, and marks setup complete.
Imports System.Web.SessionState
Imports System.Web
Imports Passwordstate

Public Class setup_createadminaccount
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents litHead As System.Web.UI.WebControls.Literal
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents UserID As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents FirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Surname As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents EmailAddress As System.Web.UI.WebControls.TextBox
    Protected WithEvents NextButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Setup.Read_SetupStage()
            Setup.Read_HighAvailabilityOption()

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            Setup.UpdateInstallLogFile("Create Admin Account page starting to load.")
            Setup.QueryFIPSMode()

            ' Session.Timeout is in minutes, so 2880 keeps the setup session alive for two days.
            Session.Timeout = 2880

            QueryADDomainNetBIOS()

            ' Forms-based authentication is checked first, so it sends the user to the forms page
            ' whatever the stage is.
            If Session("FormsBasedAuthentication") = True Then

                Response.Redirect("/setup/createadminaccountforms.aspx", True)

            ElseIf Session("SetupStage") <> "Create Admin Account" Then

                Response.Redirect("/setup/setupstage.aspx")

            End If

            Setup.UpdateInstallLogFile("Create Admin Account page finished loading.")

        End If

    End Sub

    Protected Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click

        Setup.Read_SetupStage()
        ' Postbacks skip the guard in Page_Load, so the same conditions are checked again here,
        ' and the method returns without an alert.
        If Session("FormsBasedAuthentication") = True OrElse Session("SetupStage") <> "Create Admin Account" Then Return

        Dim passedValidation As Boolean = True
        ' Example: "corp\jsmith" splits into "corp" and "jsmith" and passes. "jsmith" gives one
        ' part and "corp\" gives an empty second part, so both fail.
        Dim splits = UserID.Text.Split(New Char() {"\"c})

        If splits.Length < 2 OrElse splits(1) = "" Then
            passedValidation = False
            RadAjaxManager1.Alert("You must specify your domain UserID.")
        End If

        ' Both checks always run, so a user can see both alerts at once.
        If FirstName.Text = "" Then
            passedValidation = False
            RadAjaxManager1.Alert("You must specify your First Name.")
        End If

        If passedValidation Then

            Setup.UpdateInstallLogFile("Next button on Create Admin Account page clicked.")

            ' Add user into database as first admin user
            Setup.Setup_AddFirstUser(LCase(UserID.Text), FirstName.Text, Surname.Text, EmailAddress.Text)

            ' Add the necessary permissions so that the first user can administer privileged accounts
            Setup.SetUpAddPrivilegedAccountsPermissions(LCase(UserID.Text))

            ' update our setup stage
            Setup.Write_SetupStage("Setup Complete")

            ' Redirect to setup complete page
            Response.Redirect("/setup/setupcomplete.aspx")

        End If

    End Sub

    Public Sub QueryADDomainNetBIOS()

        Dim strSQL As String = ""
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim reader As System.Data.OleDb.OleDbDataReader

        ' The SQL Server Native Client OLE DB provider is put in front of the configured
        ' connection string.
        conn = New OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
        conn.Open()

        strSQL = "SELECT ADDomainNetBIOS FROM [ADDomains]"

        cmd = New OleDb.OleDbCommand(strSQL, conn)
        reader = cmd.ExecuteReader

        If reader.HasRows Then

            While reader.Read
                ' Each row overwrites the box, so with several domains the last row read wins.
                ' With no rows the box keeps its value. The trailing backslash leaves only the
                ' account name to type.
                UserID.Text = reader("ADDomainNetBIOS").ToString.ToLower() & "\"
            End While

        End If

        reader.Dispose()
        cmd.Dispose()
        conn.Dispose()

    End Sub

End Class
