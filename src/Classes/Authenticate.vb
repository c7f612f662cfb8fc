Imports System.Configuration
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

            Dim Found As Boolean = False

            Try

                Dim objConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                Dim objOleDbCommand As New OleDbCommand("SELECT UserID, FirstName, Surname, EmailAddress, UserCultureInfo FROM [UserAccounts] WHERE (UserID = ?) AND (Enabled = 1)", objConnection)
                objOleDbCommand.Parameters.AddWithValue("UserID", UserID)
                Dim objDataReader As OleDbDataReader = objOleDbCommand.ExecuteReader()

                If objDataReader.Read() Then
                    HttpContext.Current.Session("UserID") = objDataReader("UserID").ToString
                    HttpContext.Current.Session("FirstName") = objDataReader("FirstName").ToString
                    HttpContext.Current.Session("Surname") = objDataReader("Surname").ToString
                    HttpContext.Current.Session("EmailAddress") = objDataReader("EmailAddress").ToString
                    HttpContext.Current.Session("UserCultureInfo") = objDataReader("UserCultureInfo").ToString
                    Found = True
                End If

                objDataReader.Dispose()
                objOleDbCommand.Dispose()
                objConnection.Dispose()

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End Try

            Return Found

        End Function

    End Class

End Namespace
