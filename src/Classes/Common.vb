Imports System.Configuration
Imports System.Data
Imports System.IO
Imports System.Web

Namespace Passwordstate

    ''' <summary>
    ''' Helpers that every screen uses: the session check, the site's styling, the debug log and the
    ''' CSV export.
    ''' </summary>
    Public Class Common

        ''' <summary>
        ''' A session with no signed-in account is sent to the error page, which is told the page it
        ''' came from.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal Path As String)
            If HttpContext.Current.Session("UserID") & "" = "" Then
                HttpContext.Current.Response.Redirect("/error/sessionexpired.aspx?path=" & HttpContext.Current.Server.UrlEncode(Path), True)
            End If
        End Sub

        ''' <summary>
        ''' The site's styling for the page head. BaseColor is the highlight that the menus use.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String

            Dim BaseColor As String = ""

            Dim objConnection As OleDbConnection = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing

            Try

                objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                objOleDbCommand = New OleDbCommand("SELECT BaseColor FROM SystemSettings", objConnection)
                BaseColor = objOleDbCommand.ExecuteScalar().ToString

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            Finally
                If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
                If objConnection IsNot Nothing Then objConnection.Dispose()
            End Try

            Return "<style type=""text/css"">.BaseColor { background-color: " & HttpUtility.HtmlEncode(BaseColor) & "; color: #ffffff; }</style>"

        End Function

        ''' <summary>
        ''' Adds a row to the debug log.
        ''' </summary>
        Public Shared Sub AddDebugInfoData(ByVal Category As String, ByVal Details As String, ByVal Type As String)

            Dim objConnection As OleDbConnection = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing

            Try

                objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                objOleDbCommand = New OleDbCommand("INSERT INTO DebugInfo (Category, Details, Type, DateTime) VALUES (?, ?, ?, ?)", objConnection)
                objOleDbCommand.Parameters.AddWithValue("Category", Category)
                objOleDbCommand.Parameters.AddWithValue("Details", Details)
                objOleDbCommand.Parameters.AddWithValue("Type", Type)
                objOleDbCommand.Parameters.AddWithValue("DateTime", DateTime.Now)
                objOleDbCommand.ExecuteNonQuery()

            Catch ex As Exception
                ' A failure of the log itself has nowhere else to be logged.
            Finally
                If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
                If objConnection IsNot Nothing Then objConnection.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Runs one statement, binding the values to its "?" placeholders in order.
        ''' </summary>
        Friend Shared Sub ExecuteNonQuery(ByVal SQLQuery As String, ByVal ParamArray Values() As Object)

            Dim objConnection As OleDbConnection = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing

            Try

                objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
                For Each Value As Object In Values
                    objOleDbCommand.Parameters.AddWithValue("Value", Value)
                Next
                objOleDbCommand.ExecuteNonQuery()

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            Finally
                If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
                If objConnection IsNot Nothing Then objConnection.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' The rows that one query returns, binding the values to its "?" placeholders in order. No
        ''' rows when the query fails.
        ''' </summary>
        Friend Shared Function QueryTable(ByVal SQLQuery As String, ByVal ParamArray Values() As Object) As DataTable

            Dim Rows As New DataTable

            Dim objConnection As OleDbConnection = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing
            Dim objDataAdapter As OleDbDataAdapter = Nothing

            Try

                objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                objConnection.Open()
                objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
                For Each Value As Object In Values
                    objOleDbCommand.Parameters.AddWithValue("Value", Value)
                Next
                objDataAdapter = New OleDbDataAdapter(objOleDbCommand)
                objDataAdapter.Fill(Rows)

            Catch ex As Exception
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            Finally
                If objDataAdapter IsNot Nothing Then objDataAdapter.Dispose()
                If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
                If objConnection IsNot Nothing Then objConnection.Dispose()
            End Try

            Return Rows

        End Function

        ''' <summary>
        ''' Writes the table to Output as CSV: a header row of column names, then each row, quoted where
        ''' CSV needs it, with dates in DateFormat. As a download it goes out as an attachment named
        ''' after the table, and the response then ends so that nothing of the page follows. The page
        ''' passes the other arguments empty, and they have no behaviour here.
        ''' </summary>
        Public Shared Sub CreateCSVfile(ByVal Option1 As Boolean, ByVal Data As DataTable, ByVal DateFormat As String, ByVal Text1 As String, ByVal Text2 As String, ByVal Text3 As String, ByVal Text4 As String, ByVal Text5 As String, ByVal Text6 As String, ByVal Text7 As String, ByVal Text8 As String, ByVal Text9 As String, ByVal Text10 As String, ByVal Output As TextWriter, ByVal AsDownload As Boolean, ByVal Text11 As String)

            If AsDownload = True Then
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.ContentType = "text/csv"
                HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & Data.TableName & ".csv")
            End If

            Dim Values As New List(Of String)
            For Each Column As DataColumn In Data.Columns
                Values.Add(CSVValue(Column.ColumnName))
            Next
            Output.WriteLine(String.Join(",", Values))

            For Each Row As DataRow In Data.Rows
                Values.Clear()
                For Each Value As Object In Row.ItemArray
                    If TypeOf Value Is DateTime Then
                        Values.Add(CSVValue(CDate(Value).ToString(DateFormat)))
                    Else
                        Values.Add(CSVValue(Value.ToString))
                    End If
                Next
                Output.WriteLine(String.Join(",", Values))
            Next

            If AsDownload = True Then
                HttpContext.Current.Response.End()
            End If

        End Sub

        ''' <summary>
        ''' A value with a comma, a quote or a line break is quoted, and its quotes doubled.
        ''' </summary>
        Private Shared Function CSVValue(ByVal Value As String) As String
            If Value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                Return """" & Value.Replace("""", """""") & """"
            End If
            Return Value
        End Function

    End Class

End Namespace
