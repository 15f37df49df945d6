' Recalculates stored stock totals in the Matex database and writes them back. After a
' single-instance check and path setup, main runs ShelfCheck. ShelfCheck walks every StockSumTbl
' row and every PartsInfo row, and for each one sums the StockCount of the matching StockInfo
' rows. The outer scan shares cmd1/dr1 and the inner scan shares cmd2/dr2, which the loader subs
' read as the current row. Once both scans finish it closes the database, stores 0 under the
' ShelfCheck registry value and reports completion. LogWrite appends to a numbered log file and
' moves to a new number once the file passes 1 MB.
Option Explicit On

Imports System.Diagnostics
Imports System.IO

Module ShelfCheckl
    Public Const RegKey = "Software\MaterialExplosion"
    Public Const RegRunTime = "RunTime"
    Public Const RegShelfCheck = "ShelfCheck"
    ''' <summary>
    ''' Registry value holding the numeric suffix of the current log file, read and advanced by
    ''' LogWrite.
    ''' </summary>
    Public Const RegLogFileNo = "LogFileNo"
    Public Sub main()
        ' GetProcessesByName includes this process, so UBound is 0 only when it is alone; with two
        ' copies running the array has length 2, UBound is 1, and this copy ends.
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) <> 0 Then
            End
        End If

        ApPath = Application.StartupPath 'アプリケーションパスの取得

        'データベースパスの作成
        DBPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\MaterialExplosion"
        ' DBPath, DBFullPath and DBName are used by ShelfCheck and LogWrite, so they must be set
        ' before ShelfCheck runs.
        DBFullPath = DBPath & "\MatexDatabase.matex"
        DBName = "MatexDatabase"

        ShelfCheck()    'シェルフチェック
    End Sub
    Private Sub ShelfCheck()

        ' In VB.NET the single As applies to every name in the list, so st, K and i are all
        ' Integer.
        Dim st, K, i As Integer
        Dim st2, m As Integer
        Dim msg, sqlx, x1 As String

        msg = "データベース内容をチェックします。この作業には時間がかかる可能性があります。続行しますか？"
        ' Answering No ends the application without opening the database.
        If MsgBox(msg, MsgBoxStyle.YesNo, "Matexデータベースチェック") = MsgBoxResult.No Then
            End
        End If

        'カーソルのビジー表示
        Cursor.Current = Cursors.WaitCursor
        ' Lets the wait cursor appear before the long scans block the UI thread.
        Application.DoEvents()

        'データベースのオープン
        If Not DBFunctionMx.DBOpen(cn1, DBName, DBPath, "4000") Then
            End
        End If

        'データベースのチェック件数を取得
        If Not DBFunctionMx.RecordCountGet(cn1, cmd1, dr1, DBName, "StockSumTbl", "", st, "4001") Then
            End
        End If
        If st > 0 Then
            ' Resets the row counter that RecordGet is given, so the StockSumTbl scan starts again
            ' for this table.
            K = Nothing
            For i = 1 To st
                'データベースの内容を取得

                If Not DBFunctionMx.RecordGet(cn1, cmd1, dr1, DBName, "StockSumTbl", "", K, "4002") Then
                    End
                End If
                'データベースの内容を構造体にセット
                StockSumTblGet(StockSumWk)
                ' Clears the stored total so only the StockInfo lots are summed; lots of 3 and 5
                ' give 8, not the old value plus 8.
                StockSumWk.StockCount = 0
                ' Doubling quotes keeps a code such as O'Ring inside the literal as 'O''Ring'. The
                ' same filter later selects the StockSumTbl rows to update.
                sqlx = "PCode = '" & Replace(StockSumWk.PCode, "'", "''") & "' AND Grade = " & StockSumWk.Grade.ToString
                If Not DBFunctionMx.RecordCountGet(cn1, cmd2, dr2, DBName, "StockInfo", sqlx, st2, "4003") Then
                    End
                End If
                ' With a count of 0, For m = 1 To 0 runs no passes, so the total written back is
                ' 0.
                If st2 >= 0 Then
                    Dim j As Integer
                    j = Nothing
                    For m = 1 To st2
                        'データベースの内容を取得

                        If Not DBFunctionMx.RecordGet(cn1, cmd2, dr2, DBName, "StockInfo", sqlx, j, "4004") Then
                            End
                        End If
                        'データベースの内容を構造体にセット
                        StockInfoSet2(StockInfoWk)
                        ' StockInfoSet2 has just loaded the current dr2 row into StockInfoWk.
                        StockSumWk.StockCount += StockInfoWk.StockCount 'StockCount算出
                    Next
                End If

                x1 = "StockCount = " & StockSumWk.StockCount.ToString
                ' Updates every StockSumTbl row that matches the PCode and Grade filter, through
                ' the outer command and reader objects.
                If Not DBFunctionMx.RecordUpdate(cn1, cmd1, dr1, DBName, "StockSumTbl", sqlx, x1, "", "4005") Then
                    End
                End If


            Next
        End If
        If Not DBFunctionMx.RecordCountGet(cn1, cmd1, dr1, DBName, "PartsInfo", "", st, "4007") Then
            End
        End If
        If st > 0 Then
            K = Nothing
            For i = 1 To st
                'データベースの内容を取得

                If Not DBFunctionMx.RecordGet(cn1, cmd1, dr1, DBName, "PartsInfo", "", K, "4008") Then
                    End
                End If
                'データベースの内容を構造体にセット
                PartsInfoSet(PartsInfoWk)
                PartsInfoWk.PStock = 0
                ' This filter has no Grade term, so PStock is the sum over the part's lots of
                ' every grade.
                sqlx = "PCode = '" & Replace(PartsInfoWk.PCode, "'", "''") & "'"
                If Not DBFunctionMx.RecordCountGet(cn1, cmd2, dr2, DBName, "StockInfo", sqlx, st2, "4009") Then
                    End
                End If
                If st2 >= 0 Then
                    Dim j As Integer
                    j = Nothing
                    For m = 1 To st2
                        'データベースの内容を取得

                        If Not DBFunctionMx.RecordGet(cn1, cmd2, dr2, DBName, "StockInfo", sqlx, j, "4010") Then
                            End
                        End If
                        'データベースの内容を構造体にセット
                        StockInfoSet2(StockInfoWk)
                        PartsInfoWk.PStock += StockInfoWk.StockCount 'PStock算出
                    Next
                End If

                ' PStock is written back with the same PCode-only filter, so every PartsInfo row
                ' with that code gets this total.
                x1 = "PStock = " & PartsInfoWk.PStock.ToString
                If Not DBFunctionMx.RecordUpdate(cn1, cmd1, dr1, DBName, "PartsInfo", sqlx, x1, "", "4011") Then
                    End
                End If


            Next
        End If

        'データベースのクローズ
        If Not DBFunctionMx.DBClose(cn1, "4006") Then
            End
        End If


        ' Runs only after the database has closed successfully, because every earlier failure ends
        ' the program first.
        ShelfCheckSw(0)

        'カーソルを通常に
        Cursor.Current = Cursors.Default
        Application.DoEvents()

        MsgBox("データベース内容チェックが終了しました。", MsgBoxStyle.OkOnly, "Matexデータベースチェック")

    End Sub
    '使用されているか評価
    Public Sub ShelfCheckSw(ByVal Sw As Integer)
        ' Stores the flag as text, for example "0", under the ShelfCheck value of RegKey.
        SetReg(RegKey, RegShelfCheck, Sw.ToString)
    End Sub

    ''' <summary>
    ''' Reads columns 0–2 from the current dr1 row. Only PCode is null-checked. IR, BR, DR and SR
    ''' are reset rather than read, and DR is set to the current time.
    ''' </summary>
    Public Sub StockSumTblGet(ByRef StockSumTblX As StockSumTbl_STR)
        'データ読み込んだレコードを構造体にセット

        'StockSumTbl
        If Not dr1.IsDBNull(0) Then
            StockSumTblX.PCode = dr1.GetString(0)
        Else
            StockSumTblX.PCode = ""
        End If
        StockSumTblX.Grade = dr1.GetInt32(1)
        StockSumTblX.StockCount = dr1.GetInt32(2)
        StockSumTblX.IR = 0
        StockSumTblX.BR = False
        StockSumTblX.DR = Now
        StockSumTblX.SR = ""

    End Sub
    ''' <summary>
    ''' Maps dr1 columns 0–11 by position. Only the string columns PCode, PName, PUnitCode and
    ''' Comment fall back to "" when they are null.
    ''' </summary>
    Public Sub PartsInfoSet(ByRef PartsInfoX As PartsInfo_STR)

        'データ読み込んだレコードを構造体にセット

        If Not dr1.IsDBNull(0) Then
            PartsInfoX.PCode = dr1.GetString(0)
        Else
            PartsInfoX.PCode = ""
        End If
        If Not dr1.IsDBNull(1) Then
            PartsInfoX.PName = dr1.GetString(1)
        Else
            PartsInfoX.PName = ""
        End If
        PartsInfoX.PKind = dr1.GetBoolean(2)
        PartsInfoX.PStock = dr1.GetInt32(3)
        If Not dr1.IsDBNull(4) Then
            PartsInfoX.PUnitCode = dr1.GetString(4)
        Else
            PartsInfoX.PUnitCode = ""
        End If
        PartsInfoX.GradeCount = dr1.GetInt32(5)
        PartsInfoX.ConsumeLimitFlag = dr1.GetBoolean(6)
        PartsInfoX.UppuerLimitFlag = dr1.GetBoolean(7)
        PartsInfoX.LowerLimitFlag = dr1.GetBoolean(8)
        PartsInfoX.UppuerLimitCount = dr1.GetInt32(9)
        PartsInfoX.LowerLimitCount = dr1.GetInt32(10)
        If Not dr1.IsDBNull(11) Then
            PartsInfoX.Comment = dr1.GetString(11)
        Else
            PartsInfoX.Comment = ""
        End If
        PartsInfoX.IR = 0
        PartsInfoX.BR = False
        PartsInfoX.DR = Now
        PartsInfoX.SR = ""
    End Sub

    ''' <summary>
    ''' Reads columns 0–10 from the current dr2 row, so it must be called only after RecordGet on
    ''' cmd2/dr2.
    ''' </summary>
    Public Sub StockInfoSet2(ByRef StockInfoX As StockInfo_STR)
        If Not dr2.IsDBNull(0) Then
            StockInfoX.PCode = dr2.GetString(0)
        Else
            StockInfoX.PCode = ""
        End If
        StockInfoX.Grade = dr2.GetInt32(1)
        StockInfoX.LotNo = dr2.GetInt32(2)
        StockInfoX.LotDate = dr2.GetDateTime(3)
        StockInfoX.StockCount = dr2.GetInt32(4)
        StockInfoX.ConsumeLimitFlag = dr2.GetBoolean(5)
        StockInfoX.ConsumeLimit = dr2.GetDateTime(6)
        StockInfoX.UpperLimitFlag = dr2.GetBoolean(7)
        StockInfoX.LowerLimitFlag = dr2.GetBoolean(8)
        StockInfoX.UppuerLimitCount = dr2.GetInt32(9)
        StockInfoX.LowerLimitCount = dr2.GetInt32(10)
        StockInfoX.IR = 0
        StockInfoX.BR = False
        StockInfoX.DR = Now
        StockInfoX.SR = ""
    End Sub
    ''' <summary>
    ''' Writes one line of the form "time : Kind _ LogMsg" to MatexLogFile&lt;n&gt;.txt in DBPath,
    ''' where n comes from the registry.
    ''' </summary>
    Public Sub LogWrite(ByVal Kind As Integer, ByVal LogMsg As String)
        Dim LogMsg1, LogFileNo As String
        Dim fnum, i As Integer
        Dim FileLen As Long
        LogFileNo = GetReg(RegKey, RegLogFileNo)
        If System.IO.File.Exists(DBPath & "\MatexLogFile" & LogFileNo & ".txt") Then
            FileLen = FileSystem.FileLen(DBPath & "\MatexLogFile" & LogFileNo & ".txt")
            ' Example: with LogFileNo "3" and a 1,100,000-byte file, which is more than 1,048,576,
            ' logging moves to MatexLogFile4.txt and 4 is saved. The registry value has to parse
            ' as an integer for this step.
            If FileLen > 1024 * 1024 Then    'ログファイルの容量が1MByte以上なら別ファイルに変更
                i = Integer.Parse(LogFileNo) + 1
                LogFileNo = i.ToString
                SetReg(RegKey, RegLogFileNo, LogFileNo)
            End If
        End If
        ' FreeFile returns an unused file number. It stays open only until FileClose, so each call
        ' reopens the file in append mode.
        fnum = FileSystem.FreeFile
        FileSystem.FileOpen(fnum, DBPath & "\MatexLogFile" & LogFileNo & ".txt", OpenMode.Append)
        LogMsg1 = Now.ToString & " : " & Kind.ToString & " _ " & LogMsg
        PrintLine(fnum, LogMsg1)
        FileClose(fnum)
    End Sub

End Module
