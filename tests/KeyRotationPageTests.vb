''' <summary>
''' Drives the key rotation page as the browser does, over HTTP, and checks PostgreSQL and the site's
''' web.config. SITE_URL, SITE_DIR and PG_PORT name the site that test.sh starts.
''' </summary>
Public Class KeyRotationPageTests

    ''' <summary>
    ''' The role that the tests grant through SecurityAdmins; users without it are redirected away
    ''' from the page.
    ''' </summary>
    Private Const Role As String = "PS Encryption Keys"
    Private Shared ReadOnly SiteUrl As String = Environment.GetEnvironmentVariable("SITE_URL")
    ''' <summary>
    ''' Read once when the class loads. With SITE_DIR unset, Path.Combine throws and the type fails
    ''' to initialize.
    ''' </summary>
    Private Shared ReadOnly WebConfigPath As String = IO.Path.Combine(Environment.GetEnvironmentVariable("SITE_DIR"), "web.config")
    ''' <summary>
    ''' The assertions read rows that the page writes, so the site must use this same database.
    ''' </summary>
    Private Shared ReadOnly ConnectionString As String = "Host=127.0.0.1;Username=postgres;Database=postgres;Port=" & Environment.GetEnvironmentVariable("PG_PORT")

    <Fact>
    Public Sub RotationReEncryptsEveryTableAndEndsOnTheCompletionPage()

        ' Clears rows left by other tests, so audit counts, statuses and seeded values start
        ' known.
        Reset()
        Dim oldKey As String = ReadKey("EncryptionKey")
        Dim seeded As New Dictionary(Of String, String) From {
            {"Passwords|Password", "correct horse"}, {"Passwords|UserName", "admin"},
            {"AddressBook|EmailAddress", "a@example.org"}, {"WebServers|APIKey", "k-123"}}
        For Each pair In seeded
            Dim parts() As String = pair.Key.Split("|"c)
            ' Each seeded value is inserted as its own row, encrypted under the current key so
            ' that rotation can decrypt it as PreviousEncryptionKey. Passwords therefore gets two
            ' rows, each with one column set and the other NULL.
            Execute("INSERT INTO " & parts(0) & " (" & parts(1) & ") VALUES (@v)", Encrypt(pair.Value, oldKey))
        Next
        ' Captured before rotation so the ciphertext can be compared afterwards.
        Dim storedBefore As Dictionary(Of String, String) = ReadSeeded(seeded.Keys)

        Dim page As New PageSession("rotator")
        Execute("INSERT INTO SecurityAdmins (UserID, Role) VALUES (@v, '" & Role & "')", "rotator")
        page.Open()

        Dim html As String = page.PostBack("BeginUpgradeButton")
        ' Beginning writes one audit row whose description carries FirstName, Surname and UserID
        ' from the query string, as in "John Smith (rotator)".
        Assert.Equal(1L, Query("SELECT COUNT(*) FROM Auditing WHERE Activity = 'Encryption Key Rotation' AND Description LIKE '%John Smith (rotator)%'"))
        Dim newKey As String = ReadKey("EncryptionKey")
        Assert.NotEqual(oldKey, newKey)
        Assert.Equal(oldKey, ReadKey("PreviousEncryptionKey"))
        ' 0 is in progress: beginning rotates the keys and starts only the first table.
        Assert.Equal(0L, Status("AccessRequestApprovers"))
        Assert.Equal("Table1Button", NextButton(html))

        ' Each TableN button finishes table N (here AccessRequestApprovers goes to 2) and starts
        ' table N + 1 (AccessRequests goes to 0).
        html = page.PostBack("Table1Button")
        Assert.Equal(2L, Status("AccessRequestApprovers"))
        Assert.Equal(0L, Status("AccessRequests"))

        ' Follows the ProcessTable call that each response's script names until a page names none.
        ' That last page calls FinishProcessing instead.
        While NextButton(html) IsNot Nothing
            html = page.PostBack(NextButton(html))
        End While
        Assert.Contains("FinishProcessing();", html)

        ' Send is used rather than PostBack because the status and Location are wanted. Redirects
        ' are not followed, so Finish answers 302 Found.
        Dim finish As HttpResponseMessage = page.Send("FinishButton")
        Assert.Equal(HttpStatusCode.Found, finish.StatusCode)
        Assert.Equal("/admin/encryptionkeys/keyrotationcomplete.aspx", finish.Headers.Location.OriginalString)

        Dim storedAfter As Dictionary(Of String, String) = ReadSeeded(seeded.Keys)
        For Each pair In seeded
            ' The stored text must change for every value, and decrypting it with the new key
            ' below shows that it now sits under that key.
            Assert.NotEqual(storedBefore(pair.Key), storedAfter(pair.Key))
            Assert.Equal(pair.Value, Decrypt(storedAfter(pair.Key), newKey))
        Next
        ' Every status is back at 1 after Finish, so finishing resets the chain to pending.
        Assert.Equal(0L, Query("SELECT COUNT(*) FROM ReEncryptionStatus WHERE Status <> 1"))

    End Sub

    <Fact>
    Public Sub OpeningThePageRefreshesCountsClearsTempDataAndShowsEachStatus()

        Reset()
        ' Two empty scripts give Scripts a real count of 2, distinct from the 99 written next into
        ' every status row, so a refresh shows.
        Execute("INSERT INTO Scripts (Script) VALUES (@v), (@v)", "")
        Execute("INSERT INTO RSLTemp (Data) VALUES (@v)", "temporary")
        Execute("UPDATE ReEncryptionStatus SET RecordCount = 99")
        ' Statuses 0 and 2 on two tables give the two non-pending icons something to show.
        Execute("UPDATE ReEncryptionStatus SET Status = 0 WHERE TableName = @v", "AddressBook")
        Execute("UPDATE ReEncryptionStatus SET Status = 2 WHERE TableName = @v", "AccessRequests")
        Execute("INSERT INTO SecurityAdmins (UserID, Role) VALUES (@v, '" & Role & "')", "viewer")

        Dim html As String = New PageSession("viewer").Open().Content.ReadAsStringAsync().Result

        Assert.Equal(0L, Query("SELECT COUNT(*) FROM RSLTemp"))
        ' Each match is one status row: the table name, its record count and the src of its status
        ' image. 38 equals the number of KeyRotation_ methods.
        Dim rows As MatchCollection = Regex.Matches(html, "<td>\s*(\w+)\s*</td><td>\s*(\d+)\s*</td><td[^>]*>\s*<img [^>]*src=""([^""]*)""")
        Assert.Equal(38, rows.Count)
        For Each row As Match In rows
            ' The shown count must equal both the live count and the stored RecordCount, so
            ' opening the page refreshed every 99.
            Assert.Equal(Query("SELECT COUNT(*) FROM " & row.Groups(1).Value), CLng(row.Groups(2).Value))
            Assert.Equal(Query("SELECT RecordCount FROM ReEncryptionStatus WHERE TableName = '" & row.Groups(1).Value & "'"), CLng(row.Groups(2).Value))
        Next
        ' In progress shows progress.gif, done shows black-yes-16.png, and pending, as WebServers
        ' still is, shows the password-sync-tasks icon.
        Dim images = rows.Cast(Of Match).ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(3).Value)
        Assert.Equal("/images/progress.gif", images("AddressBook"))
        Assert.Equal("/images/black-yes-16.png", images("AccessRequests"))
        Assert.Equal("/images/black-password-sync-tasks-16.png", images("WebServers"))

    End Sub

    <Fact>
    Public Sub PageRefusesUsersWithoutTheRoleAndWhileAppSettingsIsProtected()

        Reset()
        Execute("UPDATE ReEncryptionStatus SET Status = 2, RecordCount = 99 WHERE TableName = @v", "Scripts")

        Dim refused As HttpResponseMessage = New PageSession("outsider").Open()
        ' Outsider has no SecurityAdmins row, so the GET is redirected.
        Assert.Equal(HttpStatusCode.Found, refused.StatusCode)
        Assert.Equal("/error/nonsecurityadmin.aspx", refused.Headers.Location.OriginalString)
        ' The unchanged status 2 and count 99 show that the refusal comes before the page
        ' refreshes counts or resets statuses.
        Assert.Equal(2L, Status("Scripts"))
        Assert.Equal(99L, Query("SELECT RecordCount FROM ReEncryptionStatus WHERE TableName = 'Scripts'"))

        ' A postback is refused too once the role is gone, before an audit entry, a key or a status changes.
        Execute("INSERT INTO SecurityAdmins (UserID, Role) VALUES (@v, '" & Role & "')", "revoked")
        Dim revoked As New PageSession("revoked")
        revoked.Open()
        ' The role is removed after the page has loaded, so the next postback carries valid view
        ' state and must still be refused.
        Execute("DELETE FROM SecurityAdmins")
        refused = revoked.Send("BeginUpgradeButton")
        Assert.Equal(HttpStatusCode.Found, refused.StatusCode)
        Assert.Equal("/error/nonsecurityadmin.aspx", refused.Headers.Location.OriginalString)
        Assert.Equal(0L, Query("SELECT COUNT(*) FROM Auditing"))
        ' 1 is pending: beginning did not run.
        Assert.Equal(1L, Status("AccessRequestApprovers"))

        ' A role holder is refused too while appSettings is in its protected form, encrypted under the
        ' key of the provider that web.config registers.
        Execute("INSERT INTO SecurityAdmins (UserID, Role) VALUES (@v, '" & Role & "')", "holder")
        ' Kept so that Finally can restore the file exactly.
        Dim plain As String = IO.File.ReadAllText(WebConfigPath)
        Dim config As XDocument = XDocument.Parse(plain)
        ' The first provider under configProtectedData. Its name and base64 encryptionKey are used
        ' to rewrite appSettings in the EncryptedData, CipherData, CipherValue layout that
        ' AesProtectedConfigurationProvider reads.
        Dim provider As XElement = config.Root.Element("configProtectedData").Element("providers").Element("add")
        Dim appSettings As XElement = config.Root.Element("appSettings")
        appSettings.ReplaceWith(New XElement("appSettings", New XAttribute("configProtectionProvider", provider.Attribute("name").Value),
            New XElement("EncryptedData", New XElement("CipherData", New XElement("CipherValue", Encrypt(appSettings.ToString(), provider.Attribute("encryptionKey").Value))))))
        Dim holder As New PageSession("holder")
        Try
            config.Save(WebConfigPath)
            ' Waits until the site has reloaded with the protected file and redirects the holder
            ' to the help page.
            holder.OpenAfterReload(HttpStatusCode.Found, "/help/appsettingsencrypted2.aspx")
            ' Set after the reload so that any refresh by the page would show in the checks below.
            Execute("UPDATE ReEncryptionStatus SET Status = 2, RecordCount = 99 WHERE TableName = @v", "Scripts")
            refused = holder.Open()
            Assert.Equal(HttpStatusCode.Found, refused.StatusCode)
            Assert.Equal("/help/appsettingsencrypted2.aspx", refused.Headers.Location.OriginalString)
            Assert.Equal(2L, Status("Scripts"))
            Assert.Equal(99L, Query("SELECT RecordCount FROM ReEncryptionStatus WHERE TableName = 'Scripts'"))
        Finally
            ' Restores the file, then waits for a plain 200 so that later tests run against the
            ' unprotected settings.
            IO.File.WriteAllText(WebConfigPath, plain)
            holder.OpenAfterReload(HttpStatusCode.OK, Nothing)
        End Try

    End Sub

    <Fact>
    Public Sub ATableThatFailsStopsTheChain()

        Reset()
        ' This text isn't base64, so re-encrypting PasswordLists fails.
        Execute("INSERT INTO PasswordLists (Description) VALUES (@v)", "not encrypted text!")
        Execute("INSERT INTO SecurityAdmins (UserID, Role) VALUES (@v, '" & Role & "')", "failing")
        Dim page As New PageSession("failing")
        page.Open()

        Dim button As String = "BeginUpgradeButton"
        Dim html As String = page.PostBack(button)
        While NextButton(html) IsNot Nothing
            button = NextButton(html)
            html = page.PostBack(button)
        End While

        ' PasswordLists is the fourteenth KeyRotation_ table, so Table14Button is the last button
        ' posted. Its table fails and keeps status 0, and the page names neither a next button nor
        ' FinishProcessing.
        Assert.Equal("Table14Button", button)
        Assert.DoesNotContain("FinishProcessing();", html)
        Assert.Equal(0L, Status("PasswordLists"))
        ' The thirteen tables before it, through PasswordListDocuments, are done.
        Assert.Equal(13L, Query("SELECT COUNT(*) FROM ReEncryptionStatus WHERE Status = 2"))
        Assert.Equal(2L, Status("PasswordListDocuments"))
        Execute("DELETE FROM PasswordLists")

    End Sub

    ' A browser's view of the page: one session cookie, the last response's hidden fields posted back.
    Private Class PageSession

        Private ReadOnly client As HttpClient
        Private ReadOnly url As String
        Private lastHtml As String

        Public Sub New(ByVal userID As String)
            ' Redirects are not followed, so tests can read the 302 and its Location. The cookie
            ' container carries the session cookie between requests.
            client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
            ' Every request carries the sign-in fields in the query string, so each one sets the
            ' session's UserID, FirstName and Surname again.
            url = SiteUrl & "/admin/encryptionkeys/keyrotation2.aspx?UserID=" & userID & "&FirstName=John&Surname=Smith"
        End Sub

        Public Function Open() As HttpResponseMessage
            Dim response As HttpResponseMessage = client.GetAsync(url).Result
            ' Kept so that the next Send can post back this response's hidden fields.
            lastHtml = response.Content.ReadAsStringAsync().Result
            Return response
        End Function

        ' Mono reloads the site when web.config changes. Until then the page answers with the old settings,
        ' and a request that comes while the old site unloads gets no answer at all, so the page is opened
        ' again, and a request with no answer given up, until the reloaded site answers as expected.
        Public Sub OpenAfterReload(ByVal status As HttpStatusCode, ByVal location As String)
            For attempt As Integer = 1 To 20
                Try
                    ' Each attempt gets 30 seconds. A timed-out request surfaces from .Result as
                    ' an AggregateException wrapping TaskCanceledException, which the Catch
                    ' swallows so the loop retries.
                    Dim response As HttpResponseMessage = client.GetAsync(url, New Threading.CancellationTokenSource(TimeSpan.FromSeconds(30)).Token).Result
                    ' VB's string = treats Nothing as empty, so an OK response without Location
                    ' matches a location of Nothing.
                    If response.StatusCode = status AndAlso response.Headers.Location?.OriginalString = location Then
                        Return
                    End If
                Catch unanswered As AggregateException When TypeOf unanswered.InnerException Is TaskCanceledException
                End Try
            Next
            ' Reached after 20 attempts, which is up to 10 minutes of timeouts.
            Throw New TimeoutException("The site did not answer " & status & " " & location & " after web.config changed.")
        End Sub

        Public Function Send(ByVal target As String) As HttpResponseMessage
            Dim fields As New Dictionary(Of String, String)
            ' The pattern expects the attribute order type, name, id, value for hidden fields such
            ' as __VIEWSTATE. Values are decoded because the page HTML-encodes them.
            For Each field As Match In Regex.Matches(lastHtml, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
                fields(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
            Next
            ' These are the two fields that __doPostBack fills, naming the control whose event the
            ' page raises.
            fields("__EVENTTARGET") = target
            fields("__EVENTARGUMENT") = ""
            Dim response As HttpResponseMessage = client.PostAsync(url, New FormUrlEncodedContent(fields)).Result
            lastHtml = response.Content.ReadAsStringAsync().Result
            Return response
        End Function

        Public Function PostBack(ByVal target As String) As String
            Send(target)
            Return lastHtml
        End Function

    End Class

    Private Shared Function NextButton(ByVal html As String) As String
        ' Only the first ProcessTable call counts. It returns Nothing when the page names none,
        ' which ends the loops.
        Dim found As Match = Regex.Match(html, "ProcessTable\('(\w+)'\);")
        Return If(found.Success, found.Groups(1).Value, Nothing)
    End Function

    ' Every status pending, and no rows left behind by another test in the tables that these tests fill.
    Private Shared Sub Reset()
        ' One command with several statements. Clearing SecurityAdmins and Auditing limits the
        ' role and audit checks to the current test's rows.
        Execute("UPDATE ReEncryptionStatus SET Status = 1; DELETE FROM SecurityAdmins; DELETE FROM Auditing; DELETE FROM Passwords; DELETE FROM AddressBook; DELETE FROM WebServers; DELETE FROM Scripts; DELETE FROM PasswordLists")
    End Sub

    Private Shared Function Status(ByVal tableName As String) As Long
        ' Query converts with CLng. A table with no status row gives Nothing from ExecuteScalar,
        ' and CLng turns that into 0, the in-progress value.
        Return Query("SELECT Status FROM ReEncryptionStatus WHERE TableName = '" & tableName & "'")
    End Function

    Private Shared Function ReadSeeded(ByVal keys As IEnumerable(Of String)) As Dictionary(Of String, String)
        ' Keys split as Table|Column. IS NOT NULL picks the one Passwords row seeded with that
        ' column.
        Return keys.ToDictionary(Function(k) k, Function(k) CStr(QueryObject("SELECT " & k.Split("|"c)(1) & " FROM " & k.Split("|"c)(0) & " WHERE " & k.Split("|"c)(1) & " IS NOT NULL")))
    End Function

    Private Shared Function ReadKey(ByVal name As String) As String
        ' Returns the first add element whose key matches. Provider entries have no key attribute,
        ' so CStr gives Nothing and they never match.
        Return XDocument.Load(WebConfigPath).Descendants("add").First(Function(e) CStr(e.Attribute("key")) = name).Attribute("value").Value
    End Function

    Private Shared Sub Execute(ByVal sql As String, Optional ByVal value As String = Nothing)
        Using connection As New NpgsqlConnection(ConnectionString)
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                ' @v is always bound, as "" when no value is given, so a Nothing value is stored
                ' as empty text, not NULL.
                command.Parameters.AddWithValue("v", If(value, ""))
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function QueryObject(ByVal sql As String) As Object
        Using connection As New NpgsqlConnection(ConnectionString)
            connection.Open()
            Return New NpgsqlCommand(sql, connection).ExecuteScalar()
        End Using
    End Function

    Private Shared Function Query(ByVal sql As String) As Long
        Return CLng(QueryObject(sql))
    End Function

    ' The site's own format: AES with a random IV in front of the encrypted bytes, as base64 text.
    Private Shared Function Encrypt(ByVal plainText As String, ByVal key As String) As String
        Using aes As Aes = Aes.Create()
            aes.Key = Convert.FromBase64String(key)
            ' EncryptCbc pads with PKCS7, matching KeyRotation.Encrypt. A new Aes object's IV is
            ' random, and that same IV is both placed in front and used to encrypt.
            Return Convert.ToBase64String(aes.IV.Concat(aes.EncryptCbc(Text.Encoding.UTF8.GetBytes(plainText), aes.IV)).ToArray())
        End Using
    End Function

    Private Shared Function Decrypt(ByVal cipherText As String, ByVal key As String) As String
        Dim bytes() As Byte = Convert.FromBase64String(cipherText)
        Using aes As Aes = Aes.Create()
            aes.Key = Convert.FromBase64String(key)
            ' The first 16 bytes are the IV and the rest the ciphertext, split as
            ' KeyRotation.Decrypt splits them.
            Return Text.Encoding.UTF8.GetString(aes.DecryptCbc(bytes.Skip(16).ToArray(), bytes.Take(16).ToArray()))
        End Using
    End Function

End Class
