Imports System.Data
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

            For Each Row As DataRow In Common.QueryTable("SELECT CultureInfo, FormsBasedAuthentication, PassiveNode FROM SystemSettings").Rows
                Session("CultureInfo") = Row("CultureInfo").ToString
                Session("FormsBasedAuthentication") = CBool(Row("FormsBasedAuthentication"))
                Session("PassiveNode") = CBool(Row("PassiveNode"))
            Next

            ' Each email template's Enabled flag is kept under the template's name.
            For Each Row As DataRow In Common.QueryTable("SELECT EmailType, Enabled FROM EmailTemplates").Rows
                Session(Row("EmailType").ToString) = CBool(Row("Enabled"))
            Next

            If Session("FormsBasedAuthentication") = True Then
                Authenticate.AuthenticateUser(User.Identity.Name, "", False)
            Else
                Authenticate.QueryADAuthenticationDetails(User.Identity.Name, False, False)
            End If

        End Sub

    End Class

End Namespace
