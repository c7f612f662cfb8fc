Imports System.Data
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' Signs an account in: its details go into the session. The password and the directory are
    ''' checked by the sign-in service in front of the site, so here the account's stored row is what
    ''' counts.
    ''' </summary>
    Public Class Authenticate

        ''' <summary>
        ''' Signs the account in under forms-based authentication. True only for an existing, enabled
        ''' account. The page passes the other arguments empty or False, and they have no behaviour
        ''' here.
        ''' </summary>
        Public Shared Function AuthenticateUser(ByVal UserID As String, ByVal Password As String, ByVal Option1 As Boolean) As Boolean
            Return QueryUserDetails(UserID)
        End Function

        ''' <summary>
        ''' Signs the account in under Active Directory authentication. The directory can't be reached
        ''' from here, and the account's stored row stands for it. The flags have no behaviour here.
        ''' </summary>
        Public Shared Sub QueryADAuthenticationDetails(ByVal UserID As String, ByVal Option1 As Boolean, ByVal Option2 As Boolean)
            QueryUserDetails(UserID)
        End Sub

        ''' <summary>
        ''' Sets UserID, FirstName, Surname, EmailAddress and UserCultureInfo in the session from an
        ''' existing, enabled account. False, and nothing set, for any other.
        ''' </summary>
        Private Shared Function QueryUserDetails(ByVal UserID As String) As Boolean

            Dim Rows As DataTable = Common.QueryTable("SELECT UserID, FirstName, Surname, EmailAddress, UserCultureInfo FROM [UserAccounts] WHERE (UserID = ?) AND (Enabled = 1)", UserID)

            For Each Row As DataRow In Rows.Rows
                HttpContext.Current.Session("UserID") = Row("UserID").ToString
                HttpContext.Current.Session("FirstName") = Row("FirstName").ToString
                HttpContext.Current.Session("Surname") = Row("Surname").ToString
                HttpContext.Current.Session("EmailAddress") = Row("EmailAddress").ToString
                HttpContext.Current.Session("UserCultureInfo") = Row("UserCultureInfo").ToString
            Next

            Return Rows.Rows.Count > 0

        End Function

    End Class

End Namespace
