Option Strict Off
Option Explicit On 

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security
Imports System.Security.AccessControl

''' <summary>
''' Reads and writes named string settings in two stores. The plain names use a profile file under
''' common application data, which every user of the machine shares. The names ending in X use the
''' current user's registry hive.
''' </summary>
Module RegAccess
#Region "API宣言"
    ''' <summary>
    ''' iniファイルに書き込む(文字列)
    ''' </summary>
    ''' <param name="lpAppName">対象のセクション名</param>
    ''' <param name="lpKeyName">対象のキー名</param>
    ''' <param name="lpString">書き込む文字列</param>
    ''' <param name="lpFileName">対象のiniファイル名</param>
    ''' <returns>0以外：成功, 0：失敗</returns>
    Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" _
        (ByVal lpAppName As String, ByVal lpKeyName As String, _
        ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' iniファイルから読み込む(文字列)
    ''' </summary>
    ''' <param name="lpAppName">対象のセクション名</param>
    ''' <param name="lpKeyName">対象のキー名</param>
    ''' <param name="lpDefault">取得失敗時の文字列</param>
    ''' <param name="lpReturnedString">取得した文字列を返すバッファー</param>
    ''' <param name="nSize">バッファーサイズ</param>
    ''' <param name="lpFileName">対象のiniファイル名</param>
    ''' <returns>0以外：成功, 0：失敗</returns>
    Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" _
        (ByVal lpAppName As String, ByVal lpKeyName As String, _
        ByVal lpDefault As String, ByVal lpReturnedString As String, _
        ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End Region
    ''' <summary>
    ''' iniファイルから値を取得する
    ''' </summary>
    ''' <param name="ApName">対象のセクション名</param>
    ''' <param name="KeyName">対象のキー名</param>
    ''' <param name="Defaults">取得失敗時の文字列</param>
    ''' <param name="Filename">対象のiniファイル名</param>
    ''' <returns>キー値</returns>
    Private Function GetIni(ByVal ApName As String, ByVal KeyName As String, ByVal Defaults As String, ByVal Filename As String) As String
        Dim wRtn As String = ""
        Try
            ' GetPrivateProfileStringA writes into this 255-character buffer and ends the value
            ' with a null character, so at most 254 characters come back.
            Dim tmp As String = Space(255)
            GetPrivateProfileString(ApName, KeyName, Defaults, tmp, Len(tmp), Filename)
            ' Everything from the first null character on is unused buffer, so it is cut off.
            wRtn = Left(tmp, InStr(tmp, vbNullChar) - 1)
        Catch oExcept As Exception
        End Try
        Return wRtn
    End Function
    ''' <summary>
    ''' iniファイルに値を保存する
    ''' </summary>
    ''' <param name="ApName">対象のセクション名</param>
    ''' <param name="KeyName">対象のキー名</param>
    ''' <param name="Param">書き込む文字列</param>
    ''' <param name="Filename">対象のiniファイル名</param>
    ''' <param name="Rslt">True：成功, False：失敗</param>
    Private Sub PutIni(ByVal ApName As String, ByVal KeyName As String, ByVal Param As String, ByVal Filename As String, ByRef Rslt As Boolean)
        ' Rslt turns False when the call throws or returns 0.
        Rslt = True
        Try
            If WritePrivateProfileString(ApName, KeyName, Param, Filename) = 0 Then Rslt = False
        Catch oExcept As Exception
            Rslt = False
        End Try
    End Sub
    ''' <summary>
    ''' 設定ファイル(iniファイル)から文字列を読み込む
    ''' </summary>
    ''' <param name="key">キー名</param>
    ''' <param name="nm">項目名</param>
    ''' <returns>項目値</returns>
    Public Function GetReg(ByRef key As String, ByRef nm As String) As String
        Dim S As String = ""
		' The key may hold backslashes, which puts the file in a subfolder. For example, key
		' "Software\MaterialExplosion" gives Software\MaterialExplosion.sreg under common
		' application data. All values are kept in section REG.
		Dim sFile = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\" + key + ".sreg"
		' A missing file gives an empty string, the same as a missing or empty value.
		If File.Exists(sFile) = False Then
		Else
			S = GetIni("REG", nm, "", sFile)
		End If
        Return S
    End Function
	''' <summary>
	''' レジストリから文字列を読み込む
	''' </summary>
	''' <param name="key">キー名</param>
	''' <param name="nm">項目名</param>
	''' <returns>項目値</returns>
	Public Function GetRegX(ByRef key As String, ByRef nm As String) As String
		Dim regKey As RegistryKey
		' Opened read-only; Nothing means the key does not exist.
		regKey = Registry.CurrentUser.OpenSubKey(key, False)
		' もしregKeyにNothingがあったらレジストリのオープンに失敗したと判断
		GetRegX = ""
		If regKey Is Nothing Then
			Return GetRegX
		End If
		Dim oValue = CStr(regKey.GetValue(nm))
		' In VB, comparing a string with Nothing by = is also true for an empty string, so a
		' missing value and an empty one both return "".
		If oValue = Nothing Then
		Else
			GetRegX = oValue
		End If
		' レジストリを閉じる
		regKey.Close()

	End Function

	''' <summary>
    ''' 設定ファイル(iniファイル)に文字列を書き込む
    ''' </summary>
    ''' <param name="key">キー名</param>
    ''' <param name="nm">項目名</param>
    ''' <param name="data">項目値</param>
    ''' <returns>True：成功, False：失敗</returns>
	Public Function SetReg(ByRef key As String, ByRef nm As String, ByRef data As String) As Boolean
		Dim rslt As Boolean
		Dim sFile = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\" + key + ".sreg"
		' The folder and file are created first so that the access rule is set before the first
		' write.
		If File.Exists(sFile) = False Then
			If Directory.Exists(Directory.GetParent(sFile).ToString) = False Then
				Directory.CreateDirectory(Directory.GetParent(sFile).ToString)
			End If
			Using fs As System.IO.FileStream = System.IO.File.Create( _
				sFile)
				' Grants Everyone full control on the new file while the Using block still holds
				' it open. This lets values written by one Windows user be rewritten by another.
				AccessRightChange(sFile)
			End Using
			Application.DoEvents()
		End If
		PutIni("REG", nm, data, sFile, rslt)
		SetReg = rslt
	End Function

	Public Sub AccessRightChange(ByVal Path As String)
		Dim fi As New System.IO.FileInfo(Path)

		Try
			'FileSecurity オブジェクトの取得
			Dim fSec As System.Security.AccessControl.FileSecurity = fi.GetAccessControl()

			'アクセスルールの追加
			Dim rule As New System.Security.AccessControl.FileSystemAccessRule( _
														  "Everyone", _
														  System.Security.AccessControl.FileSystemRights.FullControl, _
														  System.Security.AccessControl.AccessControlType.Allow)

			'ルールの追加
			fSec.AddAccessRule(rule)

			'FileInfoオブジェクトにアクセス制御設定を適用する
			fi.SetAccessControl(fSec)

		Catch ex As Exception
			' Errors are only shown, not rethrown, so SetReg still goes on to write.
			MessageBox.Show(ex.Message)
		End Try
		fi = Nothing
	End Sub


	''' <summary>
    ''' レジストリに文字列を書き込む
    ''' </summary>
    ''' <param name="key">キー名</param>
    ''' <param name="nm">項目名</param>
    ''' <param name="data">項目値</param>
    ''' <returns>True：成功, False：失敗</returns>
    Public Function SetRegX(ByRef key As String, ByRef nm As String, ByRef data As String) As Boolean
        Dim regKey As RegistryKey
        ' Opens the key if it exists or creates it. Failures surface as exceptions, so True is the
        ' only value returned.
        regKey = Registry.CurrentUser.CreateSubKey(key)
        ' レジストリに書き込む
        regKey.SetValue(nm, data)
        SetRegX = True
        ' レジストリを閉じる
        regKey.Close()
    End Function
    ''' <summary>
    ''' 設定ファイル(iniファイル)から削除する
    ''' </summary>
    ''' <param name="key">キー名</param>
    ''' <param name="nm">項目名</param>
    ''' <returns>True：成功, False：失敗</returns>
    Public Function DeleteReg(ByRef key As String, ByRef nm As String) As Boolean
        DeleteReg = True
        ' An empty or missing value needs no write, which also avoids creating the file.
        If GetReg(key, nm) = "" Then Exit Function

        ' The entry is overwritten with an empty string rather than removed; GetReg reads that the
        ' same as an absent entry.
        DeleteReg = SetReg(key, nm, "")
    End Function
    ''' <summary>
    ''' レジストリを削除する
    ''' </summary>
    ''' <param name="key">キー名</param>
    ''' <param name="nm">項目名</param>
    ''' <returns>True：成功, False：失敗</returns>
    Public Function DeleteRegX(ByRef key As String, ByRef nm As String) As Boolean
        Dim regKey As RegistryKey
        regKey = Registry.CurrentUser.OpenSubKey(key, True)
        ' Nothing means the key does not exist, so there is no value to delete.
        If regKey Is Nothing Then Return True
        ' The False arguments make each removal do nothing when nm is absent. DeleteSubKey also
        ' removes a subkey named nm if it has no subkeys of its own.
        regKey.DeleteValue(nm, False)
        regKey.DeleteSubKey(nm, False)
        DeleteRegX = True
        ' レジストリを閉じる
        regKey.Close()
    End Function

End Module
