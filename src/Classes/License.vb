Imports System.Data
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' The client access licence count. Without a 'Client Access Licenses' row no account can be
    ''' added, and the counts stay unset.
    ''' </summary>
    Public Class License

        ''' <summary>
        ''' True only when a licence row exists and it allows more accounts than there are.
        ''' </summary>
        Public Shared Function CheckLicenseCount() As Boolean
            Dim NoLicenses, NoUsers As Integer
            Return QueryLicenseCounts(NoLicenses, NoUsers) AndAlso NoUsers < NoLicenses
        End Function

        ''' <summary>
        ''' Sets TotalLicenseCount and AvailableLicenseCount (licences less accounts) in the session,
        ''' only when a licence row exists.
        ''' </summary>
        Public Shared Sub QueryAvailableLicenses()
            Dim NoLicenses, NoUsers As Integer
            If QueryLicenseCounts(NoLicenses, NoUsers) Then
                HttpContext.Current.Session("TotalLicenseCount") = NoLicenses.ToString
                HttpContext.Current.Session("AvailableLicenseCount") = (NoLicenses - NoUsers).ToString
            End If
        End Sub

        ''' <summary>
        ''' Reads the licence count and the account count. False when there is no licence row.
        ''' </summary>
        Private Shared Function QueryLicenseCounts(ByRef NoLicenses As Integer, ByRef NoUsers As Integer) As Boolean

            Dim Rows As DataTable = Common.QueryTable("SELECT NoLicenses, (SELECT COUNT(*) FROM UserAccounts) AS NoUsers FROM Licenses WHERE (LicenseType = ?)", "Client Access Licenses")

            For Each Row As DataRow In Rows.Rows
                NoLicenses = Row("NoLicenses")
                NoUsers = Row("NoUsers")
            Next

            Return Rows.Rows.Count > 0

        End Function

    End Class

End Namespace
