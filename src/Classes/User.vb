Imports System.Data
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' The user accounts that may sign in.
    ''' </summary>
    Public Class User

        ''' <summary>
        ''' Every account, with the grid's columns and data keys, in a table named UserAccounts. The
        ''' page passes an empty Filter, and it has no behaviour here.
        ''' </summary>
        Public Shared Function QueryUsers(ByVal Filter As String) As DataTable

            Dim SQLQuery As String = "SELECT UserID, FirstName, Surname, SiteLocation, EmailAddress, Department, Office, "
            SQLQuery += "LastLoginDate, DateCreated, UAPAcceptedOn, Enabled, ExpiryType, ExpiryDate "
            SQLQuery += "FROM [UserAccounts] ORDER BY UserID"

            Dim Users As DataTable = Common.QueryTable(SQLQuery)
            Users.TableName = "UserAccounts"
            Return Users

        End Function

        ''' <summary>
        ''' Enables a disabled account, or disables an enabled one.
        ''' </summary>
        Public Shared Sub ToggleAccountStatus(ByVal UserID As String)
            Common.ExecuteNonQuery("UPDATE [UserAccounts] SET Enabled = CASE Enabled WHEN 1 THEN 0 ELSE 1 END WHERE (UserID = ?)", UserID)
        End Sub

        ''' <summary>
        ''' Clears the account's acceptance of the User Acceptance Policy, or every account's when
        ''' UserID is "".
        ''' </summary>
        Public Shared Sub ResetAcceptedUAP(ByVal UserID As String)
            Common.ExecuteNonQuery("UPDATE [UserAccounts] SET UAPAcceptedOn = NULL WHERE (? = '') OR (UserID = ?)", UserID, UserID)
        End Sub

        ''' <summary>
        ''' Deletes the account and the rows that name it, and audits the deletion.
        ''' </summary>
        Public Shared Sub DeleteUserAccount(ByVal UserID As String, ByVal FirstName As String, ByVal Surname As String)

            For Each TableName As String In New String() {"SecurityGroupsMembership", "PasswordListsACL", "SecurityAdmins", "GridSettings", "UserAccounts"}
                Common.ExecuteNonQuery("DELETE FROM [" & TableName & "] WHERE (UserID = ?)", UserID)
            Next

            Audit.AddAuditing("User Account Deleted", HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") deleted the user account " & FirstName & " " & Surname & " (" & UserID & ").", 0, 0)

        End Sub

    End Class

End Namespace
