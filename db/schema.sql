-- Schema for the key rotation page, in its plainest working form. Encrypted values are base64 text.

CREATE TABLE ReEncryptionStatus (StatusID serial PRIMARY KEY, TableName varchar(100) NOT NULL, RecordCount integer NOT NULL DEFAULT 0, Status integer NOT NULL DEFAULT 1);
CREATE TABLE Auditing (AuditID serial PRIMARY KEY, UserID varchar(100), AuditDateTime timestamp, Activity varchar(200), Description text, PasswordListID integer, PasswordID integer);
CREATE TABLE RSLTemp (TempID serial PRIMARY KEY, Data text);

CREATE TABLE AccessRequestApprovers (ApproverID serial PRIMARY KEY, ApproverName text);
CREATE TABLE AccessRequests (RequestID serial PRIMARY KEY, Reason text);
CREATE TABLE AddressBook (AddressBookID serial PRIMARY KEY, EmailAddress text);
CREATE TABLE BackupSettings (BackupSettingID serial PRIMARY KEY, BackupPassword text);
CREATE TABLE DiscoveryJobs (DiscoveryJobID serial PRIMARY KEY, Password text);
CREATE TABLE DiscoveryJobsACL (ACLID serial PRIMARY KEY, UserID text);
CREATE TABLE DiscoveryScripts (ScriptID serial PRIMARY KEY, Script text);
CREATE TABLE HostDocuments (DocumentID serial PRIMARY KEY, DocumentName text);
CREATE TABLE HostFolderDocuments (DocumentID serial PRIMARY KEY, DocumentName text);
CREATE TABLE Licenses (LicenseID serial PRIMARY KEY, LicenseKey text);
CREATE TABLE PasswordDocuments (DocumentID serial PRIMARY KEY, DocumentName text);
CREATE TABLE PasswordHistory (HistoryID serial PRIMARY KEY, Password text);
CREATE TABLE PasswordListDocuments (DocumentID serial PRIMARY KEY, DocumentName text);
CREATE TABLE PasswordLists (PasswordListID serial PRIMARY KEY, Description text);
CREATE TABLE PasswordListsACL (ACLID serial PRIMARY KEY, UserID text);
CREATE TABLE PasswordListTemplates (TemplateID serial PRIMARY KEY, Description text);
CREATE TABLE Passwords (PasswordID serial PRIMARY KEY, UserName text, Password text);
CREATE TABLE PasswordsACL (ACLID serial PRIMARY KEY, UserID text);
CREATE TABLE PR_PrivilegedAccounts (AccountID serial PRIMARY KEY, Password text);
CREATE TABLE PR_SystemSettings (SettingID serial PRIMARY KEY, SMTPPassword text);
CREATE TABLE PR_UserAccounts (AccountID serial PRIMARY KEY, Password text);
CREATE TABLE PR_VerificationPolicies (PolicyID serial PRIMARY KEY, Description text);
CREATE TABLE PrivilegedAccounts (AccountID serial PRIMARY KEY, Password text);
CREATE TABLE PrivilegedAccountsACL (ACLID serial PRIMARY KEY, UserID text);
CREATE TABLE RemoteSessionCredentialsACL (ACLID serial PRIMARY KEY, UserID text);
CREATE TABLE ResetTaskFailures (FailureID serial PRIMARY KEY, ErrorMessage text);
CREATE TABLE ResetTasksQueue (QueueID serial PRIMARY KEY, Password text);
CREATE TABLE RestrictedFeatures (FeatureID serial PRIMARY KEY, UserID text);
CREATE TABLE Scripts (ScriptID serial PRIMARY KEY, Script text);
CREATE TABLE SecurityAdmins (SecurityAdminID serial PRIMARY KEY, UserID varchar(100), Role varchar(100), Permissions text);
CREATE TABLE SecurityGroupsMembership (MembershipID serial PRIMARY KEY, UserID text);
CREATE TABLE SiteLocations (SiteID serial PRIMARY KEY, SiteName text);
CREATE TABLE SystemSettings (SettingID serial PRIMARY KEY, SMTPPassword text);
CREATE TABLE UserAccounts (UserAccountID serial PRIMARY KEY, EmailAddress text);
CREATE TABLE UserAccountPolicies (PolicyID serial PRIMARY KEY, Description text);
CREATE TABLE UserAccountPoliciesACL (ACLID serial PRIMARY KEY, UserID text);
CREATE TABLE ValidationScripts (ScriptID serial PRIMARY KEY, Script text);
CREATE TABLE WebServers (WebServerID serial PRIMARY KEY, APIKey text);

INSERT INTO ReEncryptionStatus (TableName) VALUES
('AccessRequestApprovers'),
('AccessRequests'),
('AddressBook'),
('BackupSettings'),
('DiscoveryJobs'),
('DiscoveryJobsACL'),
('DiscoveryScripts'),
('HostDocuments'),
('HostFolderDocuments'),
('Licenses'),
('PasswordDocuments'),
('PasswordHistory'),
('PasswordListDocuments'),
('PasswordLists'),
('PasswordListsACL'),
('PasswordListTemplates'),
('Passwords'),
('PasswordsACL'),
('PR_PrivilegedAccounts'),
('PR_SystemSettings'),
('PR_UserAccounts'),
('PR_VerificationPolicies'),
('PrivilegedAccounts'),
('PrivilegedAccountsACL'),
('RemoteSessionCredentialsACL'),
('ResetTaskFailures'),
('ResetTasksQueue'),
('RestrictedFeatures'),
('Scripts'),
('SecurityAdmins'),
('SecurityGroupsMembership'),
('SiteLocations'),
('SystemSettings'),
('UserAccounts'),
('UserAccountPolicies'),
('UserAccountPoliciesACL'),
('ValidationScripts'),
('WebServers');
