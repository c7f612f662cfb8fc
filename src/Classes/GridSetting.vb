Imports System.Configuration
Imports System.Web
Imports Telerik.Web.UI

Namespace Passwordstate

    ''' <summary>
    ''' Keeps a grid's page size per account, grid and screen resolution. A page size of 0 means
    ''' paging is off.
    ''' </summary>
    Public Class GridSetting

        ''' <summary>
        ''' Applies the signed-in account's saved page size to the grid, if one was saved.
        ''' </summary>
        Public Shared Sub LoadGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As RadGrid)

            Try

                Dim objConnection As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                Dim objOleDbCommand As New OleDbCommand("SELECT PageSize FROM GridSettings WHERE (UserID = ?) AND (GridName = ?) AND (ScreenResolution = ?)", objConnection)
                objOleDbCommand.Parameters.AddWithValue("UserID", HttpContext.Current.Session("UserID") & "")
                objOleDbCommand.Parameters.AddWithValue("GridName", GridName)
                objOleDbCommand.Parameters.AddWithValue("ScreenResolution", ScreenResolution & "")
                Dim objDataReader As OleDbDataReader = objOleDbCommand.ExecuteReader()

                If objDataReader.Read() Then
                    If objDataReader("PageSize") = 0 Then
                        Grid.AllowPaging = False
                    Else
                        Grid.AllowPaging = True
                        Grid.PageSize = objDataReader("PageSize")
                    End If
                End If

                objDataReader.Dispose()
                objOleDbCommand.Dispose()
                objConnection.Dispose()

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End Try

        End Sub

        ''' <summary>
        ''' Saves the page size for the signed-in account, replacing what was saved before.
        ''' </summary>
        Public Shared Sub SaveGridSettings(ByVal GridName As String, ByVal ScreenResolution As String, ByVal Grid As RadGrid, ByVal PageSize As String)

            Common.ExecuteNonQuery("DELETE FROM GridSettings WHERE (UserID = ?) AND (GridName = ?) AND (ScreenResolution = ?)", HttpContext.Current.Session("UserID") & "", GridName, ScreenResolution & "")
            Common.ExecuteNonQuery("INSERT INTO GridSettings (UserID, GridName, ScreenResolution, PageSize) VALUES (?, ?, ?, ?)", HttpContext.Current.Session("UserID") & "", GridName, ScreenResolution & "", CInt(PageSize))

        End Sub

    End Class

End Namespace
