' Stands in for SQL Server's dialect: the page's SQL is written for SQL Server and runs on SQLite
' here, so the one construct SQLite reads differently is rewritten before it runs.
Imports System.Text.RegularExpressions

Friend Module SqlServerDialect

    ' Added to each connection string: with write-ahead logging one connection can write while
    ' another still reads, as on SQL Server, where the page queues emails inside its read loops.
    ' Without it every connection would also switch the file back to SQLite's default journal.
    Friend Const WriteAheadLog As String = ";Journal Mode=WAL"

    ' A + next to a string literal is SQL Server string concatenation, which SQLite writes ||.
    ' Literals are matched whole so that a + inside one is left alone. Nothing else is rewritten.
    Function ToSqlite(sql As String) As String
        Return Regex.Replace(sql, "'(?:[^']|'')*'|\+",
            Function(m) If(m.Value = "+" AndAlso (sql.Substring(0, m.Index).TrimEnd().EndsWith("'") OrElse
                                                  sql.Substring(m.Index + 1).TrimStart().StartsWith("'")), "||", m.Value))
    End Function

End Module
