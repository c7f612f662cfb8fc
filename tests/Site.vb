Imports System.IO
Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the site the way the README does, with start.sh, on free loopback ports, over a copy of
''' the web root whose database is made from the schema and the tests' own data. It ends the start
''' script, which ends the servers it started, when the tests are done.
''' </summary>
Public Class Site
    Implements IDisposable

    Public ReadOnly Root As String
    Public ReadOnly Url As String
    Private ReadOnly WebRoot As String
    Private ReadOnly Server As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        WebRoot = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
        Run("cp", "-r " & Path.Combine(Root, "src") & " " & WebRoot)
        Dim HttpPort As Integer = FreePort(), FastCgiPort As Integer = FreePort()
        Url = "http://127.0.0.1:" & HttpPort
        Server = Process.Start(New ProcessStartInfo("bash", String.Join(" ", Path.Combine(Root, "start.sh"), WebRoot, HttpPort, FastCgiPort, DataFile)) With {.UseShellExecute = False})
        Dim Waited As Integer = 0
        Do
            Threading.Thread.Sleep(500)
            Waited += 500
            Try
                Using Client As New HttpClient()
                    If Client.GetAsync(Url & "/").Result.StatusCode = HttpStatusCode.Unauthorized Then Exit Do
                End Using
            Catch ex As Exception
                If Waited > 60000 Then Throw
            End Try
        Loop
    End Sub

    Private ReadOnly Property DataFile As String
        Get
            Return Path.Combine(Root, "tests", "data.sql")
        End Get
    End Property

    ''' <summary>
    ''' Makes the database anew from the schema and the tests' data, then runs the given SQL on it.
    ''' </summary>
    Public Sub Reset(Optional ByVal ExtraSQL As String = "")
        Dim NewDb As String = Path.Combine(WebRoot, "App_Data", "new.db")
        File.WriteAllText(NewDb & ".sql", String.Join(vbLf, Directory.GetFiles(Path.Combine(Root, "src", "App_Data"), "*.sql").Select(AddressOf File.ReadAllText)) & vbLf & File.ReadAllText(DataFile) & vbLf & ExtraSQL)
        Dim Db As String = Path.Combine(WebRoot, "App_Data", "App.db")
        Run("bash", "-c ""sqlite3 '" & NewDb & "' < '" & NewDb & ".sql' && rm -f '" & Db & "-wal' '" & Db & "-shm' && mv '" & NewDb & "' '" & Db & "'""")
    End Sub

    ''' <summary>
    ''' The rows that the query returns, a line each, with columns separated by "|".
    ''' </summary>
    Public Function Sql(ByVal Query As String) As String
        Return Run("sqlite3", "'" & Path.Combine(WebRoot, "App_Data", "App.db") & "' """ & Query & """").Trim()
    End Function

    Private Shared Function Run(ByVal FileName As String, ByVal Arguments As String) As String
        Using P As Process = Process.Start(New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = P.StandardOutput.ReadToEnd()
            P.WaitForExit()
            Return Output
        End Using
    End Function

    Private Shared Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("kill", "-TERM " & Server.Id)
        Server.WaitForExit(10000)
        Run("rm", "-rf " & WebRoot)
    End Sub

End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
