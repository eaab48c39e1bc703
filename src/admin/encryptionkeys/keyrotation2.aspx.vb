' Runs an encryption key rotation as a chain of postbacks, one per database table. On the first
' load the page checks the encryption keys admin role and makes sure appSettings is not protected.
' It also extends the session and refreshes the per-table record counts through KeyRotation.
' BeginUpgradeButton writes an audit entry, generates new keys and marks the first table. Each
' TableNButton handler then re-encrypts one table, updates the stored statuses, rebinds RadGrid1
' and queues a startup script naming the next button, so the 38 steps run strictly in order. The
' last step resets the statuses and hands over to FinishButton, which redirects to the completion
' page.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Configuration
Imports System.Configuration
Imports System.Web.UI
Imports Telerik.Web.UI
Imports System.Web.Script.Serialization
Imports Passwordstate

Public Class admin_encryptionkeys_keyrotation2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled only on the first load, with a newline followed by the styling markup returned by
    ''' Common.ReturnCSSStyling.
    ''' </summary>
    Protected WithEvents litHead As System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Shows the per-table re-encryption statuses. Its rows come only from RadGrid1_NeedDataSource,
    ''' so every Rebind below queries KeyRotation again instead of reusing earlier rows.
    ''' </summary>
    Protected WithEvents RadGrid1 As Telerik.Web.UI.RadGrid
    Protected WithEvents StatusLabel As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Starts the whole chain and is disabled on the server once it has been clicked.
    ''' </summary>
    Protected WithEvents BeginUpgradeButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents UpgradeButton As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Table1Button to Table38Button each run the step for one table. The code moves from one to
    ''' the next only through the startup script that the previous step registers with the next
    ''' button's ID.
    ''' </summary>
    Protected WithEvents Table1Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table2Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table3Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table4Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table5Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table6Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table7Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table8Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table9Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table10Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table11Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table12Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table13Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table14Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table15Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table16Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table17Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table18Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table19Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table20Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table21Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table22Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table23Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table24Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table25Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table26Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table27Button As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Declared among the table buttons, but it is the last control in the chain: Table38Button's
    ''' step registers FinishProcessing, which leads here.
    ''' </summary>
    Protected WithEvents FinishButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table28Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table29Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table30Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table31Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table32Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table33Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table34Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table35Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table36Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table37Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table38Button As System.Web.UI.WebControls.LinkButton
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Runs on every request to this page, including each table step's postback, and it runs before
    ''' the Click handler of the button that posted. This means the role check always comes before
    ''' any key or table work.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Setup and the settings check run only on the first request. Postbacks check the role again
        ' and raise the request time limit again.
        If Page.IsPostBack = False Then

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            ' Stamps the session's last-activity time. BeginUpgradeButton_Click stamps it again,
            ' but the table steps do not.
            HttpContext.Current.Session("LastActiveSessionTime") = Common.GetCurrentDateTime()

            ' Response.Redirect with True ends the response, so a user without the role never
            ' reaches the config check, the timeout changes or the record count refresh.
            If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Encryption Keys") Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' Opens the application's root web.config so that its appSettings section can be
            ' inspected before any rotation setup is done.
            Dim config As System.Configuration.Configuration = WebConfigurationManager.OpenWebConfiguration("~")
            Dim appSettings As AppSettingsSection = TryCast(config.GetSection("appSettings"), AppSettingsSection)

            ' When appSettings is protected, the user is sent to a help page instead, and the
            ' rotation cannot be started from this load.
            If appSettings.SectionInformation.IsProtected Then
                Response.Redirect("/help/appsettingsencrypted2.aspx", True)
            End If

            ' Session.Timeout is measured in minutes, so 1440 keeps an idle session alive for 1440
            ' / 60 = 24 hours. The same value is also stored in the session under
            ' InactivityTimeout.
            Session("InactivityTimeout") = 1440
            Me.Session.Timeout = Session("InactivityTimeout")
            ' Both calls run only on the first load. A table step's postback therefore never
            ' refreshes the counts or calls ClearRSLTemp in the middle of a rotation.
            KeyRotation.UpdateTableRecordCount()
            KeyRotation.ClearRSLTemp()

            ' Allows 3600 seconds, that is one hour, for this request.
            Server.ScriptTimeout = 3600
            Dim RuntimeSection As New HttpRuntimeSection
            RuntimeSection.ExecutionTimeout = System.TimeSpan.FromMinutes(60)

        Else

            ' The role can be gone since the first load, so a postback without it never reaches the
            ' key generation or a table handler.
            If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Encryption Keys") Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' Every TableNButton click passes through here first, so each single-table step gets
            ' the full hour on its own rather than a share of one hour for the whole rotation.
            Server.ScriptTimeout = 3600
            Dim RuntimeSection As New HttpRuntimeSection
            RuntimeSection.ExecutionTimeout = System.TimeSpan.FromMinutes(60)

        End If

    End Sub


    ''' <summary>
    ''' Maps a status code to an icon path: 0 gives the progress animation, 1 the sync-tasks icon
    ''' and 2 the check mark. In this page's handlers, 0 marks the table being worked on and 2 marks
    ''' a finished one. Any other value, such as 3 or -1, fails all three tests and returns an empty
    ''' string. The tests are separate Ifs, but because they compare against distinct constants at
    ''' most one can match.
    ''' </summary>
    Public Shared Function ReturnStatusImage(ByVal Status As Integer) As String

        Dim webResource As String = ""

        If Status = 0 Then
            webResource = "/images/progress.gif"
        End If

        If Status = 1 Then
            webResource = "/images/black-password-sync-tasks-16.png"
        End If

        If Status = 2 Then
            webResource = "/images/black-yes-16.png"
        End If

        Return webResource

    End Function


    ''' <summary>
    ''' Called by the grid whenever it needs rows, including during each Rebind. Because of this,
    ''' the UpdateTableStatus writes made just before a Rebind appear in the same response.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        RadGrid1.DataSource = KeyRotation.QueryReEncryptionStatus()
    End Sub


    ''' <summary>
    ''' The only handler that calls GenerateNewEncryptionKeys. It starts the chain by marking the
    ''' first table and queueing Table1Button, and none of the table steps is queued until it has
    ''' run.
    ''' </summary>
    Private Sub BeginUpgradeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BeginUpgradeButton.Click

        HttpContext.Current.Session("LastActiveSessionTime") = Common.GetCurrentDateTime()

        ' The audit text is built from the session's FirstName, Surname and UserID, and it is
        ' written before the new keys are generated.
        Audit.AddAuditing("Encryption Key Rotation", HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") performed an encryption key rotation from within the Administration -> Passwordstate Administration -> Encryption Keys menu in Passwordstate.", 0, 0)

        KeyRotation.GenerateNewEncryptionKeys()

        ' Setting the first table to 0 makes ReturnStatusImage show the progress image for
        ' AccessRequestApprovers once the grid rebinds.
        KeyRotation.UpdateTableStatus("AccessRequestApprovers", "0")
        RadGrid1.Rebind()

        ' Disabling the button, clearing its client click script and applying the disabled CSS
        ' class mean the rendered page no longer offers a second start while the chain runs.
        BeginUpgradeButton.Enabled = False
        BeginUpgradeButton.OnClientClick = Nothing
        BeginUpgradeButton.CssClass = "stLink2_Disabled"

        ' ScriptManager emits this script into the response, and ProcessTable receives the next
        ' button's ID; this is how control passes to Table1Button_Click. Within one request only
        ' the first script registered under a given type and key is emitted, so each handler
        ' registers exactly one script under "myJavascript".
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table1Button');", True)

    End Sub

    ''' <summary>
    ''' Every table step follows the same pattern. It re-encrypts one table, marks it 2, marks the
    ''' next table 0, rebinds so the grid shows both changes, waits a second and queues the next
    ''' button. If the KeyRotation_ call throws, none of the later lines run, so the table stays at
    ''' 0 and no next step is queued.
    ''' </summary>
    Private Sub Table1Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table1Button.Click

        KeyRotation.KeyRotation_AccessRequestApprovers()
        ' Both status updates must come before RadGrid1.Rebind; otherwise the grid in this
        ' response would still show the previous statuses.
        KeyRotation.UpdateTableStatus("AccessRequestApprovers", "2")
        KeyRotation.UpdateTableStatus("AccessRequests", "0")
        RadGrid1.Rebind()

        ' The pause happens once per step, so the 38 steps add at least 38 seconds to the rotation
        ' before FinishButton adds 3 more.
        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table2Button');", True)

    End Sub

    ''' <summary>
    ''' Step 2 of 38 moves the in-progress marker from AccessRequests to AddressBook and queues
    ''' Table3Button.
    ''' </summary>
    Private Sub Table2Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table2Button.Click

        KeyRotation.KeyRotation_AccessRequests()
        KeyRotation.UpdateTableStatus("AccessRequests", "2")
        KeyRotation.UpdateTableStatus("AddressBook", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table3Button');", True)

    End Sub

    ''' <summary>
    ''' Step 3: the table name passed to UpdateTableStatus must match the one
    ''' QueryReEncryptionStatus returns, or the grid row for AddressBook would not change.
    ''' </summary>
    Private Sub Table3Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table3Button.Click

        KeyRotation.KeyRotation_AddressBook()
        KeyRotation.UpdateTableStatus("AddressBook", "2")
        KeyRotation.UpdateTableStatus("BackupSettings", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table4Button');", True)

    End Sub

    ''' <summary>
    ''' Step 4 finishes BackupSettings and hands the progress marker to DiscoveryJobs.
    ''' </summary>
    Private Sub Table4Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table4Button.Click

        KeyRotation.KeyRotation_BackupSettings()
        KeyRotation.UpdateTableStatus("BackupSettings", "2")
        KeyRotation.UpdateTableStatus("DiscoveryJobs", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table5Button');", True)

    End Sub

    ''' <summary>
    ''' Step 5: the button number in the queued script is always one higher than this handler's own
    ''' number; skipping or repeating a number would break or loop the chain.
    ''' </summary>
    Private Sub Table5Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table5Button.Click

        KeyRotation.KeyRotation_DiscoveryJobs()
        KeyRotation.UpdateTableStatus("DiscoveryJobs", "2")
        KeyRotation.UpdateTableStatus("DiscoveryJobsACL", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table6Button');", True)

    End Sub

    ''' <summary>
    ''' Step 6 finishes DiscoveryJobsACL; DiscoveryScripts follows.
    ''' </summary>
    Private Sub Table6Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table6Button.Click

        KeyRotation.KeyRotation_DiscoveryJobsACL()
        KeyRotation.UpdateTableStatus("DiscoveryJobsACL", "2")
        KeyRotation.UpdateTableStatus("DiscoveryScripts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table7Button');", True)

    End Sub

    ''' <summary>
    ''' Step 7 finishes DiscoveryScripts and marks HostDocuments as the next table.
    ''' </summary>
    Private Sub Table7Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table7Button.Click

        KeyRotation.KeyRotation_DiscoveryScripts()
        KeyRotation.UpdateTableStatus("DiscoveryScripts", "2")
        KeyRotation.UpdateTableStatus("HostDocuments", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table8Button');", True)

    End Sub

    ''' <summary>
    ''' Step 8 moves from HostDocuments to HostFolderDocuments.
    ''' </summary>
    Private Sub Table8Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table8Button.Click

        KeyRotation.KeyRotation_HostDocuments()
        KeyRotation.UpdateTableStatus("HostDocuments", "2")
        KeyRotation.UpdateTableStatus("HostFolderDocuments", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table9Button');", True)

    End Sub

    ''' <summary>
    ''' Step 9 finishes HostFolderDocuments and queues Table10Button for Licenses.
    ''' </summary>
    Private Sub Table9Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table9Button.Click

        KeyRotation.KeyRotation_HostFolderDocuments()
        KeyRotation.UpdateTableStatus("HostFolderDocuments", "2")
        KeyRotation.UpdateTableStatus("Licenses", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table10Button');", True)

    End Sub

    ''' <summary>
    ''' Step 10 finishes Licenses; PasswordDocuments is next.
    ''' </summary>
    Private Sub Table10Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table10Button.Click

        KeyRotation.KeyRotation_Licenses()
        KeyRotation.UpdateTableStatus("Licenses", "2")
        KeyRotation.UpdateTableStatus("PasswordDocuments", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table11Button');", True)

    End Sub

    ''' <summary>
    ''' Step 11 finishes PasswordDocuments and marks PasswordHistory as the next table.
    ''' </summary>
    Private Sub Table11Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table11Button.Click

        KeyRotation.KeyRotation_PasswordDocuments()
        KeyRotation.UpdateTableStatus("PasswordDocuments", "2")
        KeyRotation.UpdateTableStatus("PasswordHistory", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table12Button');", True)

    End Sub

    ''' <summary>
    ''' Step 12 finishes PasswordHistory; PasswordListDocuments follows.
    ''' </summary>
    Private Sub Table12Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table12Button.Click

        KeyRotation.KeyRotation_PasswordHistory()
        KeyRotation.UpdateTableStatus("PasswordHistory", "2")
        KeyRotation.UpdateTableStatus("PasswordListDocuments", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table13Button');", True)

    End Sub

    ''' <summary>
    ''' Step 13 finishes PasswordListDocuments and marks PasswordLists as the next table.
    ''' </summary>
    Private Sub Table13Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table13Button.Click

        KeyRotation.KeyRotation_PasswordListDocuments()
        KeyRotation.UpdateTableStatus("PasswordListDocuments", "2")
        KeyRotation.UpdateTableStatus("PasswordLists", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table14Button');", True)

    End Sub

    ''' <summary>
    ''' Step 14 finishes PasswordLists and hands over to PasswordListsACL.
    ''' </summary>
    Private Sub Table14Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table14Button.Click

        KeyRotation.KeyRotation_PasswordLists()
        KeyRotation.UpdateTableStatus("PasswordLists", "2")
        KeyRotation.UpdateTableStatus("PasswordListsACL", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table15Button');", True)

    End Sub

    ''' <summary>
    ''' Step 15 finishes PasswordListsACL; PasswordListTemplates comes next.
    ''' </summary>
    Private Sub Table15Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table15Button.Click

        KeyRotation.KeyRotation_PasswordListsACL()
        KeyRotation.UpdateTableStatus("PasswordListsACL", "2")
        KeyRotation.UpdateTableStatus("PasswordListTemplates", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table16Button');", True)

    End Sub

    ''' <summary>
    ''' Step 16 finishes PasswordListTemplates and marks Passwords as the next table.
    ''' </summary>
    Private Sub Table16Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table16Button.Click

        KeyRotation.KeyRotation_PasswordListTemplates()
        KeyRotation.UpdateTableStatus("PasswordListTemplates", "2")
        KeyRotation.UpdateTableStatus("Passwords", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table17Button');", True)

    End Sub

    ''' <summary>
    ''' Step 17 finishes Passwords; PasswordsACL follows.
    ''' </summary>
    Private Sub Table17Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table17Button.Click

        KeyRotation.KeyRotation_Passwords()
        KeyRotation.UpdateTableStatus("Passwords", "2")
        KeyRotation.UpdateTableStatus("PasswordsACL", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table18Button');", True)

    End Sub

    ''' <summary>
    ''' Step 18 finishes PasswordsACL and marks PR_PrivilegedAccounts as the next table.
    ''' </summary>
    Private Sub Table18Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table18Button.Click

        KeyRotation.KeyRotation_PasswordsACL()
        KeyRotation.UpdateTableStatus("PasswordsACL", "2")
        KeyRotation.UpdateTableStatus("PR_PrivilegedAccounts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table19Button');", True)

    End Sub

    ''' <summary>
    ''' Step 19 finishes PR_PrivilegedAccounts; PR_SystemSettings follows.
    ''' </summary>
    Private Sub Table19Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table19Button.Click

        KeyRotation.KeyRotation_PR_PrivilegedAccounts()
        KeyRotation.UpdateTableStatus("PR_PrivilegedAccounts", "2")
        KeyRotation.UpdateTableStatus("PR_SystemSettings", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table20Button');", True)

    End Sub

    ''' <summary>
    ''' Step 20 finishes PR_SystemSettings and hands over to PR_UserAccounts.
    ''' </summary>
    Private Sub Table20Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table20Button.Click

        KeyRotation.KeyRotation_PR_SystemSettings()
        KeyRotation.UpdateTableStatus("PR_SystemSettings", "2")
        KeyRotation.UpdateTableStatus("PR_UserAccounts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table21Button');", True)

    End Sub

    ''' <summary>
    ''' Step 21 finishes PR_UserAccounts; PR_VerificationPolicies comes next.
    ''' </summary>
    Private Sub Table21Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table21Button.Click

        KeyRotation.KeyRotation_PR_UserAccounts()
        KeyRotation.UpdateTableStatus("PR_UserAccounts", "2")
        KeyRotation.UpdateTableStatus("PR_VerificationPolicies", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table22Button');", True)

    End Sub

    ''' <summary>
    ''' Step 22 finishes PR_VerificationPolicies and marks PrivilegedAccounts as the next table.
    ''' </summary>
    Private Sub Table22Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table22Button.Click

        KeyRotation.KeyRotation_PR_VerificationPolicies()
        KeyRotation.UpdateTableStatus("PR_VerificationPolicies", "2")
        KeyRotation.UpdateTableStatus("PrivilegedAccounts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table23Button');", True)

    End Sub

    ''' <summary>
    ''' Step 23 finishes PrivilegedAccounts; PrivilegedAccountsACL follows.
    ''' </summary>
    Private Sub Table23Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table23Button.Click

        KeyRotation.KeyRotation_PrivilegedAccounts()
        KeyRotation.UpdateTableStatus("PrivilegedAccounts", "2")
        KeyRotation.UpdateTableStatus("PrivilegedAccountsACL", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table24Button');", True)

    End Sub

    ''' <summary>
    ''' Step 24 finishes PrivilegedAccountsACL and marks RemoteSessionCredentialsACL as the next
    ''' table.
    ''' </summary>
    Private Sub Table24Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table24Button.Click

        KeyRotation.KeyRotation_PrivilegedAccountsACL()
        KeyRotation.UpdateTableStatus("PrivilegedAccountsACL", "2")
        KeyRotation.UpdateTableStatus("RemoteSessionCredentialsACL", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table25Button');", True)

    End Sub

    ''' <summary>
    ''' Step 25 finishes RemoteSessionCredentialsACL; ResetTaskFailures follows.
    ''' </summary>
    Private Sub Table25Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table25Button.Click

        KeyRotation.KeyRotation_RemoteSessionCredentialsACL()
        KeyRotation.UpdateTableStatus("RemoteSessionCredentialsACL", "2")
        KeyRotation.UpdateTableStatus("ResetTaskFailures", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table26Button');", True)

    End Sub

    ''' <summary>
    ''' Step 26 finishes ResetTaskFailures and marks ResetTasksQueue as the next table.
    ''' </summary>
    Private Sub Table26Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table26Button.Click

        KeyRotation.KeyRotation_ResetTaskFailures()
        KeyRotation.UpdateTableStatus("ResetTaskFailures", "2")
        KeyRotation.UpdateTableStatus("ResetTasksQueue", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table27Button');", True)

    End Sub

    ''' <summary>
    ''' Step 27 queues Table28Button. That button is declared after FinishButton, but declaration
    ''' order has no effect on the chain.
    ''' </summary>
    Private Sub Table27Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table27Button.Click

        KeyRotation.KeyRotation_ResetTasksQueue()
        KeyRotation.UpdateTableStatus("ResetTasksQueue", "2")
        KeyRotation.UpdateTableStatus("RestrictedFeatures", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table28Button');", True)

    End Sub

    ''' <summary>
    ''' Step 28 finishes RestrictedFeatures; Scripts follows.
    ''' </summary>
    Private Sub Table28Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table28Button.Click

        KeyRotation.KeyRotation_RestrictedFeatures()
        KeyRotation.UpdateTableStatus("RestrictedFeatures", "2")
        KeyRotation.UpdateTableStatus("Scripts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table29Button');", True)

    End Sub

    ''' <summary>
    ''' Step 29 finishes Scripts and marks SecurityAdmins as the next table.
    ''' </summary>
    Private Sub Table29Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table29Button.Click

        KeyRotation.KeyRotation_Scripts()
        KeyRotation.UpdateTableStatus("Scripts", "2")
        KeyRotation.UpdateTableStatus("SecurityAdmins", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table30Button');", True)

    End Sub

    ''' <summary>
    ''' Step 30 finishes SecurityAdmins; SecurityGroupsMembership follows.
    ''' </summary>
    Private Sub Table30Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table30Button.Click

        KeyRotation.KeyRotation_SecurityAdmins()
        KeyRotation.UpdateTableStatus("SecurityAdmins", "2")
        KeyRotation.UpdateTableStatus("SecurityGroupsMembership", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table31Button');", True)

    End Sub

    ''' <summary>
    ''' Step 31 finishes SecurityGroupsMembership and marks SiteLocations as the next table.
    ''' </summary>
    Private Sub Table31Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table31Button.Click

        KeyRotation.KeyRotation_SecurityGroupsMembership()
        KeyRotation.UpdateTableStatus("SecurityGroupsMembership", "2")
        KeyRotation.UpdateTableStatus("SiteLocations", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table32Button');", True)

    End Sub

    ''' <summary>
    ''' Step 32 finishes SiteLocations; SystemSettings follows.
    ''' </summary>
    Private Sub Table32Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table32Button.Click

        KeyRotation.KeyRotation_SiteLocations()
        KeyRotation.UpdateTableStatus("SiteLocations", "2")
        KeyRotation.UpdateTableStatus("SystemSettings", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table33Button');", True)

    End Sub

    ''' <summary>
    ''' Step 33 finishes SystemSettings and marks UserAccounts as the next table.
    ''' </summary>
    Private Sub Table33Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table33Button.Click

        KeyRotation.KeyRotation_SystemSettings()
        KeyRotation.UpdateTableStatus("SystemSettings", "2")
        KeyRotation.UpdateTableStatus("UserAccounts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table34Button');", True)

    End Sub

    ''' <summary>
    ''' Step 34 finishes UserAccounts; UserAccountPolicies follows.
    ''' </summary>
    Private Sub Table34Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table34Button.Click

        KeyRotation.KeyRotation_UserAccounts()
        KeyRotation.UpdateTableStatus("UserAccounts", "2")
        KeyRotation.UpdateTableStatus("UserAccountPolicies", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table35Button');", True)

    End Sub

    ''' <summary>
    ''' Step 35 finishes UserAccountPolicies and marks UserAccountPoliciesACL as the next table.
    ''' </summary>
    Private Sub Table35Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table35Button.Click

        KeyRotation.KeyRotation_UserAccountPolicies()
        KeyRotation.UpdateTableStatus("UserAccountPolicies", "2")
        KeyRotation.UpdateTableStatus("UserAccountPoliciesACL", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table36Button');", True)

    End Sub

    ''' <summary>
    ''' Step 36 finishes UserAccountPoliciesACL; ValidationScripts follows.
    ''' </summary>
    Private Sub Table36Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table36Button.Click

        KeyRotation.KeyRotation_UserAccountPoliciesACL()
        KeyRotation.UpdateTableStatus("UserAccountPoliciesACL", "2")
        KeyRotation.UpdateTableStatus("ValidationScripts", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table37Button');", True)

    End Sub

    ''' <summary>
    ''' Step 37 finishes ValidationScripts and marks WebServers, the last table, as in progress.
    ''' </summary>
    Private Sub Table37Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table37Button.Click

        KeyRotation.KeyRotation_ValidationScripts()
        KeyRotation.UpdateTableStatus("ValidationScripts", "2")
        KeyRotation.UpdateTableStatus("WebServers", "0")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "ProcessTable('Table38Button');", True)

    End Sub

    ''' <summary>
    ''' Step 38 is the last. No table follows, so nothing is set to 0, and the queued script is
    ''' FinishProcessing instead of ProcessTable.
    ''' </summary>
    Private Sub Table38Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Table38Button.Click

        KeyRotation.KeyRotation_WebServers()
        KeyRotation.UpdateTableStatus("WebServers", "2")
        RadGrid1.Rebind()

        System.Threading.Thread.Sleep(1000)

        ' ResetTableStatus runs after the rebind. The grid in this response therefore still shows
        ' WebServers as 2, while the stored statuses are reset afterwards.
        KeyRotation.ResetTableStatus()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", "FinishProcessing();", True)

    End Sub

    ''' <summary>
    ''' Reached after FinishProcessing. It waits three seconds, then ends the request with a
    ''' redirect to the completion page, so nothing after the redirect runs.
    ''' </summary>
    Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click

        System.Threading.Thread.Sleep(3000)
        Response.Redirect("/admin/encryptionkeys/keyrotationcomplete.aspx", True)

    End Sub

End Class
