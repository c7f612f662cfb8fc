Imports System.Data
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' Emails are queued here. Sending the queue is another part of the application.
    ''' </summary>
    Public Class Email

        ''' <summary>
        ''' Queues an email of the given type to one account. The page passes the other arguments
        ''' empty, and they have no behaviour here.
        ''' </summary>
        Public Shared Sub QueueEmail(ByVal EmailType As String, ByVal UserID As String, ByVal EmailAddress As String, ByVal FirstName As String, ByVal Text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal Text4 As String, ByVal Text5 As String, ByVal Body As String, ByVal Text6 As String, ByVal Text7 As String)
            Common.ExecuteNonQuery("INSERT INTO EmailQueue (EmailType, UserID, EmailAddress, FirstName, Body, DateQueued) VALUES (?, ?, ?, ?, ?, ?)", EmailType, UserID, EmailAddress, FirstName, Body, DateTime.Now)
        End Sub

        ''' <summary>
        ''' Queues the welcome email again to the account's address.
        ''' </summary>
        Public Shared Sub ResendWelcomeEmail(ByVal UserID As String)

            Dim SQLQuery As String = "SELECT UserID, FirstName, EmailAddress FROM [UserAccounts] WHERE (UserID = ?)"

            For Each Recipient As String() In QueryRecipients(SQLQuery, UserID)
                QueueEmail("Welcome Email", Recipient(0), Recipient(2), Recipient(1), "", "", "", "", "", "Welcome " & Recipient(1) & ", your account " & Recipient(0) & " has been set up, and you can now sign in.", "", "")
            Next

        End Sub

        ''' <summary>
        ''' Queues a recommendation to reset the passwords of a list, to each account that is granted
        ''' the list directly or through a security group. The page passes the other arguments empty,
        ''' and they have no behaviour here.
        ''' </summary>
        Public Shared Sub RecommendPasswordReset(ByVal PasswordListID As Integer, ByVal Text1 As String, ByVal PasswordList As String, ByVal Text2 As String, ByVal Text3 As String)

            Dim SQLQuery As String = "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.EmailAddress "
            SQLQuery += "FROM [PasswordListsACL] "
            SQLQuery += "INNER JOIN [UserAccounts] ON UserAccounts.UserID = PasswordListsACL.UserID "
            SQLQuery += "WHERE (PasswordListsACL.PasswordListID = ?) "
            SQLQuery += "UNION "
            SQLQuery += "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.EmailAddress "
            SQLQuery += "FROM [PasswordListsACL] "
            SQLQuery += "INNER JOIN [SecurityGroupsMembership] ON SecurityGroupsMembership.SecurityGroupID = PasswordListsACL.SecurityGroupID "
            SQLQuery += "INNER JOIN [UserAccounts] ON UserAccounts.UserID = SecurityGroupsMembership.UserID "
            SQLQuery += "WHERE (PasswordListsACL.PasswordListID = ?)"

            For Each Recipient As String() In QueryRecipients(SQLQuery, PasswordListID, PasswordListID)
                QueueEmail("Password Reset Recommended", Recipient(0), Recipient(2), Recipient(1), "", "", "", "", "", "An account with access to the password list '" & PasswordList & "' has been removed. We recommend that you reset the passwords in this list.", "", "")
            Next

        End Sub

        ''' <summary>
        ''' The UserID, FirstName and EmailAddress of each account that the query returns, leaving out
        ''' accounts without an email address.
        ''' </summary>
        Private Shared Function QueryRecipients(ByVal SQLQuery As String, ByVal ParamArray Values() As Object) As List(Of String())

            Dim Recipients As New List(Of String())

            For Each Row As DataRow In Common.QueryTable(SQLQuery, Values).Rows
                If Row("EmailAddress").ToString <> "" Then
                    Recipients.Add(New String() {Row("UserID").ToString, Row("FirstName").ToString, Row("EmailAddress").ToString})
                End If
            Next

            Return Recipients

        End Function

    End Class

End Namespace
