' Stands in for SQL Server's dialect: the page's SQL is written for SQL Server and runs on SQLite
' here, so the one construct SQLite reads differently is rewritten before it runs.
Imports System.Text.RegularExpressions

Friend Module SqlServerDialect

    ' A + next to a string literal is SQL Server string concatenation, which SQLite writes ||.
    ' Literals are matched whole so that a + inside one is left alone. Nothing else is rewritten.
    Function ToSqlite(sql As String) As String
        Return Regex.Replace(sql, "'(?:[^']|'')*'|\+",
            Function(m) If(m.Value = "+" AndAlso (sql.Substring(0, m.Index).TrimEnd().EndsWith("'") OrElse
                                                  sql.Substring(m.Index + 1).TrimStart().StartsWith("'")), "||", m.Value))
    End Function

End Module
