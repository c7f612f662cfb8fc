Imports System.Configuration
Imports System.Web
Imports Passwordstate

Namespace ASP

    ''' <summary>
    ''' The application class behind Global.asax. A new session loads the system settings and signs
    ''' in the account that the sign-in service in front of the site names.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication

        Protected Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

            Try

                Dim objConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()

                Dim objOleDbCommand As New OleDbCommand("SELECT CultureInfo, FormsBasedAuthentication, PassiveNode FROM SystemSettings", objConnection)
                Dim objDataReader As OleDbDataReader = objOleDbCommand.ExecuteReader()
                If objDataReader.Read() Then
                    Session("CultureInfo") = objDataReader("CultureInfo").ToString
                    Session("FormsBasedAuthentication") = CBool(objDataReader("FormsBasedAuthentication"))
                    Session("PassiveNode") = CBool(objDataReader("PassiveNode"))
                End If
                objDataReader.Dispose()
                objOleDbCommand.Dispose()

                ' Each email template's Enabled flag is kept under the template's name.
                objOleDbCommand = New OleDbCommand("SELECT EmailType, Enabled FROM EmailTemplates", objConnection)
                objDataReader = objOleDbCommand.ExecuteReader()
                Do While objDataReader.Read()
                    Session(objDataReader("EmailType").ToString) = CBool(objDataReader("Enabled"))
                Loop
                objDataReader.Dispose()
                objOleDbCommand.Dispose()
                objConnection.Dispose()

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End Try

            If Session("FormsBasedAuthentication") = True Then
                Authenticate.AuthenticateUser(User.Identity.Name, "", False)
            Else
                Authenticate.QueryADAuthenticationDetails(User.Identity.Name, False, False)
            End If

        End Sub

    End Class

End Namespace
