Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' The audit trail.
    ''' </summary>
    Public Class Audit

        ''' <summary>
        ''' Adds an audit record for the signed-in account, at the current time.
        ''' </summary>
        Public Shared Sub AddAuditing(ByVal ActivityType As String, ByVal Description As String, ByVal PasswordListID As Integer, ByVal PasswordID As Integer)
            Common.ExecuteNonQuery("INSERT INTO Auditing (ActivityType, Description, UserID, PasswordListID, PasswordID, DateTime) VALUES (?, ?, ?, ?, ?, ?)", ActivityType, Description, HttpContext.Current.Session("UserID") & "", PasswordListID, PasswordID, DateTime.Now)
        End Sub

    End Class

End Namespace
