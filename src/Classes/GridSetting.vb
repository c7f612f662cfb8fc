Imports System.Data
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

            For Each Row As DataRow In Common.QueryTable("SELECT PageSize FROM GridSettings WHERE (UserID = ?) AND (GridName = ?) AND (ScreenResolution = ?)", HttpContext.Current.Session("UserID") & "", GridName, ScreenResolution & "").Rows
                If Row("PageSize") = 0 Then
                    Grid.AllowPaging = False
                Else
                    Grid.AllowPaging = True
                    Grid.PageSize = Row("PageSize")
                End If
            Next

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
