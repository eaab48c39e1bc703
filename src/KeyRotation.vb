''' <summary>
''' Rotates the data encryption key and re-encrypts, one table at a time, every value that the tables
''' hold encrypted. The chain's status rows are in ReEncryptionStatus: 1 pending, 0 in progress, 2 done.
''' </summary>
Public Class KeyRotation

    ''' <summary>
    ''' Stores each status row's current row count of its table.
    ''' </summary>
    Public Shared Sub UpdateTableRecordCount()
        ' All status rows are loaded before any count runs. Each row then costs two more
        ' statements, each on its own connection, so a TableName that names no table throws and
        ' leaves the rows before it already updated.
        For Each row As DataRow In Database.QueryTable("SELECT StatusID, TableName FROM ReEncryptionStatus").Rows
            ' COUNT(*) may come back as a 64-bit value, as PostgreSQL's bigint does, and CInt
            ' narrows it.
            Dim count As Integer = CInt(Database.QueryValue("SELECT COUNT(*) FROM " & row("TableName")))
            Database.Execute("UPDATE ReEncryptionStatus SET RecordCount = @RecordCount WHERE StatusID = @StatusID", "@RecordCount", count, "@StatusID", row("StatusID"))
        Next
    End Sub

    ''' <summary>
    ''' Empties the table of temporary data.
    ''' </summary>
    Public Shared Sub ClearRSLTemp()
        Database.Execute("DELETE FROM RSLTemp")
    End Sub

    Public Shared Function QueryReEncryptionStatus() As DataTable
        ' Ordered by StatusID, which is the order in which callers see the chain.
        Return Database.QueryTable("SELECT StatusID, TableName, RecordCount, Status FROM ReEncryptionStatus ORDER BY StatusID")
    End Function

    Public Shared Sub UpdateTableStatus(ByVal TableName As String, ByVal Status As Integer)
        ' Rows are matched by TableName, so a name with no status row changes nothing and raises
        ' no error.
        Database.Execute("UPDATE ReEncryptionStatus SET Status = @Status WHERE TableName = @TableName", "@Status", Status, "@TableName", TableName)
    End Sub

    ''' <summary>
    ''' Sets every table back to pending.
    ''' </summary>
    Public Shared Sub ResetTableStatus()
        ' The update has no condition, so a table left at 0 by a failed run is also set back to 1.
        Database.Execute("UPDATE ReEncryptionStatus SET Status = 1")
    End Sub

    ''' <summary>
    ''' Keeps the current key in appSettings as PreviousEncryptionKey and writes a new random key as
    ''' EncryptionKey, in the application's root web.config.
    ''' </summary>
    Public Shared Sub GenerateNewEncryptionKeys()

        ' "~" opens the application's root web.config, and changes stay in memory until
        ' config.Save.
        Dim config As System.Configuration.Configuration = WebConfigurationManager.OpenWebConfiguration("~")
        Dim settings As KeyValueConfigurationCollection = config.AppSettings.Settings

        Using aes As Aes = Aes.Create()
            ' 256 bits gives a 32-byte key, which base64 writes as 44 characters.
            aes.KeySize = 256
            aes.GenerateKey()
            ' Both appSettings entries must already exist. The old key is copied before the new
            ' one is written, or both entries would hold the new key. Calling this twice before
            ' re-encrypting moves the first new key into PreviousEncryptionKey, and values still
            ' under the original key then match neither entry.
            settings("PreviousEncryptionKey").Value = settings("EncryptionKey").Value
            settings("EncryptionKey").Value = Convert.ToBase64String(aes.Key)
        End Using
        config.Save()

    End Sub

    Public Shared Sub KeyRotation_AccessRequestApprovers()
        ' Each KeyRotation_ method fixes one table's key column and encrypted columns for
        ' ReEncryptTable. Passwords is the only one that passes two columns.
        ReEncryptTable("AccessRequestApprovers", "ApproverID", "ApproverName")
    End Sub

    Public Shared Sub KeyRotation_AccessRequests()
        ReEncryptTable("AccessRequests", "RequestID", "Reason")
    End Sub

    Public Shared Sub KeyRotation_AddressBook()
        ReEncryptTable("AddressBook", "AddressBookID", "EmailAddress")
    End Sub

    Public Shared Sub KeyRotation_BackupSettings()
        ReEncryptTable("BackupSettings", "BackupSettingID", "BackupPassword")
    End Sub

    Public Shared Sub KeyRotation_DiscoveryJobs()
        ReEncryptTable("DiscoveryJobs", "DiscoveryJobID", "Password")
    End Sub

    Public Shared Sub KeyRotation_DiscoveryJobsACL()
        ReEncryptTable("DiscoveryJobsACL", "ACLID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_DiscoveryScripts()
        ReEncryptTable("DiscoveryScripts", "ScriptID", "Script")
    End Sub

    Public Shared Sub KeyRotation_HostDocuments()
        ReEncryptTable("HostDocuments", "DocumentID", "DocumentName")
    End Sub

    Public Shared Sub KeyRotation_HostFolderDocuments()
        ReEncryptTable("HostFolderDocuments", "DocumentID", "DocumentName")
    End Sub

    Public Shared Sub KeyRotation_Licenses()
        ReEncryptTable("Licenses", "LicenseID", "LicenseKey")
    End Sub

    Public Shared Sub KeyRotation_PasswordDocuments()
        ReEncryptTable("PasswordDocuments", "DocumentID", "DocumentName")
    End Sub

    Public Shared Sub KeyRotation_PasswordHistory()
        ReEncryptTable("PasswordHistory", "HistoryID", "Password")
    End Sub

    Public Shared Sub KeyRotation_PasswordListDocuments()
        ReEncryptTable("PasswordListDocuments", "DocumentID", "DocumentName")
    End Sub

    Public Shared Sub KeyRotation_PasswordLists()
        ReEncryptTable("PasswordLists", "PasswordListID", "Description")
    End Sub

    Public Shared Sub KeyRotation_PasswordListsACL()
        ReEncryptTable("PasswordListsACL", "ACLID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_PasswordListTemplates()
        ReEncryptTable("PasswordListTemplates", "TemplateID", "Description")
    End Sub

    Public Shared Sub KeyRotation_Passwords()
        ' Each non-empty column gets its own UPDATE, so a Passwords row with both columns set
        ' takes two statements.
        ReEncryptTable("Passwords", "PasswordID", "UserName", "Password")
    End Sub

    Public Shared Sub KeyRotation_PasswordsACL()
        ReEncryptTable("PasswordsACL", "ACLID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_PR_PrivilegedAccounts()
        ReEncryptTable("PR_PrivilegedAccounts", "AccountID", "Password")
    End Sub

    Public Shared Sub KeyRotation_PR_SystemSettings()
        ReEncryptTable("PR_SystemSettings", "SettingID", "SMTPPassword")
    End Sub

    Public Shared Sub KeyRotation_PR_UserAccounts()
        ReEncryptTable("PR_UserAccounts", "AccountID", "Password")
    End Sub

    Public Shared Sub KeyRotation_PR_VerificationPolicies()
        ReEncryptTable("PR_VerificationPolicies", "PolicyID", "Description")
    End Sub

    Public Shared Sub KeyRotation_PrivilegedAccounts()
        ReEncryptTable("PrivilegedAccounts", "AccountID", "Password")
    End Sub

    Public Shared Sub KeyRotation_PrivilegedAccountsACL()
        ReEncryptTable("PrivilegedAccountsACL", "ACLID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_RemoteSessionCredentialsACL()
        ReEncryptTable("RemoteSessionCredentialsACL", "ACLID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_ResetTaskFailures()
        ReEncryptTable("ResetTaskFailures", "FailureID", "ErrorMessage")
    End Sub

    Public Shared Sub KeyRotation_ResetTasksQueue()
        ReEncryptTable("ResetTasksQueue", "QueueID", "Password")
    End Sub

    Public Shared Sub KeyRotation_RestrictedFeatures()
        ReEncryptTable("RestrictedFeatures", "FeatureID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_Scripts()
        ReEncryptTable("Scripts", "ScriptID", "Script")
    End Sub

    Public Shared Sub KeyRotation_SecurityAdmins()
        ReEncryptTable("SecurityAdmins", "SecurityAdminID", "Permissions")
    End Sub

    Public Shared Sub KeyRotation_SecurityGroupsMembership()
        ReEncryptTable("SecurityGroupsMembership", "MembershipID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_SiteLocations()
        ReEncryptTable("SiteLocations", "SiteID", "SiteName")
    End Sub

    Public Shared Sub KeyRotation_SystemSettings()
        ReEncryptTable("SystemSettings", "SettingID", "SMTPPassword")
    End Sub

    Public Shared Sub KeyRotation_UserAccounts()
        ReEncryptTable("UserAccounts", "UserAccountID", "EmailAddress")
    End Sub

    Public Shared Sub KeyRotation_UserAccountPolicies()
        ReEncryptTable("UserAccountPolicies", "PolicyID", "Description")
    End Sub

    Public Shared Sub KeyRotation_UserAccountPoliciesACL()
        ReEncryptTable("UserAccountPoliciesACL", "ACLID", "UserID")
    End Sub

    Public Shared Sub KeyRotation_ValidationScripts()
        ReEncryptTable("ValidationScripts", "ScriptID", "Script")
    End Sub

    Public Shared Sub KeyRotation_WebServers()
        ReEncryptTable("WebServers", "WebServerID", "APIKey")
    End Sub

    ''' <summary>
    ''' Decrypts every non-empty value of the columns with the previous key and encrypts it again with
    ''' the current key, in one transaction: a value that fails leaves the whole table as it was.
    ''' </summary>
    Private Shared Sub ReEncryptTable(ByVal TableName As String, ByVal KeyColumn As String, ByVal ParamArray Columns() As String)

        ' Keys are read from web.config on every call, so GenerateNewEncryptionKeys must have run
        ' first. A table that was already re-encrypted holds values under the current key, and
        ' running it again decrypts them with PreviousEncryptionKey instead.
        Dim settings As KeyValueConfigurationCollection = WebConfigurationManager.OpenWebConfiguration("~").AppSettings.Settings
        Dim previousKey() As Byte = Convert.FromBase64String(settings("PreviousEncryptionKey").Value)
        Dim currentKey() As Byte = Convert.FromBase64String(settings("EncryptionKey").Value)

        Using connection As DbConnection = Database.OpenConnection()
            Using transaction As DbTransaction = connection.BeginTransaction()

                ' All rows are loaded into memory and the reader is closed before the first UPDATE
                ' runs on the same connection.
                Dim rows As New DataTable()
                Dim selectCommand As DbCommand = Database.CreateCommand(connection, "SELECT " & KeyColumn & ", " & String.Join(", ", Columns) & " FROM " & TableName)
                ' A command does not join the transaction by itself. Each one is given it here and
                ' again at the UPDATE below.
                selectCommand.Transaction = transaction
                Using reader As DbDataReader = selectCommand.ExecuteReader()
                    rows.Load(reader)
                End Using

                For Each row As DataRow In rows.Rows
                    For Each column As String In Columns
                        ' NULL and empty values are skipped and stay as they are, so an empty
                        ' column never turns into ciphertext.
                        If Not IsDBNull(row(column)) AndAlso row(column) <> "" Then
                            ' Table and column names are joined into the SQL text, and only the
                            ' value and the key go as parameters. For Passwords with three rows
                            ' that have both UserName and Password set, this runs six UPDATEs, one
                            ' per row and column.
                            Dim updateCommand As DbCommand = Database.CreateCommand(connection, "UPDATE " & TableName & " SET " & column & " = @Value WHERE " & KeyColumn & " = @Key",
                                "@Value", Encrypt(Decrypt(row(column), previousKey), currentKey), "@Key", row(KeyColumn))
                            updateCommand.Transaction = transaction
                            updateCommand.ExecuteNonQuery()
                        End If
                    Next
                Next

                ' Reached only when every value has been decrypted and encrypted again. The status
                ' table is not touched here, so callers record the outcome.
                transaction.Commit()

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' AES with a fresh random IV in front of the encrypted bytes, as base64 text.
    ''' </summary>
    Friend Shared Function Encrypt(ByVal PlainText As String, ByVal Key() As Byte) As String
        ' Aes.Create defaults to CBC with PKCS7 padding, which Decrypt and the tests' helpers rely
        ' on. A key that isn't 16, 24 or 32 bytes is rejected when aes.Key is set.
        Using aes As Aes = Aes.Create()
            aes.Key = Key
            aes.GenerateIV()
            Dim plainBytes() As Byte = Text.Encoding.UTF8.GetBytes(PlainText)
            Dim cipherBytes() As Byte = aes.CreateEncryptor().TransformFinalBlock(plainBytes, 0, plainBytes.Length)
            ' The IV is 16 bytes. "admin" is 5 UTF-8 bytes, padded to one 16-byte block, so the
            ' result is 32 bytes, or 44 base64 characters. Even an empty string gives one full
            ' block of padding.
            Dim result(aes.IV.Length + cipherBytes.Length - 1) As Byte
            aes.IV.CopyTo(result, 0)
            cipherBytes.CopyTo(result, aes.IV.Length)
            Return Convert.ToBase64String(result)
        End Using
    End Function

    Friend Shared Function Decrypt(ByVal CipherText As String, ByVal Key() As Byte) As String
        ' Text that isn't base64, such as "not encrypted text!", throws FormatException here. In
        ' ReEncryptTable this leaves that table's transaction uncommitted.
        Dim bytes() As Byte = Convert.FromBase64String(CipherText)
        Using aes As Aes = Aes.Create()
            aes.Key = Key
            ' The first 16 bytes, one AES block, are the IV that Encrypt put in front; the rest is
            ' the ciphertext.
            aes.IV = bytes.Take(16).ToArray()
            Return Text.Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(bytes, 16, bytes.Length - 16))
        End Using
    End Function

End Class
