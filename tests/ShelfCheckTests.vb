Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Threading

''' <summary>
''' Each test starts from a database made from the schema at the program's own path, holding items
''' A'1 (lots in grades 1 and 2), B2 (one lot) and C3 (no lots), with every stored total at 99,
''' and from a settings profile with ShelfCheck=1 and LogFileNo=3.
''' Dialogs are answered with xdotool, so the tests need a display (xvfb-run). The profile that
''' the program changes is read as a file: libodbcinst may still hold its earlier values here.
''' </summary>
Public Class ShelfCheckTests
    ' The program's captions as patterns: X's WM_NAME, which xdotool searches, keeps only the ASCII
    ' part of "Matexデータベースチェック" intact.
    Const Caption = "^Matex"
    Const ErrorCaption = "^" & Title & "$"
    Shared ReadOnly Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\MaterialExplosion"
    Shared ReadOnly ProfileFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Software\MaterialExplosion.sreg"

    Public Sub New()
        DBPath = Folder
        DBFullPath = Folder & "\MatexDatabase.matex"
        DBName = "MatexDatabase"
        File.Delete(DBFullPath)
        File.Delete(Folder & "\MatexLogFile3.txt")
        File.Delete(Folder & "\MatexLogFile4.txt")
        ' An existing profile file also keeps SetReg from showing its file access message.
        File.WriteAllText(ProfileFile, "[REG]" & vbLf & "ShelfCheck=1" & vbLf & "LogFileNo=3" & vbLf)
        Sql(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MatexDatabase.sql")))
        For Each code In {"A'1", "B2", "C3"}
            Sql("INSERT INTO PartsInfo VALUES (@p0, 'name', 0, 99, 'pc', 2, 0, 0, 0, 0, 0, '')", code)
        Next
        For Each row In {"A'1|1", "A'1|2", "B2|1", "C3|1"}
            Sql("INSERT INTO StockSumTbl VALUES (@p0, @p1, 99)", row.Split("|"c))
        Next
        For Each row In {"A'1|1|1|5", "A'1|1|2|3", "A'1|2|1|2", "B2|1|1|7"}
            Sql("INSERT INTO StockInfo VALUES (@p0, @p1, @p2, '2026-01-01 00:00:00', @p3, 0, '2026-12-31 00:00:00', 0, 0, 0, 0)", row.Split("|"c))
        Next
    End Sub

    <Fact>
    Public Sub YesRecomputesEveryTotalAndEndsAfterTheCompletionMessage()
        RunProgram(Caption, "Return", Caption, "Return")
        Assert.Equal("A'1:1=8 A'1:2=2 B2:1=7 C3:1=0", Sql("SELECT PCode || ':' || Grade || '=' || StockCount FROM StockSumTbl"))
        Assert.Equal("A'1=10 B2=7 C3=0", Sql("SELECT PCode || '=' || PStock FROM PartsInfo"))
        Assert.Contains("ShelfCheck=0", File.ReadAllText(ProfileFile))
    End Sub

    <Fact>
    Public Sub NoEndsTheProgramAndLeavesTheDatabaseUnchanged()
        RunProgram(Caption, "Tab Return")
        Assert.Equal("99 99 99 99 99 99 99", Sql("SELECT StockCount FROM StockSumTbl UNION ALL SELECT PStock FROM PartsInfo"))
    End Sub

    <Fact>
    Public Sub MissingDatabaseShowsAndLogsError4000InTheNextLogFileAndEnds()
        File.Delete(DBFullPath)
        File.WriteAllText(Folder & "\MatexLogFile3.txt", New String("x"c, 1024 * 1024 + 1))
        RunProgram(Caption, "Return", ErrorCaption, "Return")
        Assert.Contains(" : 4000 _ SQLite Error 14", Assert.Single(File.ReadAllLines(Folder & "\MatexLogFile4.txt")))
        Assert.Contains("ShelfCheck=1" & vbLf & "LogFileNo=4", File.ReadAllText(ProfileFile))
    End Sub

    <Fact>
    Public Sub CountsAllRowsOrThoseThatMatchTheCondition()
        Dim n As Integer
        Assert.True(DBFunctionMx.DBOpen(cn1, DBName, DBPath, "4000"))
        Assert.True(DBFunctionMx.RecordCountGet(cn1, cmd2, dr2, DBName, "StockInfo", "", n, "4003"))
        Assert.Equal(4, n)
        Assert.True(DBFunctionMx.RecordCountGet(cn1, cmd2, dr2, DBName, "StockInfo", "PCode = 'A''1' AND Grade = 1", n, "4003"))
        Assert.Equal(2, n)
        Assert.True(DBFunctionMx.DBClose(cn1, "4006"))
    End Sub

    <Fact>
    Public Sub WalkGoesOnWhereItWasAfterAnUpdateInItsMiddle()
        Dim k As Integer
        Dim seen As String = ""
        Assert.True(DBFunctionMx.DBOpen(cn1, DBName, DBPath, "4000"))
        For i = 1 To 4
            Assert.True(DBFunctionMx.RecordGet(cn1, cmd1, dr1, DBName, "StockSumTbl", "", k, "4002"))
            StockSumTblGet(StockSumWk)
            seen &= StockSumWk.PCode & ":" & StockSumWk.Grade & "=" & StockSumWk.StockCount & " "
            If i = 1 Then Assert.True(DBFunctionMx.RecordUpdate(cn1, cmd1, dr1, DBName, "StockSumTbl", "Grade = 1", "StockCount = 5", "PCode = 'B2'", "4005"))
        Next
        Assert.Equal(4, k)
        Assert.Equal("A'1:1=99 A'1:2=99 B2:1=5 C3:1=99 ", seen)
        Assert.True(DBFunctionMx.DBClose(cn1, "4006"))
    End Sub

    <Fact>
    Public Sub FailingStatementReturnsFalseAfterShowingAndLoggingItsNumber()
        Dim n As Integer
        Dim result As Boolean = True
        Assert.True(DBFunctionMx.DBOpen(cn1, DBName, DBPath, "4000"))
        Dim call1 As New Thread(Sub() result = DBFunctionMx.RecordCountGet(cn1, cmd1, dr1, DBName, "NoSuchTable", "", n, "4001")) With {.IsBackground = True}
        call1.Start()
        Answer(ErrorCaption, "Return", New List(Of String))
        Assert.True(call1.Join(10000))
        Assert.False(result)
        Assert.EndsWith(" : 4001 _ SQLite Error 1: 'no such table: NoSuchTable'.", Assert.Single(File.ReadAllLines(Folder & "\MatexLogFile3.txt")))
        Assert.True(DBFunctionMx.DBClose(cn1, "4006"))
    End Sub

    <Fact>
    Public Sub ProfileValueIsReadBackAndDeleteLeavesItEmpty()
        Assert.True(SetReg(ShelfCheckl.RegKey, ShelfCheckl.RegRunTime, "25"))
        Assert.Equal("25", GetReg(ShelfCheckl.RegKey, ShelfCheckl.RegRunTime))
        Assert.True(DeleteReg(ShelfCheckl.RegKey, ShelfCheckl.RegRunTime))
        Assert.Equal("", GetReg(ShelfCheckl.RegKey, ShelfCheckl.RegRunTime))
        ' A registry key that does not exist holds no value to delete.
        Assert.True(DeleteRegX("Software\NoSuchKey", ShelfCheckl.RegRunTime))
    End Sub

    ''' <summary>
    ''' Runs sql on the test database with values as parameters @p0, @p1 and so on, and returns the
    ''' first column of the rows it gives, joined by spaces.
    ''' </summary>
    Private Shared Function Sql(text As String, ParamArray values As Object()) As String
        Dim rows As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & DBFullPath & ";Pooling=False"), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = text
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    rows.Add(dr.GetValue(0).ToString)
                End While
            End Using
        End Using
        Return String.Join(" ", rows)
    End Function

    ''' <summary>
    ''' Runs ShelfCheck.exe as its own process, answers the dialogs given as pairs of title pattern
    ''' and xdotool keys in that order, and fails unless the program then ends within 30 s.
    ''' </summary>
    Private Shared Sub RunProgram(ParamArray dialogs As String())
        Using p = Process.Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ShelfCheck.exe") & """")
            Try
                Dim answered As New List(Of String)
                For i = 0 To dialogs.Length - 1 Step 2
                    Answer(dialogs(i), dialogs(i + 1), answered)
                Next
                Assert.True(p.WaitForExit(30000), "ShelfCheck did not end")
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Waits for a shown window whose title matches the pattern title and that is not yet in
    ''' answered, then sends it keys until it has gone, failing after 30 s.
    ''' </summary>
    Private Shared Sub Answer(title As String, keys As String, answered As List(Of String))
        Dim limit = Now.AddSeconds(30)
        Dim search = "search --onlyvisible --name """ & title & """"
        Dim id As String
        Do
            Assert.True(Now < limit, "No dialog " & title)
            id = Array.Find(XDo(search), Function(w) Not answered.Contains(w))
            Thread.Sleep(300)
        Loop While id Is Nothing
        answered.Add(id)
        While Array.IndexOf(XDo(search), id) >= 0
            Assert.True(Now < limit, "Dialog not answered: " & title)
            XDo("key " & keys)
            Thread.Sleep(500)
        End While
    End Sub

    Private Shared Function XDo(args As String) As String()
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function
End Class
