Imports System.Configuration
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' The security administrator roles that guard the administration screens.
    ''' </summary>
    Public Class SecurityAdmin

        ''' <summary>
        ''' True when the signed-in account holds the role, directly or through a security group.
        ''' </summary>
        Public Shared Function QueryIfSecurityAdminRole(ByVal Role As String) As Boolean

            ' Stays False unless the count query succeeds, so an error reading the roles denies
            ' the role.
            Dim HasRole As Boolean = False

            Dim objConnection As OleDbConnection = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing

            Try

                objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()

                ' Counts the role's rows that name the account directly or name any security group
                ' it belongs to. A count of 2, from one direct row and one group row, still means
                ' the role is held.
                Dim SQLQuery As String = "SELECT COUNT(*) FROM [SecurityAdmins] "
                SQLQuery += "WHERE (Role = ?) AND ((UserID = ?) OR SecurityGroupID IN "
                SQLQuery += "(SELECT SecurityGroupID FROM [SecurityGroupsMembership] WHERE (UserID = ?)))"

                objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
                objOleDbCommand.Parameters.AddWithValue("Role", Role)
                ' OleDb binds parameters by position, not by name, so the same UserID is added
                ' twice, once for each "?" after Role. A missing session value becomes "", which
                ' matches no account's row.
                objOleDbCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID") & "")
                objOleDbCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID") & "")
                HasRole = objOleDbCommand.ExecuteScalar() > 0

            Catch ex As Exception
                ' Any failure, such as an unreachable database, is only logged, and the method
                ' goes on to return False.
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            Finally
                If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
                If objConnection IsNot Nothing Then objConnection.Dispose()
            End Try

            Return HasRole

        End Function

    End Class

End Namespace
