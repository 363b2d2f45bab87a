Imports System.IO
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the test database, the seed files under data/, and the PDFs that the
''' CUPS-PDF queues write for every printed document.
''' </summary>
Friend Module TestSupport

    Friend ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("POS_TEST_DB"), "Server=127.0.0.1;Database=posreceipt;Uid=pos;Pwd=pos;SslMode=None;CharSet=utf8mb4")
    Friend ReadOnly PdfFolder As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")

    Friend Function OpenConnection() As MySqlConnection
        Dim conn As New MySqlConnection(ConnectionString & ";AllowUserVariables=True")
        conn.Open()
        Return conn
    End Function

    ''' <summary>Runs a seed file of data/ (several statements) on the connection.</summary>
    Friend Sub Seed(conn As MySqlConnection, fileName As String)
        Dim script As New MySqlScript(conn, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", fileName)))
        script.Execute()
    End Sub

    ''' <summary>Empties every table of the test database.</summary>
    Friend Sub ResetDatabase(conn As MySqlConnection)
        Dim tables As New List(Of String)
        Using cmd As New MySqlCommand("SELECT table_name FROM information_schema.tables WHERE table_schema = DATABASE() AND table_type = 'BASE TABLE'", conn)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    tables.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Using cmd As New MySqlCommand(String.Join(" ", tables.Select(Function(t) "TRUNCATE TABLE `" & t & "`;")), conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Friend Function QueryValue(conn As MySqlConnection, sql As String) As Object
        Using cmd As New MySqlCommand(sql, conn)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Asserts that the parts stand in the text in this order.</summary>
    Friend Sub AssertInOrder(text As String, ParamArray parts As String())
        Dim position = 0
        For Each part In parts
            Dim found = text.IndexOf(part, position, StringComparison.Ordinal)
            Assert.True(found >= 0, "'" & part & "' missing after position " & position & " in:" & vbLf & text)
            position = found + part.Length
        Next
    End Sub

    Friend Function RunTool(fileName As String, arguments As String) As String
        Dim info As New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>The files of the last printed PDFs, newest first.</summary>
    Friend Function NewestPdfs(count As Integer) As List(Of String)
        Return Directory.GetFiles(PdfFolder, "*job_*.pdf").OrderByDescending(Function(f) CInt(Regex.Match(f, "job_(\d+)").Groups(1).Value)).Take(count).ToList()
    End Function

    ''' <summary>
    ''' Runs the job and returns the text of each document it printed, in print order, with the
    ''' queue it went to. It waits until CUPS has no job left.
    ''' </summary>
    Friend Function PrintedDocuments(job As Action) As List(Of KeyValuePair(Of String, String))
        Directory.CreateDirectory(PdfFolder)
        Dim before = New HashSet(Of String)(Directory.GetFiles(PdfFolder, "*.pdf"))
        job()
        Dim waited As Integer = 0
        Do While RunTool("lpstat", "-o").Trim() <> "" AndAlso waited < 30000
            Threading.Thread.Sleep(200) : waited += 200
        Loop
        Dim jobNumber = Function(f As String) CInt(Regex.Match(Path.GetFileName(f), "job_(\d+)").Groups(1).Value)
        Dim result As New List(Of KeyValuePair(Of String, String))
        For Each pdf In Directory.GetFiles(PdfFolder, "*.pdf").Where(Function(f) Not before.Contains(f)).OrderBy(jobNumber)
            Dim text = RunTool("pdftotext", "-layout """ & pdf & """ -")
            Dim queue = RunTool("lpstat", "-W completed -o").Split(ControlChars.Lf).
                Where(Function(l) l.StartsWith("ReceiptPrinter-" & jobNumber(pdf) & " ") OrElse l.StartsWith("CopyPrinter-" & jobNumber(pdf) & " ")).
                Select(Function(l) l.Substring(0, l.IndexOf("-"c))).FirstOrDefault()
            result.Add(New KeyValuePair(Of String, String)(queue, text))
        Next
        Return result
    End Function

End Module
