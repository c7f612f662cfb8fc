' Stands in for SQL Server behind the page's SqlDataSource (ProviderName System.Data.SqlClient):
' its commands run on SQLite through Mono.Data.Sqlite instead. A subclass is needed because Mono
' ignores a web.config re-registration of the built-in System.Data.SqlClient factory. It is in the
' global namespace so that the page's New SqlDataSource() finds it before
' System.Web.UI.WebControls.SqlDataSource.
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports Mono.Data.Sqlite

Public Class SqlDataSource
    Inherits System.Web.UI.WebControls.SqlDataSource

    ' SQLite's own objects. Its connection expands |DataDirectory| itself, and the @name
    ' parameters that SqlDataSource makes for System.Data.SqlClient bind as they are.
    Protected Overrides Function GetDbProviderFactory() As DbProviderFactory
        If ProviderName = "System.Data.SqlClient" Then Return SqliteFactory.Instance
        Return MyBase.GetDbProviderFactory()
    End Function

    Private Sub RewriteSql(sender As Object, e As SqlDataSourceSelectingEventArgs) Handles MyBase.Selecting
        If ProviderName = "System.Data.SqlClient" Then
            e.Command.CommandText = ToSqlite(e.Command.CommandText)
            ' The view keeps one connection for all its selects, so the setting is added once.
            If Not e.Command.Connection.ConnectionString.Contains(WriteAheadLog) Then e.Command.Connection.ConnectionString &= WriteAheadLog
        End If
    End Sub

End Class
