Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

Public Class CreateAdminAccountTests
    Const PageUrl = "http://127.0.0.1:8080/setup/createadminaccount.aspx"
    ''' <summary>
    ''' Redirects are not followed, so Open can report the Location header. The handler's default
    ''' cookie container keeps the session cookie across these shared requests.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    Private Shared Function Sql(query As String) As String
        ' The database path is relative to the test's working directory. The sqlite3 command-line
        ' tool prints rows one per line, with columns separated by "|".
        Dim start As New ProcessStartInfo("sqlite3", {"../../../../src/App_Data/App.db", query}) With {.RedirectStandardOutput = True}
        Return Process.Start(start).StandardOutput.ReadToEnd()
    End Function

    ' Opens the page, or clicks Next with the given fields; returns where it redirects, else the HTML.
    Private Shared Function Open(Optional fields As Dictionary(Of String, String) = Nothing) As String
        Dim response = Client.GetAsync(PageUrl).Result
        If fields IsNot Nothing Then
            ' Copies the hidden "__" fields, such as the view state, from a fresh GET so that the
            ' post is accepted as a postback of that page.
            For Each hidden As Match In Regex.Matches(response.Content.ReadAsStringAsync().Result, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
                fields(hidden.Groups(1).Value) = hidden.Groups(2).Value
            Next
            ' Naming the button as the event target makes the page handle the post as a Next
            ' click.
            fields("__EVENTTARGET") = "NextButton"
            response = Client.PostAsync(PageUrl, New FormUrlEncodedContent(fields)).Result
        End If
        ' A redirect gives its target path; any other response gives the page body.
        Return If(response.Headers.Location?.ToString(), response.Content.ReadAsStringAsync().Result)
    End Function

    <Fact>
    Public Sub OpeningThePageAndClickingNextCreatesTheFirstAdmin()
        ' Resets the tables so each run starts at the Create Admin Account stage with two domains.
        Sql("DELETE FROM ADDomains; DELETE FROM UserAccounts; DELETE FROM PrivilegedAccountPermissions; INSERT INTO ADDomains VALUES ('X'), ('CORP'); UPDATE SystemSettings SET SetupStage = 'Create Admin Account'")
        ' The UserID box is expected to be prefilled with the lowercased domain and a backslash.
        Assert.Contains("value=""corp\""", Open())

        ' A UserID holding only the domain prefix and an empty first name are each expected to
        ' raise their own alert.
        Dim alerts = Open(New Dictionary(Of String, String) From {{"UserID", "corp\"}, {"FirstName", ""}})
        Assert.Contains("You must specify your domain UserID.", alerts)
        Assert.Contains("You must specify your First Name.", alerts)

        Dim admin As New Dictionary(Of String, String) From {{"UserID", "CORP\JSmith"}, {"FirstName", "John"}, {"Surname", "Smith"}, {"EmailAddress", "js@corp"}}
        Assert.Equal("/setup/setupcomplete.aspx", Open(admin))
        ' Submits the same admin again. The next assertion expects one row in each table, so a
        ' repeat must not add duplicates.
        Open(admin)
        ' The UserID is expected to be stored lowercased.
        Assert.Equal("corp\jsmith|John|Smith|js@corp" & vbLf & "corp\jsmith" & vbLf & "Setup Complete" & vbLf, Sql("SELECT * FROM UserAccounts; SELECT * FROM PrivilegedAccountPermissions; SELECT SetupStage FROM SystemSettings"))
        ' Once setup is complete, opening this page redirects to the setup stage page.
        Assert.Equal("/setup/setupstage.aspx", Open())
    End Sub
End Class
