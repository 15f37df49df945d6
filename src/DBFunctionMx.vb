''' <summary>
''' データベース操作 (SQLite). Each function returns True on success. On a failure it writes the
''' error number and the reason to the log, shows the same line in a message box and returns False.
''' </summary>
Module DBFunctionMx
    Public cn1 As SqliteConnection
    Public cmd1, cmd2 As SqliteCommand
    Public dr1, dr2 As SqliteDataReader

    ''' <summary>
    ''' データベースのオープン: opens the file that main names in DBFullPath. A missing file is a
    ''' failure, not a new empty database.
    ''' </summary>
    Public Function DBOpen(ByRef cn As SqliteConnection, ByVal name As String, ByVal path As String, ByVal errNo As String) As Boolean
        Try
            cn = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = DBFullPath, .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}.ToString)
            cn.Open()
            Return True
        Catch ex As Exception
            Return DBError(errNo, ex)
        End Try
    End Function

    ''' <summary>
    ''' Sets count to the number of rows of table that match condition ("" for all rows).
    ''' </summary>
    Public Function RecordCountGet(ByRef cn As SqliteConnection, ByRef cmd As SqliteCommand, ByRef dr As SqliteDataReader, ByVal name As String, ByVal table As String, ByVal condition As String, ByRef count As Integer, ByVal errNo As String) As Boolean
        Try
            cmd = CommandMake(cn, "SELECT COUNT(*) FROM " & table, condition)
            count = CInt(cmd.ExecuteScalar())
            Return True
        Catch ex As Exception
            Return DBError(errNo, ex)
        End Try
    End Function

    ''' <summary>
    ''' Leaves the next row of table that matches condition current in dr and moves position on.
    ''' Position 0 starts a new walk, closing the one that dr held.
    ''' </summary>
    Public Function RecordGet(ByRef cn As SqliteConnection, ByRef cmd As SqliteCommand, ByRef dr As SqliteDataReader, ByVal name As String, ByVal table As String, ByVal condition As String, ByRef position As Integer, ByVal errNo As String) As Boolean
        Try
            If position = 0 Then
                If dr IsNot Nothing Then dr.Close()
                cmd = CommandMake(cn, "SELECT * FROM " & table, condition)
                dr = cmd.ExecuteReader()
            End If
            If Not dr.Read() Then
                Throw New InvalidOperationException(table & ": no record " & (position + 1).ToString)
            End If
            position += 1
            Return True
        Catch ex As Exception
            Return DBError(errNo, ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs UPDATE table SET assignments for the rows that match condition and addCondition ("" for
    ''' none). It runs in a command of its own, so the walk in cmd and dr goes on where it was.
    ''' </summary>
    Public Function RecordUpdate(ByRef cn As SqliteConnection, ByRef cmd As SqliteCommand, ByRef dr As SqliteDataReader, ByVal name As String, ByVal table As String, ByVal condition As String, ByVal assignments As String, ByVal addCondition As String, ByVal errNo As String) As Boolean
        Try
            Using upd = CommandMake(cn, "UPDATE " & table & " SET " & assignments, condition, addCondition)
                upd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            Return DBError(errNo, ex)
        End Try
    End Function

    ''' <summary>
    ''' データベースのクローズ
    ''' </summary>
    Public Function DBClose(ByRef cn As SqliteConnection, ByVal errNo As String) As Boolean
        Try
            cn.Close()
            Return True
        Catch ex As Exception
            Return DBError(errNo, ex)
        End Try
    End Function

    ''' <summary>
    ''' A command for sql followed by a WHERE clause that joins the conditions that are not "".
    ''' </summary>
    Private Function CommandMake(ByVal cn As SqliteConnection, ByVal sql As String, ByVal ParamArray conditions As String()) As SqliteCommand
        Dim where As String = String.Join(" AND ", Array.FindAll(conditions, Function(c) c <> ""))
        CommandMake = cn.CreateCommand()
        CommandMake.CommandText = sql & If(where = "", "", " WHERE " & where)
    End Function

    Private Function DBError(ByVal errNo As String, ByVal ex As Exception) As Boolean
        LogWrite(CInt(errNo), ex.Message)
        MsgBox(errNo & " _ " & ex.Message, MsgBoxStyle.Critical, Title)
        Return False
    End Function
End Module
