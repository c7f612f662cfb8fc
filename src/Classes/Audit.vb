Imports System.Configuration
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

            Try

                Dim objConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                Dim objOleDbCommand As New OleDbCommand("INSERT INTO Auditing (ActivityType, Description, UserID, PasswordListID, PasswordID, DateTime) VALUES (?, ?, ?, ?, ?, ?)", objConnection)
                objOleDbCommand.Parameters.AddWithValue("ActivityType", ActivityType)
                objOleDbCommand.Parameters.AddWithValue("Description", Description)
                objOleDbCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID") & "")
                objOleDbCommand.Parameters.AddWithValue("PasswordListID", PasswordListID)
                objOleDbCommand.Parameters.AddWithValue("PasswordID", PasswordID)
                objOleDbCommand.Parameters.AddWithValue("DateTime", DateTime.Now)
                objOleDbCommand.ExecuteNonQuery()
                objOleDbCommand.Dispose()
                objConnection.Dispose()

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End Try

        End Sub

    End Class

End Namespace
