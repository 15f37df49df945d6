''' <summary>
''' Keeps the program's working state as module fields, which Visual Basic makes shared and
''' process-wide, so every part of the program reads and writes the same copies: item master
''' records, composition records, stock lots and summaries, display buffers, multi-structure and
''' allocation tables, plus constants for the title, file extension and registry names. Most record
''' kinds are Structures, so assigning an array element to a working field such as PartsInfoWk or
''' StockInfoWk copies every field, and edits reach the array only when written back. The dynamic
''' arrays start as Nothing and sit beside separate Integer count fields that their declarations do
''' not tie to the array bounds. The module also binds the kernel32 Sleep function under the name
''' Sleep1.
''' </summary>
Module MatexData
    'Title
    Public Const Title As String = "Material Explosion"
    'Extension
    Public Const Ext As String = "matex"
	''' <summary>
	''' This module-level DBStatus is separate storage from ControlTbl.DBStatus; setting one leaves
	''' the other unchanged, so code that tests database state must read the same one it wrote.
	''' </summary>
	Public DBStatus As Boolean
    Public ApPath As String
    '整数型のMAX値
    Public Const IMax As Integer = 2147483647
    '長整数型のMAX値
    Public Const LMax As Long = 9223372036854775807
    ''' <summary>
    ''' DBPath, DBFullPath and DBName are three independent strings with no property linking them,
    ''' so changing DBPath or DBName does not update DBFullPath; each must be assigned on its own.
    ''' </summary>
    Public DBPath As String
    Public DBFullPath As String
    Public DBName As String
    ''' <summary>
    ''' A value type, so ControlTbl holds its one instance inline, and copying ControlTbl into a
    ''' local gives an independent record. Changes to that copy do not reach ControlTbl until it is
    ''' assigned back. Until assigned, the Booleans are False, the Integers 0, the Strings Nothing
    ''' and the Date is Date.MinValue.
    ''' </summary>
    Public Structure Control_STR                                               'DB構築フラグの範囲
        Public FirstAccessDate As Date                                              '初回起動日付
        Public RegFlag As Boolean                                               '登録フラグ
        Public UName As String                                                  '登録ユーザ名
        Public PWD As String                                                    '登録パスワード
        Public ExpireFlag As Boolean                                            'Expireフラグ
        Public DBStatus As Boolean                                              'データベース有無
        Public PCodeLength As Integer                                           '品目コードの最大文字数
        Public PNameLength As Integer                                           '品目名の最大文字数
        Public PCostLength As Integer                                           '品目コストの最大文字数
        Public Grade As Integer                                                 'グレードの最大文字数
        Public ConsumeLimit As Integer                                          '消費期限の最大文字数
        ''' <summary>
        ''' The name UppuerLimitCount is used in this structure, PartsInfo_STR and StockInfo_STR,
        ''' while StockSumDisp_STR and MultiDisp_STR use UpperLimitCount; code that matches fields
        ''' by name has to use each spelling exactly as declared.
        ''' </summary>
        Public UppuerLimitCount As Integer                                         '上限在庫の最大文字数
        Public LowerLimitCount As Integer                                          '下限在庫の最大文字数
        Public MAXPrintLine As Integer                                          '最大印刷可能行数
        Public IR As Integer
        Public BR As Boolean
        Public DR As Date
        Public SR As String
    End Structure
    ''' <summary>
    ''' The single global instance of Control_STR. Member writes such as ControlTbl.RegFlag = True
    ''' change the field in place, because the structure is reached through the module field and not
    ''' through a copy.
    ''' </summary>
    Public ControlTbl As Control_STR
    ''' <summary>
    ''' PartsInfo, PartsInfoAdd, PartsInfoOut, PartsInfoTmp and PartsExp all use PartsInfo_STR, so a
    ''' record moves between them by plain assignment, and each assignment copies the whole
    ''' structure.
    ''' </summary>
    Public PartsInfo() As PartsInfo_STR                                        '品目情報ファイル
    Public PartsInfoAdd() As PartsInfo_STR                                     '品目情報追加情報一時退避用ファイル
    ''' <summary>
    ''' Nothing in this declaration ties PartsInfoCnt to the upper bound of PartsInfo; a ReDim of
    ''' the array leaves the count as it was, so both have to be kept in step by the code that
    ''' resizes or fills the array.
    ''' </summary>
    Public PartsInfoCnt As Integer
    ''' <summary>
    ''' One working record: each new assignment overwrites the previous contents, so a value still
    ''' needed must be copied out before PartsInfoWk is reused.
    ''' </summary>
    Public PartsInfoWk As PartsInfo_STR                                        '作業用
    Public PartsInfoOut() As PartsInfo_STR                                     '品目情報出力用
    Public PartsInfoOutCnt As Integer
    Public PartsInfoTmp() As PartsInfo_STR                                     '品目情報一時退避用ファイル
    Public PartsInfoTmpCnt As Integer
    Public PartsExp() As PartsInfo_STR                                         '一時展開用ファイル
    Public PartsExpCnt As Integer
    Public PartsInfoWkSubs As PartsInfo_STR                                    '品目情報一時退避用
    Public AddData() As AddData_Str                                            '追加情報
    Public Structure AddData_Str
        Public Lno As Integer
        Public LString As String
    End Structure
#Region "品目情報"
    ''' <summary>
    ''' Worked example of value semantics: after PartsInfoWk = PartsInfo(3), setting
    ''' PartsInfoWk.PStock = 10 leaves PartsInfo(3).PStock at its old value until PartsInfo(3) =
    ''' PartsInfoWk is executed. A new element has PKind False, all counts 0 and all strings
    ''' Nothing.
    ''' </summary>
    Public Structure PartsInfo_STR
        Public PCode As String                                                   '品目コード
        Public PName As String                                                   '品目名
        Public PKind As Boolean                                                  '品目区分　True(1)：資材 False(0)：品目
        Public PStock As Integer                                                 '当月在庫(予定)数
        Public PUnitCode As String                                               '単位コード
        Public GradeCount As Integer                                             'グレード数
        Public ConsumeLimitFlag As Boolean                                       '消費期限フラグ
        Public UppuerLimitFlag As Boolean                                        '上限在庫数フラグ
        Public LowerLimitFlag As Boolean                                         '下限在庫数フラグ
        Public UppuerLimitCount As Integer                                        '上限在庫数
        Public LowerLimitCount As Integer                                        '下限在庫数
        Public Comment As String                                                 'コメント
        Public IR As Integer
        Public BR As Boolean
        Public DR As Date
        Public SR As String
    End Structure
#End Region
#Region "データベース用"
    Public DBPartsInfo As DBPartsInfo_STR
    ''' <summary>
    ''' Has the same fields as PartsInfo_STR except UppuerLimitCount and LowerLimitCount, and is a
    ''' distinct type. A record therefore has to be copied between the two field by field, and the
    ''' two limit counts have no slot here.
    ''' </summary>
    Public Structure DBPartsInfo_STR
        Public PCode As String                                                   '品目コード
        Public PName As String                                                   '品目名
		Public PKind As Boolean                                                  '品目区分　True(1)：資材 False(0)：品目
        Public PStock As Integer                                                 '当月在庫(予定)数
        Public PUnitCode As String                                               '単位コード
        Public GradeCount As Integer                                             'グレード数
        Public ConsumeLimitFlag As Boolean                                       '消費期限フラグ
        Public UppuerLimitFlag As Boolean                                        '上限在庫数フラグ
        Public LowerLimitFlag As Boolean                                         '下限在庫数フラグ
        Public Comment As String                                                 'コメント
        Public IR As Integer
        Public BR As Boolean
        Public DR As Date
        Public SR As String
	End Structure
#End Region
#Region "組成情報ファイル"
    ''' <summary>
    ''' StructInfo, StructExp and FirstSt share StructInfo_STR, so composition records copy between
    ''' them by plain assignment, each with its own separate count field.
    ''' </summary>
    Public StructInfo() As StructInfo_STR                                      '組成情報ファイル
    Public StructInfoCnt As Integer
    Public StructInfoWk As StructInfo_STR                                      '組成情報ファイル作業用
    Public StructExp() As StructInfo_STR                                       '組成情報一時展開用ファイル
    Public StructExpCnt As Integer
    ''' <summary>
    ''' Holds a single LCode per record, so a UCode with several components needs one record per
    ''' UCode and LCode pair, each carrying its own RCount.
    ''' </summary>
    Public Structure StructInfo_STR
        Public UCode As String                                                   '組成
        Public LCode As String                                                   '構成品目コード
        Public RCount As Integer                                                 '構成品目数
		Public RecNo As Integer 'レコード数
        Public IR As Integer
        Public BR As Boolean
        Public DR As Date
        Public SR As String
    End Structure
    ''' <summary>
    ''' Same field types in the same order as StructInfo_STR. The names differ only in letter case
    ''' (Lcode, Rcount), which Visual Basic ignores, but as a distinct type it still cannot be
    ''' assigned to or from StructInfo_STR without copying each field.
    ''' </summary>
    Public Structure RealStruct_STR
        Public UCode As String
        Public Lcode As String
        Public Rcount As Integer
        Public RecNo As Integer
        Public IR As Integer
        Public BR As Boolean
        Public DR As Date
        Public SR As String
    End Structure
#End Region
    Public DBDefRtn As Boolean
    Public HelpPath As String                                                    '開発用
    ''' <summary>
    ''' Traced through RegAccess: passed to GetRegX or SetRegX, this path is opened under
    ''' HKEY_CURRENT_USER. Passed to GetReg or SetReg, it becomes part of a file path under
    ''' CommonApplicationData, ending in Software\MaterialExplosion.sreg. SetReg creates the
    ''' Software folder when it does not exist.
    ''' </summary>
    Public Const RegKey As String = "Software\MaterialExplosion"
    Public Const RegRunTime As String = "RunTime"                                '旧バージョンで
    Public Const RegShelfCheck As String = "ShelfCheck"                                 '旧バージョンで
    Public Const RegLogFileNo As String = "LogFileNo"
    Public RunTime As Integer
    Public Touroku As Boolean
    Public PartPickUp_or_Disp As Integer
    Public SearchFlag As Boolean                                                '検索サブルーチンコール判定
    Public SearchRNo As Integer                                                '検索データNo
    Public PrintData As String                                                  'ナビゲーション印刷日付
    Public sFile As String
    Public FileName As String                                                   'ファイル名
    Public FnoCSV As Integer                                                    'CSVファイル 
    Public SubsAddFlag As Boolean
    Public StructPickFlag As Boolean
    Public ErrList As String
	Public CheckDone As Boolean
    ''' <summary>
    ''' FCode, TCode and Cnt are three separate arrays and not one array of structures, so a ReDim
    ''' Preserve on one does not resize the others. Entries at the same index only stay together if
    ''' all three are resized and filled alike.
    ''' </summary>
    Public FCode() As String                                                  '親品目
    Public TCode() As String                                                  '子品目
    Public Cnt() As Integer                                                   '子品目数
    Public NetworkCnt As Integer                                               '子品目数
    Public FLoopRoute() As String
    Public TLoopRoute() As String
    Public LCnt As Long
    Public DataReady As Boolean
    'ノード品目No.対応表
    Public NodeSerNo() As NodeSerNo_STR                                           '内部コードー品目コード対応ファイル
    Public NodeSerNoCnt As Integer
    Public NStruct() As NStruct_STR
    Public NStructCnt As Integer
    Public MaxSerNo As Integer
    ''' <summary>
    ''' NodeSerNo is a plain array and not a keyed collection, so finding the NNo for a PCode, or
    ''' the PCode for an NNo, means scanning up to NodeSerNoCnt entries.
    ''' </summary>
    Public Structure NodeSerNo_STR
        Public NNo As Integer
        Public PCode As String
    End Structure
    Public KH() As String
    Public KHCnt As Integer
    Public Kr(,) As Integer
    Public Krl(,) As Integer
    Public Ks() As Integer
    Public Kle As Integer
    ''' <summary>
    ''' INo and JNo are Long while NodeSerNo_STR.NNo is Integer. Storing an NNo here widens without
    ''' loss, but converting back to Integer fails for any value above 2147483647, the value of
    ''' IMax.
    ''' </summary>
    Public Structure NStruct_STR
        Public INo As Long
        Public JNo As Long
    End Structure
	'計算された子品目情報
	Public FcodeW() As String                                                     '上位品目コード
	Public TcodeW() As String                                                     '下位品目コード
	Public MakeKosu As Integer
	Public Kss() As Long

	'仮 必要資材数量
	Public AtNo As Long() 'イベントナンバー作成用
    Public SwL As Integer
    Public SwG As Integer
    Public UGrade As Integer
    Public PlimitFlag As Boolean
    Public Plimit As Date
    Public PMethod As Boolean
    Public PGrade As Integer
    Public MakeDate As Date
    Public PPCode As String                                                 '商品コードID
    Public PPName As String                                                 '商品名ID
    Public PPUnitCode As String
    Public PPComment As String
    '引き落とし情報-1次引当ワークファイル 完成後用
    Public FirstSt() As StructInfo_STR
    Public FirstStCnt As Integer
    Public FirstMakeFlag As Integer()
    Public FirstStock() As FirstStock_STR
    Public Structure FirstStock_STR
        Public UseCnt As Integer
        Public LackCnt As Integer
    End Structure
    Public StockChoose As Boolean
    Public StockInfoCnt As Integer
	''' <summary>
	''' StockInfo and StockUse share StockInfo_STR, and StockInfoWk and StockInfoWk2 are two
	''' independent working copies. Filling one from the other copies every field, including the lot
	''' and limit data.
	''' </summary>
	Public StockInfo() As StockInfo_STR '在庫ファイル
	Public StockInfoWk As StockInfo_STR '在庫ファイル作業用
	Public StockInfoWk2 As StockInfo_STR '在庫ファイル作業用

	Public StockUse() As StockInfo_STR '引き落とし在庫ファイル
    ''' <summary>
    ''' A separate Integer array beside StockUse; a ReDim of StockUse does not resize StockUseNest.
    ''' </summary>
    Public StockUseNest() As Integer
    Public StockUseCnt As Integer
    Public StockZeroDisp() As StockZeroDisp_STR
    Public StockZeroDispWk As StockZeroDisp_STR
    Public StockZeroDispCnt As Integer
    Public StockTotal() As StockTotal_STR
    Public StockTotalCnt As Integer
    Public StockEditWk() As StockEditWk_STR                                     '間接在庫製造用作業領域（在庫数０の時用）
    Public StockSumTbl() As StockSumTbl_STR                                    '在庫サマリテーブル
    Public StockSumTblCnt As Integer
    Public StockSumWk As StockSumTbl_STR                                    '在庫サマリテーブル作業領域
    Public StockSumDisp() As StockSumDisp_STR                                    '在庫サマリテーブル　表示領域
    ''' <summary>
    ''' StockSumDisp and StockSumDisp2 are two buffers of the same type with separate counts,
    ''' StockSumDispCnt and StockSumDispCnt2.
    ''' </summary>
    Public StockSumDisp2() As StockSumDisp_STR                                    '在庫サマリテーブル　表示領域
    Public StockSumDispCnt As Integer
    Public StockSumDispCnt2 As Integer
    Public StockSumDispWk As StockSumDisp_STR                                    '在庫サマリテーブル作業領域
#Region "在庫情報関連"
    Public StockDispCon As StockDispCon_STR                                       '表示条件情報
    ''' <summary>
    ''' Each of the four dates (InFromDate, InToDate, LFromDate, LToDate) has its own Boolean. A
    ''' freshly declared value has all four flags False, all four dates Date.MinValue, Grade and
    ''' StockMinMax 0, and PCode Nothing.
    ''' </summary>
    Public Structure StockDispCon_STR
        Public BS As Integer
        Public PCode As String
        Public PCodeKind As Boolean
        Public Grade As Integer
        Public InFromFlag As Boolean
        Public InFromDate As Date
        Public InToFlag As Boolean
        Public InToDate As Date
        Public LFromFlag As Boolean
        Public LFromDate As Date
        Public LToFlag As Boolean
        Public LToDate As Date
        Public StockMinMax As Integer
    End Structure
    Public StockZeroLim As Integer                                              '在庫制限数量（未使用）
    Public StockZeroTotal As Boolean                                            '在庫数がゼロの品目の表示ON/OFF
    Public Structure StockEditWk_STR                                            '間接在庫製造用作業領域（在庫数０の時用）
        Public PName As String                                                   '品目名
		Public PUnitCode As String                                               '単位コード
	End Structure
	Public StockCsvwk As StockCsv_STR
	''' <summary>
	''' Its four fields match StockInfo_STR fields in name and type (PCode, Grade, LotDate,
	''' StockCount). Because it is a distinct type, filling it from a StockInfo_STR means copying
	''' those four fields one by one.
	''' </summary>
	Public Structure StockCsv_STR
		Public PCode As String
		Public Grade As Integer
		Public LotDate As Date
		Public StockCount As Integer
	End Structure
	''' <summary>
	''' 製造合投入在庫情報
	''' </summary>
	Public Structure StockInfo_STR
		Public PCode As String                                                 '品目コード
		Public Grade As Integer                                              'グレード
		Public LotNo As Integer                                              'ロットNo
		Public LotDate As Date                                                  '入庫年月日
		Public StockCount As Integer                                              '個数
		Public ConsumeLimitFlag As Boolean                                      '消費期限チェックフラグ
		''' <summary>
		''' ConsumeLimit is a Date here but an Integer in Control_STR, so the same field name
		''' carries different types depending on the record it belongs to.
		''' </summary>
		Public ConsumeLimit As Date                                                      '消費期限
		''' <summary>
		''' The flags here use the Upper spelling while the count at UppuerLimitCount does not, so
		''' the flag and its count are named differently within this same structure.
		''' </summary>
		Public UpperLimitFlag As Boolean                                        '上限在庫数チェックフラグ
		Public LowerLimitFlag As Boolean                                        '下限在庫数チェックフラグ
		Public UppuerLimitCount As Integer                                        '上限在庫数
		Public LowerLimitCount As Integer                                        '下限在庫数
		Public IR As Integer
		Public BR As Boolean
		Public DR As Date
		Public SR As String
	End Structure
	''' <summary>
	''' Unlike StockInfo_STR it has no LotNo, LotDate or limit fields, only PCode, Grade and a
	''' count, so several lots of one code and grade can only appear here as one combined
	''' StockCount.
	''' </summary>
	Public Structure StockSumTbl_STR                                            '在庫サマリテーブル
		Public PCode As String                                                   '品目コード
		Public Grade As Integer                                                 'グレード
		Public StockCount As Integer                                             '在庫サマリ数
		Public IR As Integer
		Public BR As Boolean
		Public DR As Date
		Public SR As String
	End Structure
	''' <summary>
	''' ULimit, LLimit, UpperLimitCount and LowerLimitCount are four separate Integers, and nothing
	''' in this type links the first pair to the second.
	''' </summary>
	Public Structure StockSumDisp_STR                                            '在庫サマリ表示テーブル
		Public PCode As String                                                   '品目コード
		Public UnitCode As String                                               '単位コード		
		Public Grade As Integer                                                 'グレード
		Public PName As String                                                   '品目名
		Public ULimit As Integer                                                  '上限在庫数値
		Public LLimit As Integer                                                  '下限在庫数値
		Public UpperLimitFlag As Boolean
		Public LowerLimitFlag As Boolean
		Public UpperLimitCount As Integer
		Public LowerLimitCount As Integer
		Public StockCount As Integer 'サマリ数
	End Structure
    ''' <summary>
    ''' PKind is a String here, unlike the Boolean PKind of PartsInfo_STR, so copying between the
    ''' two involves a type conversion and not a plain field copy.
    ''' </summary>
    Public Structure StockZeroDisp_STR                                           '在庫ゼロテーブルフラグ
	Public PCode As String                                                   '品目コード
		Public PName As String                                                   '品目名
		Public PKind As String                                                  '品目区分　True(1)：資材 False(0)：品目
		Public Grade As Integer
	End Structure
	Public Structure StockTotal_STR                                              '在庫集計用テーブル
		Public Pcode As String
		Public Scount As Integer
		Public UseCount As Integer
		Public MakeCount As Integer
	End Structure
#End Region
#Region "複数 MultipleStructure"
    ''' <summary>
    ''' MultiStructInfo and MultiStructTmpInfo share MultiStruct_STR and have separate counts, so a
    ''' record moved into the temporary array is a full copy independent of the original.
    ''' </summary>
    Public MultiStructInfo() As MultiStruct_STR                                'マルチストラクチャー情報
    Public MultiStructWk As MultiStruct_STR                                    '作業用
    Public MultiStructInfoCnt As Integer
    Public MultiStructTmpInfo() As MultiStruct_STR                             '一時退避用
    Public MultiStructInfoTmpCnt As Integer
    Public MultiDisp() As MultiDisp_STR
    Public MultiDispCnt As Integer
    Public MultiDispWK As MultiDisp_STR
    ''' <summary>
    ''' Same first three field types as StructInfo_STR (two Strings and an Integer) under other
    ''' names, without RecNo. Converting between the two is a field-by-field copy.
    ''' </summary>
    Public Structure MultiStruct_STR
        Public MCode As String                                                   '組成
        Public BCode As String                                                   '構成品目コード
        Public PCount As Integer                                                 '構成品目数
        Public IR As Integer
        Public BR As Boolean
        Public DR As Date
        Public SR As String
    End Structure
    ''' <summary>
    ''' Flattens one composition and one component into a single row: the M fields describe the
    ''' composition, the B fields and PCount describe the component. A composition with several
    ''' components therefore fills several rows that repeat the same M values.
    ''' </summary>
    Public Structure MultiDisp_STR
        Public MCode As String                                                   '組成コード
        Public MName As String                                                   '組成名
        Public MGradeCount As Integer                                                  'グレード情報
        Public MLimitFlag As Boolean                                            '消費期限フラグ
        Public MUpperLimitFlag As Boolean                                        '上限在庫数フラグ
        Public MLowerLimitFlag As Boolean                                        '下限在庫数フラグ        
        Public MUpperLimitCount As Integer                                        '上限在庫数
        Public MLowerLimitCount As Integer                                        '下限在庫数
        '上位品目
        Public BCode As String                                                   '構成品目コード
        Public BName As String                             '構成品目名
		Public BGradeCount As Integer '構成品目のグレード数
		Public BLimitFlag As Boolean '構成品目の消費期限フラグ
		Public PCount As Integer '構成品目数
		Public BUpperLimitFlag As Boolean '上位品目の上限在庫数フラグ
		Public BLowerLimitFlag As Boolean '上位品目の下限在庫数フラグ
		Public BUpperLimitCount As Integer '上位品目の上限在庫数
		Public BLowerLimitCount As Integer '上位品目の下限在庫数
	End Structure
	''' <summary>
	''' MultiMakeOrder holds one instance of this structure and not an array, so each new order
	''' overwrites the previous one. The B fields describe a single component at a time.
	''' </summary>
	Public Structure MultiMakeOrder_STR
		Public MCode As String                                                   '組成コード
		Public MName As String                                                   '複数名
		Public MGradeKind As Integer                                          'グレード数
		Public MGrade As Integer                                                  'グレード情報
		Public MLimitKind As Integer                                            '消費期限種類
		Public MConsume As Integer                                               '消費期限数 倍数で保存
		'最下位品目
		Public BCode As String                                                   '構成品目コード
		Public BName As String                             '構成品目名
		Public BMakeCnt As Integer                                                  '生産数
		Public BGrade As Integer                                                '構成品目グレード
		Public BLimitFlag As Boolean                                        '消費期限フラグ
		Public BLimit As Date                                                  '消費期限
		Public BMakeDate As Date                                          '製造開始日
		Public BTotalMakeCnt As Integer                                      '在庫も含めての総生産数（「C」VBでは初期化する必要あり）
	End Structure
	Public MultiMakeOrder As MultiMakeOrder_STR                                                   'マルチストラクチャー情報
	Public BMakeFlag As Boolean                                                 '最下位 次の生産がない
	Public MakeLotNo As Integer
#End Region
    ''' <summary>
    ''' The count that goes with this array is declared as HikiateTablCnt.
    ''' </summary>
    Public HikiateTable() As HikiateTable_STR
    ''' <summary>
    ''' The HikiateOrder field has the same name as the module-level HikiateOrder Integer. Written
    ''' as record.HikiateOrder it is the field, while the bare name inside this module's scope is
    ''' the module field, so the two hold separate values.
    ''' </summary>
    Public Structure HikiateTable_STR
        Public HikiateOrder As Integer
        Public HikiateFlag As Boolean
        Public LowerNest As Integer
        Public UCode As String
        Public LCode As String
        Public GradeKind As Integer
        Public Grade As Integer
        Public NeedCnt As Integer
        Public HikiateCnt As Integer
        Public HusokuCnt As Integer
    End Structure
    Public StockInFlag As Boolean
    Public HikiateOrder As Integer
    Public HikiateTablCnt As Integer
    Public PrintCnt As Integer
    Public StockEditSelectNo As Integer
    Public StockEditName As String
    Public StockEachEditFlag As Boolean
    Public HusokuList() As HusokuList_STR
    Public HusokuListCnt As Integer
    ''' <summary>
    ''' SwL inside this structure is separate from the module-level SwL; assigning one does not
    ''' change the other.
    ''' </summary>
    Public Structure HusokuList_STR
        Public PCode As String
        Public GradeKind As Integer
        Public Grade As Integer
        Public SwL As Integer
        Public HusokuCnt As Integer
        Public NeedCnt As Integer
    End Structure
    Public ShelfCheckFlag As String 'CHK'
	Public ConsumeLoop As Integer
	Public UseDone As Boolean
	Public CheckErrorKind As Boolean
	Public GiCount() As Integer
	Public GiMax As Integer
	Public GxCount() As Integer
	Public GxMax As Integer
	'作業用在庫保存領域
	Public StockInData(,) As Zaiko_STR
	Public StockExData(,) As Zaiko_STR
	Public GCount() As Integer
	Public GMax As Integer

	''' <summary>
	''' The upper bound 2 gives three elements, indexes 0 to 2. Unlike the other arrays here,
	''' OrderBy, Desc and Clf exist from module initialization, each element starting as Nothing.
	''' </summary>
	Public OrderBy(2) As String
	Public Desc(2) As String
	Public Clf(2) As String
	Public StockData(,) As Zaiko_STR
	''' <summary>
	''' A value type, so an element read out of StockData, StockInData or StockExData is a copy. Its
	''' StockCount starts at 0 and both dates at Date.MinValue until assigned.
	''' </summary>
	Public Structure Zaiko_STR
		Public StockCount As Integer
		Public LotDate As Date
		Public ConsumeLimit As Date
	End Structure
	'外部コマンド

	Public Declare Sub Sleep1 Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
End Module
