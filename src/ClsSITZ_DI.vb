' Records purchase slips in an Oracle database: SITZM holds the detail rows, SITZT the per-slip
' totals and SIPRM an optional history. Product master rows, stock deltas and last-purchase data
' are kept in step through helper objects that share this class's connection and transaction. The
' caller first fills mudtKey, the mudtM, mudtMB and mudtT arrays and their max counters, then
' calls the insert, update or delete procedure. Each of those procedures runs Sub初期設定, opens one
' transaction and sends its own SQL through FncSQL_Write_Exec, which rolls back on failure; it
' commits only if every step returned True. Amounts are kept positive in memory and multiplied by
' mintSign on every read and write, so slips of kind 2, 3, 4 and 12 are stored with negative
' amounts.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB
Imports clsSYOHN
Imports clsHINBAN
Imports clsTAGTR
Imports clsBUNPAI
Imports clsZAITZ
Imports ClsLASTSIIRE
Imports clsSNAME


''' <summary>
''' One instance carries the state of one slip operation. The public fields are both input and
''' output: the read functions fill mudtKey and the arrays, and the write procedures consume them.
''' Because the SQL buffer, the reader and the command are shared members, the methods must run one
''' at a time on an instance.
''' </summary>
Public Class ClsSITZ_DI

    ''' <summary>
    ''' Must be open before any procedure runs, because BeginTransaction is called on it directly.
    ''' Sub初期設定 hands this same object to every helper, so the helpers' commands can take part in
    ''' mtrnOracle.
    ''' </summary>
    Public mcnnMate As New OracleConnection

    ''' <summary>
    ''' Supplies the XML settings (Xml初期設定), the database date and time, the slip and history
    ''' sequence numbers, and the log writers used after commit and on SQL errors.
    ''' </summary>
    Public mobjcommDB As New mclsCommDB
    Public mobjSyohn As New mclsSYOHN
    Public mobjHinban As New mclsHINBAN
    Public mobjTagtr As New mclsTAGTR
    Public mobjBunpai As New mclsBUNPAI
    Public mobjZAIT As New mclsZAITZ
    ''' <summary>
    ''' In this class mobjIdot and mobjUrtz are used only by the cost-change chain in FncAll_原価変更処理.
    ''' Both still get the connection in Sub初期設定 and the transaction in FncSITZ_Update_Syori.
    ''' </summary>
    Public mobjIdot As New clsIDOT.ClsIDOT
    Public mobjUrtz As New clsURTZ.ClsURTZ
    Public mobjLastSiire As New mclsLastSiire
    Public mobjSname As New mclsSNAME

    Public mintKaisya As Integer        '会社
    Public mintGyo As Integer           '業種
    Public mstrPGMID As String          'PGMID
    Public mintM_Raed_Max As Integer    '明細テーブル読込対象件数
    ''' <summary>
    ''' Upper bound of the 1-based loops over mudtM in all three write procedures. Entries above
    ''' this count are ignored even if the array is larger.
    ''' </summary>
    Public mintM_udt_Max As Integer     '明細テーブル更新対象件数
    Public mintMB_udt_Max As Integer    '明細テーブル原価変更更新対象件数
    ''' <summary>
    ''' Number of mudtT entries inserted as SITZT rows once the old totals of the SEQ have been
    ''' physically deleted.
    ''' </summary>
    Public mintT_udt_Max As Integer     '合計テーブル更新対象件数
    ''' <summary>
    ''' Set by SubBara_Data_Get to the count of MKUBN 2 rows it collected into mudtMBD.
    ''' </summary>
    Public mintMBD_udt_Max As Integer   '廃番明細テーブルデータ件数
    ''' <summary>
    ''' Overwritten from Xml履歴実行 at the start of every history write, so a value set from outside
    ''' never reaches the decision.
    ''' </summary>
    Public mblnMoniter As Boolean       'MATE-Net-Monitor更新
    ''' <summary>
    ''' Fetched once per Sub初期設定 and written as PR_SEQ in every SIPRM row of that run, so one
    ''' operation's history rows share a single number.
    ''' </summary>
    Public mintMoniterSEQ As Integer    'MATE-Net-Monitor更新関連SEQ
    Public mlngTANTO As Long            '担当者
    Public mintTNMTNO As Integer        '端末番号

    ''' <summary>
    ''' Entries are 1-based and element 0 is left empty. The index of an entry is the "line" that
    ''' mintudtGyo and mudtMB(i).intLine refer to.
    ''' </summary>
    Public mudtM() As Data_M            '仕入伝票（明細テーブル）
    ''' <summary>
    ''' Extra detail rows inserted with MKUBN 2 after the main lines. Each entry's intLine names the
    ''' mudtM entry whose GYO it inherits through mintudtGyo.
    ''' </summary>
    Public mudtMB() As Data_M           '仕入伝票（明細テーブル）
    ''' <summary>
    ''' Holds only the Old JAN and amount fields of existing MKUBN 2 rows. These values are used
    ''' solely to reverse their stock effect.
    ''' </summary>
    Public mudtMBD() As Data_M          '仕入伝票（廃番明細テーブル）
    ''' <summary>
    ''' Total rows for the slip. They are read with amounts made positive and written back
    ''' multiplied by mintSign.
    ''' </summary>
    Public mudtT() As Data_T            '仕入伝票（合計テーブル）
    Public mudtKey As Data_Key          '仕入伝票のキー項目
    Public blnKey_New As Boolean = False        'キー変更フラグ
    Public mudtKey_New As Data_Key      '新しい仕入伝票のキー項目
    Public mudtMD() As Data_D           '店間連動廃番データ
    Public mintMD_udt_Max As Integer    '店間連動廃番データ取得数
    Public mintKeyT_Raed_Max As Integer '仕入伝票キー（合計テーブル）読込対象件数
    Public mintKeyT_udt_Max As Integer  '仕入伝票キー（合計テーブル）更新対象件数
    Public mudtKeyT() As Data_KeyT      '仕入伝票キー（合計テーブル）
    ''' <summary>
    ''' Filled from the database clock in Sub初期設定. FncAll_原価変更処理 replaces both values with the local
    ''' clock (Now), and every later SQL in that run uses the replaced values.
    ''' </summary>
    Public mintSysDate As Integer       'SySDATE(YYYYMMDD)
    Public mintSystime As Integer       'SySTIME(HHMMSS)
    Public gintInsert_Gyo_Type As Integer = 0

    '機能：仕入伝票（明細テーブル）のキー項目＋明細行番号項目定義
    Public Structure Data_M
        ''' <summary>
        ''' Used only by mudtMB and mudtMBD entries, as the index of the owning mudtM entry.
        ''' FncMakeSQL_Insert_Bara looks up mintudtGyo with it.
        ''' </summary>
        Public intLine As Integer
        Public intSIIRE As Integer
        Public intS_DATE As Integer
        Public intDDATE As Integer
        Public intMKUBN As Integer
        ''' <summary>
        ''' Row number inside the slip, part of the WHERE clause for update and logical delete.
        ''' FncSITZ_Update_Syori skips any entry whose GYO is not above zero, new rows included.
        ''' </summary>
        Public intGYO As Integer
        ''' <summary>
        ''' Rows with BGYO above zero are physically removed by FncSITZM_BGyo_Delete at the start of
        ''' each write procedure. Main lines are set to 0 before insert or update so they survive
        ''' the next run.
        ''' </summary>
        Public intBGYO As Integer
        Public lngTANTO As Long
        Public intMAKER As Integer
        Public intBUMON As Integer
        Public lngJAN As Long
        Public intTOKUBAI As Integer
        Public intHAHOU As Integer
        Public intITAK As Integer
        Public intTAXKUBN As Integer
        Public decKOSU As Decimal
        Public decDKIN As Decimal
        Public decDKINS As Decimal
        Public decDKINN As Decimal
        Public decUKIN As Decimal
        Public decUKINS As Decimal
        Public decUKINN As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decDKEIN As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public decUKEIN As Decimal
        Public intZKOSIN As Integer
        ''' <summary>
        ''' Action code read by FncSITZ_Update_Syori: 0 updates the row, 1 logically deletes it and
        ''' 2 inserts it. FncSITZ_Insert_Syori takes only entries with 0.
        ''' </summary>
        Public intchkDelete As Integer
        '
        Public intHSDate As Integer
        Public intHTenpo As Integer
        Public intHSiire As Integer
        Public intHDenp As Integer
        Public intHGyo As Integer
        '
        Public intHSIDate As Integer
        Public intHSIKosu As Integer
        Public intHSIDenp As Integer
        Public intHSIENDDate As Integer
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        Public decKKEI As Decimal
        Public decKKEIS As Decimal
        Public decKKEIN As Decimal
        Public decPKEIN As Decimal
        Public intSIENDDATE As Integer
        Public intNDATE1 As Integer
        Public intKIKAKCD1 As Integer
        Public intKIKAKCD2 As Integer
        Public intKIKAKCD3 As Integer
        Public intKIKAKCD4 As Integer
        Public intKIKAKCD5 As Integer
        Public intKIKAKCD6 As Integer
        Public intHINKUBN1 As Integer
        Public intHINKUBN2 As Integer
        '
        Public intGENKA As Integer
        Public intPRES As Integer
        Public intMGyo As Integer
        ''' <summary>
        ''' intJAN_Flag selects the product-master work in Fnc商品マスター処理: 1 updates the master row, 2
        ''' deletes and re-inserts it, and any other value leaves it alone. On mudtMB entries, 2
        ''' also triggers FncBARA_Syohn_NEW.
        ''' </summary>
        Public intHINBAN_Flag As Integer
        Public intJAN_Flag As Integer

        Public strNAME As String
        Public strCOLONAME As String
        Public strSIZENAME As String
        Public strKISETUNM As String
        Public strHINKUBNNM As String
        Public intSIRTAX As Integer
        Public intTAG_Flag As Integer
        Public intLABELNO As Integer
        Public decTAGKOSU As Decimal
        Public intNDATE As Integer
        Public strBUMONNM As String
        '
        Public lngJan_Old As Long
        Public decZKOSU_Old As Decimal
        Public decZDKEI_Old As Decimal
        Public decZUKEI_Old As Decimal
        Public intALL_DKIN_Chg As Integer
        ''' <summary>
        ''' Mirrors the DELDATE column: it is read from DELDATE and written back to it. 99999999
        ''' keeps the row visible to the readers but makes Fnc商品在庫_New skip it. Any nonzero value
        ''' blocks the last-purchase write.
        ''' </summary>
        Public intERR As Integer
        Public intMPOS As Integer
        Public intSIZEPAT As Integer
        '
        Public decTEIKA As Decimal
        ''' <summary>
        ''' When 1 on a kind 3 slip, the last-purchase record takes the decNN* prices. The column
        ''' itself is read and written only while mbln単価対応値引 is True.
        ''' </summary>
        Public intNFLAG As Integer
        Public decNKOSU As Decimal
        Public decNODKIN As Decimal
        Public decNODKINS As Decimal
        Public decNNDKIN As Decimal
        Public decNNDKINS As Decimal
        Public decNRITU As Decimal
        Public decNOUKIN As Decimal
        Public decNOUKINS As Decimal
        Public decNNUKIN As Decimal
        Public decNNUKINS As Decimal
        Public decNRITUU As Decimal

        Public intCM1 As Integer
        Public intCM2 As Integer
        Public decTAGTEIKA As Decimal

        Public intCLASS As Integer
        Public decIRISUU As Integer
        Public decYOURYOU As Integer
    End Structure

    '機能：店間連動廃番データキー項目定義
    Public Structure Data_D
        Public intLine As Integer
        Public strHinban As String
        Public intColono As Integer
        Public intSizeno As Integer
        Public lngJAN As Long
        Public intOutTenpo As Integer
        Public intKosu As Integer
    End Structure

    '機能：仕入伝票のKey項目定義
    Public Structure Data_Key
        ''' <summary>
        ''' Key of a slip. In the reads, counts and BGYO purge, a field left at 0 drops out of the
        ''' WHERE clause. For example, TENPO 0 searches every store of the company. intKUBN also
        ''' decides mintSign.
        ''' </summary>
        Public intKAISYA As Integer
        Public intTENPO As Integer
        Public intKUBN As Integer
        Public intSEQ As Integer
        Public intDENP As Integer
        Public intCYOUAI As Integer
    End Structure

    '機能：仕入伝票(K-明細テーブル）のKey情報＋明細データ格納用
    Public Structure Data_KeyT
        Public udtKey As Data_Key
        Public udtT As Data_T
        Public intchkDelete As Integer
    End Structure

    '機能：仕入伝票（合計TBL）データ項目定義
    Public Structure Data_T
        ''' <summary>
        ''' intGYO is the totals row number. It matters only when subMakeSQL_UpDate_T or
        ''' subMakeSQL_Delete_T is called with blnFlgKeyT True.
        ''' </summary>
        Public intGYO As Integer
        Public intSIIRE As Integer
        Public intS_DATE As Integer
        Public intDDATE As Integer
        Public lngTANTO As Long
        Public decTKOSU As Decimal
        Public decTDKEI As Decimal
        Public decTDKEIS As Decimal
        Public decTDKEIN As Decimal
        Public decTUKEI As Decimal
        Public decTUKEIS As Decimal
        Public decTUKEIN As Decimal
        Public decSZEI_TAISYO_D As Decimal
        Public decSZEI_TAISYO_U As Decimal
        Public decUZEI_TAISYO_D As Decimal
        Public decUZEI_TAISYO_U As Decimal
        Public decHZEI_TAISYO_D As Decimal
        Public decHZEI_TAISYO_U As Decimal
        Public decNEBIKI As Decimal
        Public decSORYO As Decimal
        Public decTAXKIN As Decimal
        Public intITAK As Integer
        Public decSKEI As Decimal
        Public lngTEGATA As Long
        Public intTEDATE As Integer
        Public decTESURYO As Decimal
        Public lngZAN As Long
        Public strMEMO As String
        Public intDENPR As Integer
        '
        Public decTKKEI As Decimal
        Public decTKKEIS As Decimal
        Public decTKKEIN As Decimal
        Public decTPKEIN As Decimal
        Public decSZEI_TAISYO_K As Decimal
        Public decTAXKKIN As Decimal

    End Structure


    '
    Private mdrdMate As OracleDataReader
    Private ndrdMate As OracleDataReader

    ''' <summary>
    ''' Shared by reads and writes. The Transaction set on it by FncSQL_Write_Exec stays attached
    ''' for later commands.
    ''' </summary>
    Private mcmdMate As New OracleCommand
    ''' <summary>
    ''' Public so that helpers can be given the same transaction. A new one is begun by each write
    ''' procedure and by FncSITZ_Update_DENPR.
    ''' </summary>
    Public mtrnOracle As OracleTransaction
    ''' <summary>
    ''' Shared SQL buffer. Each builder overwrites it, so a builder must be executed before another
    ''' builder or read function runs.
    ''' </summary>
    Public mstrSQL As String
    '
    Private mintIns_Co As Integer
    Private mintUpd_Co As Integer
    Private mintDel_Co As Integer
    Private mintLast_GYO As Integer
    ''' <summary>
    ''' Written by both FncSITZT_Data_Get and FncSITZM_Data_Get. The value left behind is whichever
    ''' ran last.
    ''' </summary>
    Private mintMax As Integer
    ''' <summary>
    ''' Maps a mudtM index to the GYO actually written for it. FncMakeSQL_Insert_Bara uses it to
    ''' give extra rows their parent's row number. The insert procedure resizes it to 0..9999 and
    ''' the update procedure to 0..1000.
    ''' </summary>
    Private mintudtGyo(9999) As Integer       '150312

    ''' <summary>
    ''' Either 1 or -1, set by subSign_Check from mudtKey.intKUBN. Every amount read is multiplied
    ''' by it and every amount written is multiplied by it again.
    ''' </summary>
    Private mintSign As Integer        '符号
    '
    Private mintSyohn_Add As Integer
    Private mintSyohn_Chg As Integer
    Private mintSyohn_Del As Integer
    '
    Private mintHinban_Add As Integer
    Private mintHinban_Chg As Integer
    Private mintHinban_del As Integer
    '
    Private mintTagTR_Add As Integer
    Private mintTagTR_Chg As Integer
    Private mintTagTR_Del As Integer
    '
    Private mintBunpaiTR_Add As Integer
    Private mintBunpaiTR_Chg As Integer
    Private mintBunpaiTR_Del As Integer
    '
    Private mintHacyu_Chg As Integer
    Private mintAll_TR_Chg As Integer

    '受信ファイル項目キー
    Private mintMate As Integer
    Private mint分配 As Integer
    ''' <summary>
    ''' When 1, inserts, updates and deletes also post stock differences to the product master
    ''' through Fnc商品マスター在庫処理.
    ''' </summary>
    Private mintZaikoUp As Integer

    Private gintini会社 As Integer
    Private mintSyohnTenpoLock As Integer ' 商品店舗別（フラグ) 0:ON 1:OFF

    ''' <summary>
    ''' True when the SITZN table can be queried. This adds NFLAG to the SITZM reads and writes, and
    ''' the N* price columns to the history rows.
    ''' </summary>
    Private mbln単価対応値引 As Boolean         '単価対応値引対応 True:対応中

    Private mintNDATE_To_SSDATE As Integer      ' NDATE(納期)→商品マスターの新売日(1)
    ' 0:OFF, 1:最初の納品日のみ商品マスターの新売日に設定, 2:全ての納品日を商品マスターの新売日に設定
    Private mintNDATE_Set As Integer            ' NDATE(納期)を自動設定する 
    ' 0:OFF, 1:納品日が空(99999999)の場合に自動設定する

    Private blnTAGTR_CM As Boolean = False  '150123 CM取込

    ''' <summary>
    ''' Program identifier passed to the error log for any failed read or write SQL.
    ''' </summary>
    Private Const C_PGMID As String = "clsSITZ"
    Private Const C_PGMID_M As String = "clsSITZM"
    Private Const C_PGMID_T As String = "clsSITZT"

    '機能：Sign-Check（取消,返品,値下・減数・売切：マイナス)

    Private Sub subSign_Check()
        ' Example: a slip with KUBN 2 gives -1, so a quantity of 5 held in memory is stored as -5.
        ' Kinds 1 and 11 give 1 and are stored as held.
        Select Case mudtKey.intKUBN
            Case 2, 3, 4, 12
                mintSign = -1
            Case Else
                mintSign = 1
        End Select
    End Sub

    '機能：初期設定（Key項目クリア＋初期値設定）
    Private Sub Sub初期設定()
        ' Must run before anything that reads mintMate, mintZaikoUp or the other flags, which is
        ' why each write procedure calls it first. It also resets the counters logged after
        ' commit.
        mintMate = mobjcommDB.Xml初期設定.XmlMATE
        mint分配 = mobjcommDB.Xml初期設定.Xml発仕分配
        '
        mobjSyohn.mcnnMate = mcnnMate
        mobjSyohn.mobjcommDB = mobjcommDB

        mobjHinban.mcnnMate = mcnnMate
        mobjHinban.mobjcommDB = mobjcommDB

        mobjTagtr.mcnnMate = mcnnMate
        mobjTagtr.mobjcommDB = mobjcommDB

        mobjBunpai.mcnnMate = mcnnMate
        mobjBunpai.mobjcommDB = mobjcommDB

        mobjZAIT.mcnnMate = mcnnMate
        mobjZAIT.mobjcommDB = mobjcommDB

        mobjIdot.mcnnMate = mcnnMate
        mobjIdot.mobjcommDB = mobjcommDB

        mobjUrtz.mcnnMate = mcnnMate
        mobjUrtz.mobjcommDB = mobjcommDB

        mobjLastSiire.mcnnMate = mcnnMate
        mobjLastSiire.mobjcommDB = mobjcommDB

        mobjSname.mcnnMate = mcnnMate
        mobjSname.mobjcommDB = mobjcommDB

        gintini会社 = mobjcommDB.Xml初期設定.Xml会社

        mintSyohn_Add = 0
        mintSyohn_Chg = 0
        mintSyohn_Del = 0
        '
        mintHinban_Add = 0
        mintHinban_Chg = 0
        mintHinban_del = 0
        '
        mintTagTR_Add = 0
        mintTagTR_Chg = 0
        mintTagTR_Del = 0
        '
        mintBunpaiTR_Add = 0
        mintBunpaiTR_Chg = 0
        mintBunpaiTR_Del = 0
        '
        mintHacyu_Chg = 0

        mintBunpaiTR_Add = 0

        mintAll_TR_Chg = 0
        '
        mobjcommDB.pfcGetSysdate()
        mintSysDate = mobjcommDB.mintSYSDATE    'SySDATE(YYYYMMDD)
        mintSystime = mobjcommDB.mintSYSDATE_Time    'SySTIME(HHMMSS)
        ' One history sequence number is taken per operation, not one per history row.
        mobjcommDB.pfcGetSirtzSEQ_888()
        mintMoniterSEQ = mobjcommDB.mintSirtzSEQ_888
        '
        mintIns_Co = 0
        mintUpd_Co = 0
        mintDel_Co = 0
        '

        mintZaikoUp = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社 '02.26.HOKANパラメタ修正
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 25  '在庫反映（２重）
            If .fncその他名_get Then

                mintZaikoUp = .mudtSNAME(0).mdecVALUE1

            End If
        End With

        mintSyohnTenpoLock = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社 '02.26.HOKANパラメタ修正
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40  '商品店舗別（フラグ)
            If .fncその他名_get Then

                mintSyohnTenpoLock = .mudtSNAME(0).mdecVALUE1

            End If
        End With

        ' Decided once here, and decided again in FncSITZM_Data_Get, so reads and writes agree on
        ' whether NFLAG exists.
        mbln単価対応値引 = Fnc単価対応値引_Check()
        mintNDATE_To_SSDATE = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社 '02.26.HOKANパラメタ修正
            .mudtSNAME(0).mintMAIN = 999
            ' SUB 66 fills mintNDATE_To_SSDATE, which chooses between the two store-entry-date
            ' calls in FncSITZM_Insert_Sub and FncSITZM_Update_Sub.
            .mudtSNAME(0).mlngSUB = 66
            If .fncその他名_get Then

                mintNDATE_To_SSDATE = .mudtSNAME(0).mdecVALUE1

            End If
        End With

        mintNDATE_Set = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社 '02.26.HOKANパラメタ修正
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 71
            If .fncその他名_get Then

                mintNDATE_Set = .mudtSNAME(0).mdecVALUE1

            End If
        End With

        mobjTagtr.SubTAGTR_CMTEIKA_Check() '150123 CM取込
    End Sub

    ''' <summary>
    ''' Detects whether SITZN exists by running a one-row query. The query succeeds even on an empty
    ''' table, so the result is True unless executing it throws.
    ''' </summary>
    Private Function Fnc単価対応値引_Check() As Boolean
        Dim blnRtn As Boolean = False

        Dim strSQL As String = " SELECT KAISYA FROM SITZN WHERE ROWNUM = 1 "

        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            ' The reader is closed at once, because only success matters. An exception is
            ' swallowed and leaves the result False.
            mdrdMate = mcmdMate.ExecuteReader()
            mdrdMate.Close()

            blnRtn = True

        Catch objException As Exception

        End Try

        Return blnRtn
    End Function

    ''' <summary>
    ''' Cuts a string to at most intBYTE bytes in Shift_JIS so it fits the fixed-width COLOR and
    ''' SSIZE columns. Nothing, or an empty string, gives an empty result. A string that already
    ''' fits comes back unchanged.
    ''' </summary>
    Private Function Fncバイトカット(ByVal strDATA As String, _
                                        ByVal intBYTE As Integer _
                                        ) As String
        Fncバイトカット = ""
        Dim objencoding As System.Text.Encoding = _
        System.Text.Encoding.GetEncoding("Shift_JIS")
        If strDATA = Nothing Then
        Else
            Dim intBYTE_Count As Integer = objencoding.GetByteCount(strDATA)
            If intBYTE_Count <= intBYTE Then
                Fncバイトカット = strDATA
            Else
                Dim bytData As Byte() = objencoding.GetBytes(strDATA)
                ' Example with a limit of 10: a name of 7 full-width characters is 14 bytes, and
                ' its first 10 bytes decode to 5 characters. When the decoded text ends with "・",
                ' the bytes are decoded again one shorter.
                Fncバイトカット = objencoding.GetString(bytData, 0, intBYTE)
                If Fncバイトカット.EndsWith("・") Then
                    Fncバイトカット = objencoding.GetString(bytData, 0, intBYTE - 1)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Propagates a new purchase price for one JAN in a fixed order: stock, purchase slips,
    ''' transfers, sales, then the product master. The chain stops at the first failure. A JAN of 0
    ''' returns True without doing anything.
    ''' </summary>
    Private Function FncAll_原価変更処理(ByVal Item As Data_M) As Boolean

        FncAll_原価変更処理 = True

        ' From here on the run uses the local clock, not the database clock read in Sub初期設定.
        mintSysDate = Format(Now, "yyyyMMdd")
        mintSystime = Format(Now, "HHmmss")

        If Item.lngJAN > 0 Then
            If Fnc在庫_原価変更処理(Item) Then
                If Fnc仕入_原価変更処理(Item) Then
                    If Fnc移動_原価変更処理(Item) Then
                        If Fnc売上_原価変更処理(Item) Then
                            If Fnc商品_原価変更処理(Item) Then
                                mintAll_TR_Chg = mintAll_TR_Chg + 1
                            Else
                                FncAll_原価変更処理 = False
                            End If
                        Else
                            FncAll_原価変更処理 = False
                        End If
                    Else
                        FncAll_原価変更処理 = False
                    End If
                Else
                    FncAll_原価変更処理 = False
                End If
            Else
                FncAll_原価変更処理 = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Delegates to the stock helper with the company, the JAN and the new standard and slip-unit
    ''' purchase prices.
    ''' </summary>
    Private Function Fnc在庫_原価変更処理(ByVal Item As Data_M) As Boolean

        Fnc在庫_原価変更処理 = True

        With mobjZAIT
            .mintZKAISYA = mintKaisya
            .mlngZJAN = Item.lngJAN

            Fnc在庫_原価変更処理 = .Fnc在庫_原価変更処理(mintSysDate, mintSystime, _
                                        Item.decDKIN, Item.decDKINS)
        End With

    End Function

    ''' <summary>
    ''' Rewrites the prices on every SITZM row of this JAN in the company, across all stores, slips
    ''' and dates. It then refreshes the totals of the affected slips.
    ''' </summary>
    Private Function Fnc仕入_原価変更処理(ByVal Item As Data_M) As Boolean

        Fnc仕入_原価変更処理 = True

        ''明細レコード   
        mstrSQL = ""
        mstrSQL = mstrSQL & " UPDATE SITZM SET "
        mstrSQL = mstrSQL & "   DKIN   = " & Item.decDKIN                '119.仕入単価（伝票単位）
        mstrSQL = mstrSQL & "  ,DKINS  = " & Item.decDKINS               '119.仕入単価（伝票単位）
        mstrSQL = mstrSQL & "  ,DKINN  = " & Item.decDKINN               '119.仕入単価（伝票単位）
        ' The new line amounts are recomputed from each row's stored KOSU. A row stored with KOSU
        ' -3 and a new DKIN of 100 gets DKEI -300, so signed rows keep their sign.
        mstrSQL = mstrSQL & "  ,DKEI   = KOSU  * " & Item.decDKIN        '119.明細仕入額
        mstrSQL = mstrSQL & "  ,DKEIS  = KOSU  * " & Item.decDKINS       '119.明細仕入額
        mstrSQL = mstrSQL & "  ,DKEIN  = KOSU  * " & Item.decDKINN       '119.明細仕入額
        ' Unlike DKEI, the cost and gross-profit amounts are taken from the item times mintSign.
        ' The same values therefore land on every matched row.
        mstrSQL = mstrSQL & "  ,KKEI   = " & Item.decKKEI * mintSign        '131.原価金額
        mstrSQL = mstrSQL & "  ,KKEIS  = " & Item.decKKEIS * mintSign       '131.原価金額
        mstrSQL = mstrSQL & "  ,KKEIN  = " & Item.decKKEIN * mintSign       '131.原価金額
        mstrSQL = mstrSQL & "  ,PKEIN  = " & Item.decPKEIN * mintSign       '131.粗利額
        mstrSQL = mstrSQL & "  ,HENDATE    = " & mintSysDate
        mstrSQL = mstrSQL & "  ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL & "  ,KOSTIME    = " & mintSystime
        '
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND JAN    = " & Item.lngJAN
        '
        If FncSQL_Write_Exec() Then
            ' Totals are recomputed only after the detail update succeeded, so the sums read the
            ' new line amounts.
            Fnc仕入_原価変更処理 = Fnc仕入合計_原価変更処理(Item.lngJAN)
        Else
            Fnc仕入_原価変更処理 = False
        End If

    End Function

    ''' <summary>
    ''' Correlated update of SITZT. Every total row whose slip (company, date, store, SEQ) contains
    ''' at least one detail row with this JAN receives sums over all the detail rows of that slip.
    ''' </summary>
    Private Function Fnc仕入合計_原価変更処理(ByVal lngJAN As Long _
                  ) As Boolean

        Fnc仕入合計_原価変更処理 = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " UPDATE SITZT T  SET   "
        mstrSQL = mstrSQL & "      (TDKEI,TDKEIS,TDKEIN,TKKEI,TKKEIS,TKKEIN,TPKEIN,SZEI_TAISYO_K) =  "
        mstrSQL = mstrSQL & "        ( SELECT  "
        mstrSQL = mstrSQL & "           SUM(NVL(DKEI  ,0 )) AS  ADKEI  "
        mstrSQL = mstrSQL & "          ,SUM(NVL(DKEIS ,0 )) AS  ADKEIS  "
        mstrSQL = mstrSQL & "          ,SUM(NVL(DKEIN ,0 )) AS  ADKEIN  "
        mstrSQL = mstrSQL & "          ,SUM(NVL(KKEI  ,0 )) AS  AKKEI  "
        mstrSQL = mstrSQL & "          ,SUM(NVL(KKEIS ,0 )) AS  AKKEIS  "
        mstrSQL = mstrSQL & "          ,SUM(NVL(KKEIN ,0 )) AS  AKKEIN  "
        mstrSQL = mstrSQL & "          ,SUM(NVL(PKEIN ,0 )) AS  APKEIN  "
        ' The cost-based taxable amount sums KKEI only over rows with TAXKUBN 0. Other rows add 0.
        mstrSQL = mstrSQL & "          ,SUM(DECODE(TAXKUBN ,0, NVL(KKEI  ,0 ),0)) AS  ATAISYO  "
        mstrSQL = mstrSQL & "         FROM  SITZM  A  "
        mstrSQL = mstrSQL & "          ,( select   "
        mstrSQL = mstrSQL & "                   Y.kaisya  as  Zkaisya  "
        mstrSQL = mstrSQL & "                  ,Y.s_date  as  Zsdate  "
        mstrSQL = mstrSQL & "                  ,Y.tenpo   as  Ztenpo  "
        mstrSQL = mstrSQL & "                  ,Y.seq     as  Zseq  "
        mstrSQL = mstrSQL & "            FROM  SITZM Y  "
        mstrSQL = mstrSQL & "           WHERE KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "             AND JAN =  " & lngJAN
        mstrSQL = mstrSQL & "           GROUP BY Y.KAISYA , Y.S_DATE , Y.TENPO , Y.SEQ ) Z   "
        mstrSQL = mstrSQL & "        WHERE  "
        mstrSQL = mstrSQL & "            A.KAISYA = Z.ZKAISYA  "
        mstrSQL = mstrSQL & "          AND A.S_DATE = Z.ZSDATE "
        mstrSQL = mstrSQL & "          AND A.TENPO  = Z.ZTENPO "
        mstrSQL = mstrSQL & "          AND A.SEQ    = Z.ZSEQ   "
        mstrSQL = mstrSQL & "          AND A.KAISYA = T.KAISYA "
        mstrSQL = mstrSQL & "          AND A.S_DATE = T.S_DATE "
        mstrSQL = mstrSQL & "          AND A.TENPO  = T.TENPO  "
        mstrSQL = mstrSQL & "          AND A.SEQ    = T.SEQ    "
        mstrSQL = mstrSQL & "        GROUP BY A.KAISYA , A.S_DATE , A.TENPO , A.SEQ  )  "
        ' The EXISTS clause limits the update to slips holding the JAN. Without it, total rows of
        ' other slips would be set to NULL by the empty subquery.
        mstrSQL = mstrSQL & " WHERE  EXISTS  ( SELECT 1 FROM    "
        mstrSQL = mstrSQL & "                    ( select   "
        mstrSQL = mstrSQL & "                         Y.kaisya  as  Zkaisya  "
        mstrSQL = mstrSQL & "                        ,Y.s_date  as  Zsdate  "
        mstrSQL = mstrSQL & "                        ,Y.tenpo   as  Ztenpo  "
        mstrSQL = mstrSQL & "                        ,Y.seq     as  Zseq  "
        mstrSQL = mstrSQL & "                        FROM  SITZM Y  "
        mstrSQL = mstrSQL & "                       WHERE KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "                         AND JAN = " & lngJAN
        mstrSQL = mstrSQL & "                       GROUP BY Y.KAISYA , Y.S_DATE , Y.TENPO , Y.SEQ ) Z   "
        mstrSQL = mstrSQL & "                    WHERE  T.KAISYA = Z.ZKAISYA  "
        mstrSQL = mstrSQL & "                      AND  T.S_DATE = Z.ZSDATE  "
        mstrSQL = mstrSQL & "                      AND  T.TENPO  = Z.ZTENPO  "
        mstrSQL = mstrSQL & "                      AND  T.SEQ    = Z.ZSEQ  "
        mstrSQL = mstrSQL & "                )  "

        Fnc仕入合計_原価変更処理 = FncSQL_Write_Exec()

    End Function

    ''' <summary>
    ''' Delegates the price change to the transfer helper for the company and JAN.
    ''' </summary>
    Private Function Fnc移動_原価変更処理(ByVal Item As Data_M) As Boolean

        Fnc移動_原価変更処理 = True

        With mobjIdot
            .mintKaisya = mintKaisya
            .mlngJAN = Item.lngJAN

            Fnc移動_原価変更処理 = .Fnc移動_原価変更処理(mintSysDate, mintSystime, _
                                         Item.decDKIN, Item.decDKINS)
        End With

    End Function

    ''' <summary>
    ''' Delegates the price change to the sales helper for the company and JAN.
    ''' </summary>
    Private Function Fnc売上_原価変更処理(ByVal Item As Data_M) As Boolean

        Fnc売上_原価変更処理 = True

        With mobjUrtz
            .mintKaisya = mintKaisya
            .mlngJAN = Item.lngJAN

            Fnc売上_原価変更処理 = .Fnc売上_原価変更処理(mintSysDate, mintSystime, _
                                          Item.decDKIN, Item.decDKINS)
        End With

    End Function

    ''' <summary>
    ''' Updates the product master's purchase prices and the GENKA and PRES values for the JAN
    ''' through the product helper.
    ''' </summary>
    Private Function Fnc商品_原価変更処理(ByVal Item As Data_M) As Boolean

        Fnc商品_原価変更処理 = True

        With mobjSyohn
            .mintKaisya = mintKaisya
            .mlngCd = Item.lngJAN

            ' The product buffer is cleared first, so only the fields set below are carried into
            ' the helper's call.
            .sub商品_Clear_All()

            .mudtSYOHN(0).mdecDKIN = Item.decDKIN
            .mudtSYOHN(0).mdecDKINS = Item.decDKINS
            .mudtSYOHN(0).mintGENKA = Item.intGENKA
            .mudtSYOHN(0).mintPRES = Item.intPRES

            Fnc商品_原価変更処理 = .Fnc商品_原価変更処理(mintSysDate, mintSystime)

        End With

    End Function

    ''' <summary>
    ''' Sets gintInsert_Gyo_Type, which no code in this class reads.
    ''' </summary>
    Public WriteOnly Property PintInsert_Gyo_Type() As Integer
        Set(ByVal value As Integer)
            gintInsert_Gyo_Type = value
        End Set
    End Property

    ''' <summary>
    ''' Logically deletes a whole slip: each mudtM line from 1 to mintM_udt_Max, its stock effect,
    ''' its history, the MKUBN 2 stock and all live total rows, all in one transaction. mudtM and
    ''' mudtKey must already describe the slip.
    ''' </summary>
    Public Function FncSITZ_Delete_Syori() As Boolean
        FncSITZ_Delete_Syori = True

        '初期設定（Key項目クリア＋初期値設定）
        Sub初期設定()

        ' MKUBN 2 rows are collected before the transaction starts. The call depends on
        ' mintZaikoUp, so it must come after Sub初期設定.
        If mintMate <> 2 And mintZaikoUp = 1 Then
            SubBara_Data_Get()
        End If

        'TRANSACTION-START
        mtrnOracle = mcnnMate.BeginTransaction

        'TRANSACTION-SET
        mobjSyohn.mtrnOracle = mtrnOracle
        mobjTagtr.mtrnOracle = mtrnOracle
        mobjBunpai.mtrnOracle = mtrnOracle

        ' Rows with BGYO above zero are physically removed first. The per-line logical deletes
        ' then touch only the remaining rows.
        If FncSITZM_BGyo_Delete() Then

            Dim intLine As Integer
            ' Every entry is deleted, whatever its intchkDelete. The loop stops at the first
            ' failure, which has already been rolled back inside FncSQL_Write_Exec.
            For intLine = 1 To mintM_udt_Max
                'Sign_Check（取消,返品,値下・減数・売切：マイナス)
                subSign_Check()
                If FncSITZM_DELETE_Sub(intLine) Then

                    '仕入明細履歴書き込み処理
                    If Fnc仕入明細履歴_Write_Syori(3, 3, intLine) = True Then
                    Else
                        FncSITZ_Delete_Syori = False
                        Exit For
                    End If
                Else
                    FncSITZ_Delete_Syori = False
                    Exit For
                End If
            Next intLine

            If FncSITZ_Delete_Syori Then

                ' Reverses the stock of the MKUBN 2 rows gathered earlier. It does nothing unless
                ' mintMate is not 2 and mintZaikoUp is 1.
                If FncMakeSQL_Delete_Bara() Then

                Else
                    FncSITZ_Delete_Syori = False
                End If

            End If
            '
            If FncSITZ_Delete_Syori Then

                ' The builder reads intLine only when blnFlgKeyT is True. Here every live total
                ' row of the SEQ is marked deleted with KUBN plus 80.
                subMakeSQL_Delete_T(intLine)
                If FncSQL_Write_Exec() Then
                Else
                    FncSITZ_Delete_Syori = False
                End If
            End If

        Else
            FncSITZ_Delete_Syori = False
        End If
        '
        If FncSITZ_Delete_Syori = True Then
            'TRANSACTION-順C
            'COMMIT
            mtrnOracle.Commit()
            ' The log line is written only after a successful commit. On failure, nothing is
            ' logged here beyond the SQL error logs.
            mobjcommDB.psbログ出力("clsSITZ ,仕入登録  ,仕入伝票連番 : " & mudtKey.intSEQ & " ,仕入伝票番号 : " & mudtKey.intDENP & " ,削除登録しました。")
        End If

    End Function

    ''' <summary>
    ''' Logically deletes one detail row by its GYO. When mintZaikoUp is 1, it reverses the row's
    ''' old stock effect through mode 3 of Fnc商品マスター在庫処理.
    ''' </summary>
    Public Function FncSITZM_DELETE_Sub(ByVal intLine As Integer) As Boolean
        FncSITZM_DELETE_Sub = True

        '仕入伝票（明細テーブル）:削除
        subMakeSQL_Delete_M(True, intLine)
        If FncSQL_Write_Exec() Then
            mintDel_Co = mintDel_Co + 1
            ' The stock reversal uses lngJan_Old and the decZ*_Old amounts, so the caller must
            ' have filled those fields for the line.
            If mintZaikoUp = 1 Then
                If Fnc商品マスター在庫処理(mudtM(intLine), 3) = True Then
                Else
                    FncSITZM_DELETE_Sub = False
                    Exit Function
                End If
            End If
        Else
            FncSITZM_DELETE_Sub = False
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Writes a new slip under a newly numbered SEQ. It inserts every mudtM entry with intchkDelete
    ''' 0, the MKUBN 2 rows and the totals, all in one transaction.
    ''' </summary>
    Public Function FncSITZ_Insert_Syori() As Boolean
        FncSITZ_Insert_Syori = True

        ' Clears the line-to-GYO map so that entries from an earlier run cannot leak into the
        ' MKUBN 2 rows.
        ReDim mintudtGyo(9999)

        '初期設定（Key項目クリア＋初期値設定）
        Sub初期設定()

        '仕入伝票連番（採番処理）
        mobjcommDB.pfcGetSirtzSEQ_999()
        ' The caller's SEQ is always replaced, so an insert never writes into an existing
        ' sequence.
        mudtKey.intSEQ = mobjcommDB.mintSirtzSEQ_999

        'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        subSign_Check()

        ' A failed max-GYO read ends the procedure before any transaction is begun, so there is
        ' nothing to commit or roll back.
        If FncSITZMLast_Gyo_Get() Then
            'TRANSACTION-START
            mtrnOracle = mcnnMate.BeginTransaction
            mobjSyohn.mtrnOracle = mtrnOracle
            mobjHinban.mtrnOracle = mtrnOracle
            mobjTagtr.mtrnOracle = mtrnOracle
            mobjBunpai.mtrnOracle = mtrnOracle
            '
            If FncSITZM_BGyo_Delete() Then
                For intLine As Integer = 1 To mintM_udt_Max
                    ' Entries marked 1 or 2 are skipped, so on a new slip only plain lines are
                    ' written.
                    If mudtM(intLine).intchkDelete = 0 Then
                        mintLast_GYO = mintLast_GYO + 1
                        ' BGYO 0 keeps the row safe from the BGYO purge in later runs.
                        mudtM(intLine).intBGYO = 0
                        '伝票情報（明細）の作成
                        If FncSITZM_Insert_Sub(intLine) Then

                            '仕入明細履歴書き込み処理
                            If Fnc仕入明細履歴_Write_Syori(1, 1, intLine) = True Then
                                ' Stored again after the history write. The value is the same one
                                ' FncSITZM_Insert_Sub already recorded.
                                mintudtGyo(intLine) = mudtM(intLine).intGYO
                            Else
                                FncSITZ_Insert_Syori = False
                                Exit For
                            End If
                        Else
                            FncSITZ_Insert_Syori = False
                            Exit For
                        End If
                    End If

                Next intLine

                If FncSITZ_Insert_Syori Then

                    ' Runs after the main lines, because each extra row takes its GYO from
                    ' mintudtGyo, which the loop above filled.
                    If FncMakeSQL_Insert_Bara() Then

                    Else
                        FncSITZ_Insert_Syori = False
                    End If
                End If
                '

                ''印字済み合計レコード削除
                '
                If FncSITZ_Insert_Syori Then
                    ' Totals are replaced only when at least one detail row was inserted. With no
                    ' inserted line, the slip gets no SITZT rows.
                    If mintIns_Co > 0 Then
                        ' Old totals for this key are physically deleted before the fresh set is
                        ' inserted. This keeps exactly the mudtT rows.
                        If FncSITZT_Delete() Then

                            '合計レコード作成
                            For intLine As Integer = 1 To mintT_udt_Max
                                ' A failed total insert has rolled back, so the loop stops and
                                ' no commit follows.
                                subMakeSQL_Insert_T(intLine)
                                If FncSQL_Write_Exec() Then
                                Else
                                    FncSITZ_Insert_Syori = False
                                    Exit For
                                End If
                            Next intLine
                        Else
                            FncSITZ_Insert_Syori = False
                        End If
                    End If
                End If
            Else
                FncSITZ_Insert_Syori = False
            End If
        Else
            FncSITZ_Insert_Syori = False
        End If
        '
        If FncSITZ_Insert_Syori = True Then
            'TRANSACTION-順C
            'COMMIT
            mtrnOracle.Commit()
            ' The log records the SEQ, slip number, store, person in charge and the count of
            ' inserted lines. Product additions and changes are logged only when nonzero.
            mobjcommDB.psbログ出力("clsSITZ ,仕入登録で仕入伝票を  ,仕入伝票連番 : " & mudtKey.intSEQ & " ,仕入伝票番号 : " & mudtKey.intDENP & " ,仕入店舗 : " & mudtKey.intTENPO & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintIns_Co & " 件追加登録しました。")
            If mintSyohn_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を  ," & mintSyohn_Add & " 件追加登録しました。")
            End If
            If mintSyohn_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Chg & " 件変更登録しました。")
            End If
        End If

    End Function

    ''' <summary>
    ''' Inserts one mudtM line and runs its side effects in order: product master, stock when
    ''' enabled, store-entry date for kinds 1 and 11, then last-purchase data. Each step runs only
    ''' if the earlier ones returned True.
    ''' </summary>
    Public Function FncSITZM_Insert_Sub(ByVal intLine As Integer) As Boolean
        FncSITZM_Insert_Sub = True

        '仕入伝票（明細テーブル）:追加
        subMakeSQL_Insert_M(mudtM(intLine))
        If FncSQL_Write_Exec() Then
            ' Records the GYO actually written for this line, so MKUBN 2 rows that point at this
            ' line inherit it.
            mintudtGyo(intLine) = mudtM(intLine).intGYO         '150308 M明細行番号を保持
            mintIns_Co = mintIns_Co + 1
            ' Product-master work depends on intJAN_Flag. Lines with any other flag pass this step
            ' unchanged.
            If Fnc商品マスター処理(mudtM(intLine)) Then
                If mintZaikoUp = 1 Then
                    If Fnc商品マスター在庫処理(mudtM(intLine), 1) = True Then
                    Else
                        FncSITZM_Insert_Sub = False
                        Exit Function
                    End If
                End If
            Else
                FncSITZM_Insert_Sub = False
                Exit Function
            End If
        Else
            FncSITZM_Insert_Sub = False
            '
            Exit Function
        End If

        '店頭投入日の処理
        If FncSITZM_Insert_Sub AndAlso
            mudtM(intLine).lngJAN > 0 AndAlso
            (mudtKey.intKUBN = 1 Or
            mudtKey.intKUBN = 11) Then
            ' The product helper gets the transaction again here, because the date call may be the
            ' first use of it in this line.
            mobjSyohn.mtrnOracle = mtrnOracle
            ' With the setting off, the slip date S_DATE is passed with code 36. Otherwise both
            ' the delivery date NDATE and S_DATE go to the store-entry-date routine.
            If mintNDATE_To_SSDATE = 0 Then     'OFF
                FncSITZM_Insert_Sub = mobjSyohn.Fnc取引日付_Syori(36, mudtM(intLine).intS_DATE, _
                                                    mintKaisya, mudtKey.intTENPO, mudtM(intLine).lngJAN,
                                                    mintSysDate, mintSystime)
            Else 'NDATE(納期)→商品マスターの新売日(=S_DATE(取引日付))
                FncSITZM_Insert_Sub = mobjSyohn.Fnc店頭投入日_Syori( _
                                                    mudtM(intLine).intNDATE, _
                                                    mudtM(intLine).intS_DATE, _
                                                    mudtKey.intTENPO, _
                                                    mintKaisya, _
                                                    mudtM(intLine).lngJAN)
            End If
        End If

        '最終仕入情報の保持
        If FncSITZM_Insert_Sub Then
            ' Last-purchase data is kept only when the XML setting is 1, for lines with a JAN, no
            ' TOKUBAI value and intERR 0.
            If mobjcommDB.Xml初期設定.Xml最終仕入Set = 1 Then
                ' And is used, not AndAlso, so both tests are always evaluated. Both are plain
                ' comparisons, so the result is the same.
                If mudtM(intLine).lngJAN > 0 And _
                    mudtM(intLine).intTOKUBAI = 0 Then
                    If mudtKey.intKUBN = 1 Or mudtKey.intKUBN = 11 Then
                        If mudtM(intLine).intERR = 0 Then
                            With mobjLastSiire
                                .mtrnOracle = mtrnOracle
                                .mintKAISYA = mintKaisya
                                .mintTENPO = mudtKey.intTENPO
                                .mlngJAN = mudtM(intLine).lngJAN
                                .mintLDATE = mudtM(intLine).intS_DATE
                                .mintSIIRE = mudtM(intLine).intSIIRE
                                .mdecDKIN = mudtM(intLine).decDKIN
                                .mdecDKINS = mudtM(intLine).decDKINS
                                .mdecUKIN = mudtM(intLine).decUKIN
                                .mdecUKINS = mudtM(intLine).decUKINS
                                .mintTNMTNO = mintTNMTNO
                                .mstrPGMID = mstrPGMID
                                FncSITZM_Insert_Sub = .Fnc最終仕入書込み()
                            End With
                        End If
                    End If
                    ' A kind 3 line with NFLAG 1 records the decNN* unit prices instead of the
                    ' line's ordinary prices.
                    If mudtKey.intKUBN = 3 And mudtM(intLine).intNFLAG = 1 Then
                        If mudtM(intLine).intERR = 0 Then
                            With mobjLastSiire
                                .mtrnOracle = mtrnOracle
                                .mintKAISYA = mintKaisya
                                .mintTENPO = mudtKey.intTENPO
                                .mlngJAN = mudtM(intLine).lngJAN
                                .mintLDATE = mudtM(intLine).intS_DATE
                                .mintSIIRE = mudtM(intLine).intSIIRE
                                .mdecDKIN = mudtM(intLine).decNNDKIN
                                .mdecDKINS = mudtM(intLine).decNNDKINS
                                .mdecUKIN = mudtM(intLine).decNNUKIN
                                .mdecUKINS = mudtM(intLine).decNNUKINS
                                .mintTNMTNO = mintTNMTNO
                                .mstrPGMID = mstrPGMID
                                FncSITZM_Insert_Sub = .Fnc最終仕入書込み()
                            End With
                        End If
                    End If
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Applies edits to an existing slip. Each mudtM entry is updated, deleted or inserted
    ''' according to intchkDelete, then the MKUBN 2 rows are handled and the totals are rebuilt, all
    ''' in one transaction.
    ''' </summary>
    Public Function FncSITZ_Update_Syori() As Boolean
        FncSITZ_Update_Syori = True
        ' Resets the line-to-GYO map, here with indexes 0 to 1000 only.
        ReDim mintudtGyo(1000)
        '初期設定（Key項目クリア＋初期値設定）
        Sub初期設定()

        ' MKUBN 2 rows are collected before the transaction and before their BGYO rows are purged.
        ' Their stock can then be reversed after the new rows are posted.
        If mintMate <> 2 And mintZaikoUp = 1 Then
            SubBara_Data_Get()
        End If

        If FncSITZMLast_Gyo_Get() Then
            ' TRANSACTION-START
            mtrnOracle = mcnnMate.BeginTransaction

            'TRANSACTION-SET
            mobjSyohn.mtrnOracle = mtrnOracle
            mobjHinban.mtrnOracle = mtrnOracle
            mobjTagtr.mtrnOracle = mtrnOracle
            mobjBunpai.mtrnOracle = mtrnOracle
            ' Stock, transfer and sales helpers join the transaction too, because a line with
            ' intALL_DKIN_Chg 1 runs the cost-change chain through them.
            mobjZAIT.mtrnOracle = mtrnOracle
            mobjIdot.mtrnOracle = mtrnOracle
            mobjUrtz.mtrnOracle = mtrnOracle

            If FncSITZM_BGyo_Delete() Then
                Dim intHenkou As Integer
                ' The sign is recomputed on every pass. It depends only on mudtKey.intKUBN, so it
                ' stays the same throughout the loop.
                For intChk As Integer = 1 To mintM_udt_Max
                    'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    subSign_Check()
                    If mudtM(intChk).intGYO > 0 Then

                        If mudtM(intChk).intchkDelete = 0 Then             '削除区分
                            mudtM(intChk).intBGYO = 0
                            '仕入伝票（明細テーブル）:更新
                            If FncSITZM_Update_Sub(intChk) Then
                                ' intHenkou is the history PR_TYPE: 2 for update, 3 for delete and
                                ' 1 for insert, all under PR_MODE 2.
                                intHenkou = 2
                                If Fnc仕入明細履歴_Write_Syori(2, intHenkou, intChk) = True Then
                                    mintudtGyo(intChk) = mudtM(intChk).intGYO         '150312 M明細行番号を保持
                                Else
                                    FncSITZ_Update_Syori = False
                                    Exit For
                                End If

                            Else
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If

                        ElseIf mudtM(intChk).intchkDelete = 1 Then             '削除区分
                            '仕入伝票（明細テーブル）:削除
                            If FncSITZM_DELETE_Sub(intChk) Then
                                intHenkou = 3
                                If Fnc仕入明細履歴_Write_Syori(2, intHenkou, intChk) = True Then
                                    mintudtGyo(intChk) = mudtM(intChk).intGYO         '150312 M明細行番号を保持
                                Else
                                    FncSITZ_Update_Syori = False
                                    Exit For
                                End If
                            Else
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If

                        ElseIf mudtM(intChk).intchkDelete = 2 Then             '削除区分
                            mudtM(intChk).intBGYO = 0
                            '仕入伝票（明細テーブル）:追加
                            If FncSITZM_Insert_Sub(intChk) Then
                                intHenkou = 1
                                If Fnc仕入明細履歴_Write_Syori(2, intHenkou, intChk) = True Then
                                    mintudtGyo(intChk) = mudtM(intChk).intGYO         '150312 M明細行番号を保持
                                Else
                                    FncSITZ_Update_Syori = False
                                    Exit For
                                End If
                            Else
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If
                        End If

                    End If

                Next intChk

                ' Extra rows are inserted before the old ones are reversed. With mintZaikoUp 1 the
                ' net stock change is new minus old.
                If FncSITZ_Update_Syori Then
                    If FncMakeSQL_Insert_Bara() = False Then
                        FncSITZ_Update_Syori = False
                        GoTo Chk_skip
                    Else
                        If FncMakeSQL_Delete_Bara() = False Then
                            FncSITZ_Update_Syori = False
                            GoTo Chk_skip
                        End If

                    End If
                End If
' Jump target that skips the remaining MKUBN 2 step once one has failed. The totals block below
' still checks the result flag.
Chk_skip:
                ''印字済み合計レコード削除

                If FncSITZ_Update_Syori Then
                    ' Unlike the insert path, totals are always deleted and rebuilt here, even
                    ' when no detail row changed.
                    If FncSITZT_Delete() Then

                        '合計レコード作成
                        For intLine As Integer = 1 To mintT_udt_Max
                            subMakeSQL_Insert_T(intLine)
                            If FncSQL_Write_Exec() Then
                            Else
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If
                        Next intLine
                    Else
                        FncSITZ_Update_Syori = False
                    End If
                End If
            Else
                FncSITZ_Update_Syori = False   '読込対象データ０件の場合
            End If
        Else
            FncSITZ_Update_Syori = False
        End If
        '
        If FncSITZ_Update_Syori = True Then
            'TRANSACTION-順C
            'COMMIT
            mtrnOracle.Commit()
            ' The log summary reports the insert, update and delete counts kept by the line
            ' helpers during this run.
            mobjcommDB.psbログ出力("clsSITZ 仕入登録  ,仕入伝票連番 : " & mudtKey.intSEQ & " ,仕入伝票番号 : " & mudtKey.intDENP & " ," & mintIns_Co & "件追加登録しました。 ," & mintUpd_Co & "件変更登録しました。 ," & mintDel_Co & "件削除登録しました。")
            If mintSyohn_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を  ," & mintSyohn_Add & " 件追加登録しました。")
            End If
            If mintSyohn_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Chg & " 件変更登録しました。")
            End If
            If mintSyohn_Del <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Del & " 件削除登録しました。")
            End If
        End If

    End Function

    ''' <summary>
    ''' Updates one detail row by key and GYO. The side effects then follow in order: product
    ''' master, stock mode 2, optional cost-change chain, store-entry date and last-purchase data.
    ''' </summary>
    Public Function FncSITZM_Update_Sub(ByVal intLine As Integer) As Boolean
        FncSITZM_Update_Sub = True

        '仕入伝票（明細テーブル）:更新
        subMakeSQL_UpDate_M(intLine)
        If FncSQL_Write_Exec() Then
            mintudtGyo(intLine) = mudtM(intLine).intGYO         '150312 M明細行番号を保持
            mintUpd_Co = mintUpd_Co + 1
            ' The row update comes first, so a failure here leaves the product master and stock
            ' alone, and the row update is rolled back by the caller's abort.
            If Fnc商品マスター処理(mudtM(intLine)) Then
                '商品マスタ(在庫)処理
                If mintZaikoUp = 1 Then
                    If Fnc商品マスター在庫処理(mudtM(intLine), 2) = True Then
                    Else
                        FncSITZM_Update_Sub = False
                        Exit Function
                    End If

                End If
            Else
                FncSITZM_Update_Sub = False
                Exit Function
            End If
        Else
            FncSITZM_Update_Sub = False
            '
            Exit Function
        End If

        ' intALL_DKIN_Chg 1 spreads the new purchase price of the JAN over every record.
        If mudtM(intLine).intALL_DKIN_Chg = 1 Then
            ' The chain's result replaces the flag, so a failure there also skips the date and
            ' last-purchase steps.
            FncSITZM_Update_Sub = FncAll_原価変更処理(mudtM(intLine))
        End If

        Dim intOLD_S_DATE As Integer = mudtM(intLine).intS_DATE
        '店頭投入日の処理
        If FncSITZM_Update_Sub AndAlso
            mudtM(intLine).lngJAN > 0 AndAlso
            (mudtKey.intKUBN = 1 Or
            mudtKey.intKUBN = 11) Then
            mobjSyohn.mtrnOracle = mtrnOracle
            If mintNDATE_To_SSDATE = 0 Then     'OFF
                FncSITZM_Update_Sub = mobjSyohn.Fnc取引日付_Syori(36, mudtM(intLine).intS_DATE, _
                                                     mintKaisya, mudtKey.intTENPO, mudtM(intLine).lngJAN,
                                                     mintSysDate, mintSystime)
            Else 'NDATE(納期)→商品マスターの新売日(=S_DATE(取引日付))
                FncSITZM_Update_Sub = mobjSyohn.Fnc店頭投入日_Syori( _
                                                    mudtM(intLine).intNDATE, _
                                                    mudtM(intLine).intS_DATE, _
                                                    mudtKey.intTENPO, _
                                                    mintKaisya, _
                                                    mudtM(intLine).lngJAN)
            End If

        End If

        '最終仕入情報の保持
        If FncSITZM_Update_Sub Then
            ' The last-purchase rules match FncSITZM_Insert_Sub: XML setting 1, a JAN, TOKUBAI 0
            ' and intERR 0. Kinds 1 and 11 use the ordinary prices; kind 3 with NFLAG 1 uses the
            ' decNN* prices.
            If mobjcommDB.Xml初期設定.Xml最終仕入Set = 1 Then
                If mudtM(intLine).lngJAN > 0 And _
                    mudtM(intLine).intTOKUBAI = 0 Then
                    If mudtKey.intKUBN = 1 Or mudtKey.intKUBN = 11 Then
                        If mudtM(intLine).intERR = 0 Then
                            With mobjLastSiire
                                .mtrnOracle = mtrnOracle
                                .mintKAISYA = mintKaisya
                                .mintTENPO = mudtKey.intTENPO
                                .mlngJAN = mudtM(intLine).lngJAN
                                .mintLDATE = mudtM(intLine).intS_DATE
                                .mintSIIRE = mudtM(intLine).intSIIRE
                                .mdecDKIN = mudtM(intLine).decDKIN
                                .mdecDKINS = mudtM(intLine).decDKINS
                                .mdecUKIN = mudtM(intLine).decUKIN
                                .mdecUKINS = mudtM(intLine).decUKINS
                                .mintTNMTNO = mintTNMTNO
                                .mstrPGMID = mstrPGMID
                                FncSITZM_Update_Sub = .Fnc最終仕入書込み()
                            End With
                        End If
                    End If
                    If mudtKey.intKUBN = 3 And mudtM(intLine).intNFLAG = 1 Then
                        If mudtM(intLine).intERR = 0 Then
                            With mobjLastSiire
                                .mtrnOracle = mtrnOracle
                                .mintKAISYA = mintKaisya
                                .mintTENPO = mudtKey.intTENPO
                                .mlngJAN = mudtM(intLine).lngJAN
                                .mintLDATE = mudtM(intLine).intS_DATE
                                .mintSIIRE = mudtM(intLine).intSIIRE
                                .mdecDKIN = mudtM(intLine).decNNDKIN
                                .mdecDKINS = mudtM(intLine).decNNDKINS
                                .mdecUKIN = mudtM(intLine).decNNUKIN
                                .mdecUKINS = mudtM(intLine).decNNUKINS
                                .mintTNMTNO = mintTNMTNO
                                .mstrPGMID = mstrPGMID
                                FncSITZM_Update_Sub = .Fnc最終仕入書込み()
                            End With
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the product master change chosen by intJAN_Flag. After a successful change it asks
    ''' the product helper to produce its send file. Flags other than 1 and 2 leave the result True.
    ''' </summary>
    Private Function Fnc商品マスター処理(ByVal Item As Data_M) As Boolean

        Fnc商品マスター処理 = True

        Select Case Item.intJAN_Flag
            Case 1 '商品マスター更新
                If Fnc商品マスター_変更(Item) Then
                    Fnc商品マスター処理 = mobjSyohn.Fnc送信商品ファイル処理(1)
                Else
                    Fnc商品マスター処理 = False
                End If
            Case 2 '商品マスター新規
                If Fnc商品マスター_新規(Item) Then
                    Fnc商品マスター処理 = mobjSyohn.Fnc送信商品ファイル処理(1)
                Else
                    Fnc商品マスター処理 = False
                End If
        End Select

    End Function

    ''' <summary>
    ''' Marks a product row deleted by setting its delete date through the helper's update SQL. It
    ''' acts only when intJAN_Flag is above zero.
    ''' </summary>
    Private Function Fnc商品マスター_削除(ByVal Item As Data_M) As Boolean

        Fnc商品マスター_削除 = True

        Dim intTenpo As Integer
        Dim strSQL As String = ""

        ' With the store-level lock setting at 1, product rows live at company level (store 0).
        ' Otherwise they belong to the slip's store.
        If mintSyohnTenpoLock = 1 Then
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        If Item.intJAN_Flag > 0 Then        ''商品マスター登録の為に必要

            With mobjSyohn
                ' Fresh validity flags. The update SQL builder then includes no column unless it
                ' is flagged.
                ReDim .mbln有効(80)

                .sub商品_Clear_All()

                .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
                .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

                With .mudtSYOHN(0)
                    '
                    .mintKaisya = mintKaisya
                    .mintTenpo = intTenpo               '０：会社レベル　それ以外：店舗レベル
                    .mlngCd = Item.lngJAN
                    .mintDelDate = Format(Now, "yyyyMMdd")

                End With

                ' The helper's update builder is used, not its delete builder, so the row stays
                ' and carries a delete date.
                .subSYOHN_UpDate_SQL(strSQL)

                Fnc商品マスター_削除 = mobjSyohn.FncSQL_write_Exec_No(strSQL)
                mintSyohn_Del = mintSyohn_Del + 1
            End With

        End If

    End Function

    ''' <summary>
    ''' Replaces the product master row for the line's JAN. Any existing row at the chosen level is
    ''' deleted, then a complete row is built from the line and inserted.
    ''' </summary>
    Private Function Fnc商品マスター_新規(ByVal Item As Data_M) As Boolean

        Fnc商品マスター_新規 = True

        Dim intTenpo As Integer
        Dim strSQL As String = ""
        ' Colour and size names are cut to 10 Shift_JIS bytes, the same as on the detail rows.
        Dim strCOLONAME As String = Fncバイトカット(Item.strCOLONAME, 10)
        Dim strSIZENAME As String = Fncバイトカット(Item.strSIZENAME, 10)

        If mintSyohnTenpoLock = 1 Then
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        'delete処理
        With mobjSyohn
            .mintKaisya = mintKaisya
            .mintTenpo = intTenpo
            .mlngCd = Item.lngJAN

            ' Deleting first means the insert cannot clash with an existing row for the same key.
            ' Both statements use the product helper's execution path.
            .subSYOHN_Delete_SQL(strSQL)

        End With

        If mobjSyohn.FncSQL_write_Exec_No(strSQL) Then

        Else
            Fnc商品マスター_新規 = False
            Exit Function
        End If

        With mobjSyohn

            .sub商品_Clear_All()

            .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
            .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

            With .mudtSYOHN(0)
                '
                .mintKaisya = mintKaisya
                .mintTenpo = intTenpo           '０：会社レベル　それ以外：店舗レベル
                .mintSIIRE = Item.intSIIRE
                '
                .mlngCd = Item.lngJAN
                .mlngSCd = Item.lngJAN
                .mstrNM = Item.strNAME
                .mintBUMON = Item.intBUMON
                .mintMAKER = Item.intMAKER
                .mstrHINBAN = Item.strHINBAN
                .mstrCOLOR = strCOLONAME
                .mstrSSIZE = strSIZENAME
                ' The sales tax class is fixed at 9 and KINKYU at 2 for masters created from a
                ' slip, whatever the line holds.
                .mintURITAX = 9
                .mintSIRTAX = Item.intSIRTAX
                .mintITAK = Item.intITAK
                .mlngTANTO = mlngTANTO
                .mdecTEIKA = Item.decTEIKA          '定価
                .mdecUKINS = Item.decUKINS
                .mdecUKIN = Item.decUKIN
                .mdecDKINS = Item.decDKINS
                .mdecDKIN = Item.decDKIN
                .mintTNMTNO = mintTNMTNO            '109.端末管理番号
                .mstrPGMID = mstrPGMID                  '109.プログラムＩＤ
                ''
                .mintCOLONO = Item.intCOLONO
                .mintSIZENO = Item.intSIZENO
                .mintKISETU = Item.intKISETU
                .mintGENKA = Item.intGENKA
                .mintPRES = Item.intPRES
                .mintKIKAKCD1 = Item.intKIKAKCD1
                .mintKIKAKCD2 = Item.intKIKAKCD2
                .mintKIKAKCD3 = Item.intKIKAKCD3
                .mintKIKAKCD4 = Item.intKIKAKCD4
                .mintKIKAKCD5 = Item.intKIKAKCD5
                .mintKIKAKCD6 = Item.intKIKAKCD6
                .mintHINKUBN1 = Item.intHINKUBN1
                .mintHINKUBN2 = Item.intHINKUBN2
                .mintKINKYU = 2
                .mintCLASS = Item.intCLASS     '220.マルチベンダー区分
                .mdecIRISUU = Item.decIRISUU     '221.入数
                .mdecYOURYOU = Item.decYOURYOU     '222.容量

            End With

            .subSYOHN_Insert_SQL(strSQL)

            Fnc商品マスター_新規 = mobjSyohn.FncSQL_write_Exec_No(strSQL)
            ' The counter is increased after the insert call whatever that call returned. The
            ' count therefore reports attempts.
            mintSyohn_Add = mintSyohn_Add + 1

        End With

    End Function

    ''' <summary>
    ''' Updates selected columns of the product master row for the line's JAN. Each assigned field
    ''' is paired with a mbln有効 flag, because the helper's update builder includes only flagged
    ''' columns.
    ''' </summary>
    Private Function Fnc商品マスター_変更(ByVal Item As Data_M) As Boolean


        Fnc商品マスター_変更 = True


        Dim intTenpo As Integer
        Dim strSQL As String = ""
        Dim strCOLONAME As String = Fncバイトカット(Item.strCOLONAME, 10)
        Dim strSIZENAME As String = Fncバイトカット(Item.strSIZENAME, 10)


        If mintSyohnTenpoLock = 1 Then
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        With mobjSyohn
            ' Resizing to 81 entries resets every flag to False, so columns left unflagged by
            ' earlier calls are not carried over.
            ReDim .mbln有効(80)

            .sub商品_Clear_All()

            .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
            .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

            With .mudtSYOHN(0)
                '
                .mintKaisya = mintKaisya
                .mintTenpo = intTenpo
                ' The flags are set in the helper's own array, through mobjSyohn inside the nested
                ' With. Assignment order does not matter, because the SQL is built only after all
                ' fields are filled.
                mobjSyohn.mbln有効(32) = True '2009/12/1追加（商品）


                .mintSIIRE = Item.intSIIRE
                '
                .mlngCd = Item.lngJAN
                mobjSyohn.mbln有効(4) = True    '(4)商品ＣＤ


                .mlngSCd = Item.lngJAN
                mobjSyohn.mbln有効(5) = True    '(5)商品ＣＤ本


                .mstrNM = Item.strNAME
                mobjSyohn.mbln有効(8) = True    '(8)商品名



                .mintBUMON = Item.intBUMON
                mobjSyohn.mbln有効(9) = True    '(9)部門


                .mintMAKER = Item.intMAKER
                mobjSyohn.mbln有効(12) = True   '(12)メーカー


                .mstrHINBAN = Item.strHINBAN
                mobjSyohn.mbln有効(13) = True   '(13)品番


                .mstrCOLOR = strCOLONAME
                mobjSyohn.mbln有効(14) = True   '(14)色名


                .mstrSSIZE = strSIZENAME
                mobjSyohn.mbln有効(15) = True   '(15)サイズ名


                ' As in Fnc商品マスター_新規, the sales tax class is forced to 9 on every update from a
                ' slip.
                .mintURITAX = 9
                mobjSyohn.mbln有効(16) = True   '(16)売上税区分


                .mintSIRTAX = Item.intSIRTAX
                mobjSyohn.mbln有効(17) = True   '(17)仕入税区分


                .mintITAK = Item.intITAK
                mobjSyohn.mbln有効(24) = True   '(24)委託区分


                .mlngTANTO = mlngTANTO
                mobjSyohn.mbln有効(30) = True   '(30)担当者

                .mdecTEIKA = Item.decTEIKA
                mobjSyohn.mbln有効(33) = True   '(33)定価額
                .mdecUKINS = Item.decUKINS
                mobjSyohn.mbln有効(34) = True   '(34)売上単価（標準）
                .mdecUKIN = Item.decUKIN    '129.
                mobjSyohn.mbln有効(35) = True   '(35)売上単価
                .mdecDKINS = Item.decDKINS
                mobjSyohn.mbln有効(36) = True   '(36)仕入単価（標準）
                .mdecDKIN = Item.decDKIN    '119.仕入単価（伝票単位）
                .mintTNMTNO = mintTNMTNO            '109.端末管理番号
                .mstrPGMID = mstrPGMID                 '109.プログラムＩＤ
                ''
                mobjSyohn.mbln有効(57) = True   '(57)色№
                .mintCOLONO = Item.intCOLONO
                mobjSyohn.mbln有効(58) = True   '(58)規格№
                .mintSIZENO = Item.intSIZENO
                mobjSyohn.mbln有効(59) = True   '(59)季節
                .mintKISETU = Item.intKISETU
                mobjSyohn.mbln有効(60) = True   '(60)原価
                .mintGENKA = Item.intGENKA
                mobjSyohn.mbln有効(61) = True   '(61)PRES
                .mintPRES = Item.intPRES
                mobjSyohn.mbln有効(62) = True   '(62)部門検索コード１
                .mintKIKAKCD1 = Item.intKIKAKCD1
                mobjSyohn.mbln有効(63) = True   '(63)部門検索コード２
                .mintKIKAKCD2 = Item.intKIKAKCD2
                mobjSyohn.mbln有効(64) = True   '(64)部門検索コード３
                .mintKIKAKCD3 = Item.intKIKAKCD3
                mobjSyohn.mbln有効(65) = True   '(65)部門検索コード４
                .mintKIKAKCD4 = Item.intKIKAKCD4
                mobjSyohn.mbln有効(66) = True   '(66)部門検索コード５
                .mintKIKAKCD5 = Item.intKIKAKCD5
                mobjSyohn.mbln有効(67) = True   '(67)部門検索コード６
                .mintKIKAKCD6 = Item.intKIKAKCD6
                mobjSyohn.mbln有効(68) = True   '(68)部門汎用分類１
                .mintHINKUBN1 = Item.intHINKUBN1
                mobjSyohn.mbln有効(69) = True   '(69)部門汎用分類２
                .mintHINKUBN2 = Item.intHINKUBN2
                mobjSyohn.mbln有効(10) = True        '(10)超売区分
                .mintCLASS = Item.intCLASS     '220.マルチベンダー区分
                mobjSyohn.mbln有効(28) = True        '(28)入数 '2014/06/19
                .mdecIRISUU = Item.decIRISUU     '221.入数
                mobjSyohn.mbln有効(27) = True        '(27)容量 '2014/06/19
                .mdecYOURYOU = Item.decYOURYOU     '222.容量

            End With

            ' Builds the update from the flagged fields of element 0 and runs it through the
            ' helper's execution path.
            .subSYOHN_UpDate_SQL(strSQL)

            Fnc商品マスター_変更 = mobjSyohn.FncSQL_write_Exec_No(strSQL)
            mintSyohn_Chg = mintSyohn_Chg + 1
            '
        End With

    End Function

    ''' <summary>
    ''' Posts a line's stock difference to the product master by mode: 1 adds the new values, 2 adds
    ''' the new values and reverses the old ones, and 3 reverses the old ones only. A line whose
    ''' S_DATE is later than mintSysDate is skipped; both are compared as YYYYMMDD integers.
    ''' </summary>
    Private Function Fnc商品マスター在庫処理(ByVal Item As Data_M, _
                                ByVal intMode As Integer _
                    ) As Boolean
        '
        Fnc商品マスター在庫処理 = True
        '
        If mintSysDate < Item.intS_DATE Then
            '未来の納品のため変更前も変更後も無い
            '処理は行わない
        Else
            Select Case intMode
                Case 1 '追加（新規）
                    Fnc商品マスター在庫処理 = Fnc商品在庫_New(Item)
                Case 2 '変更
                    If Fnc商品在庫_New(Item) Then
                        ' The old values are reversed only when an old JAN was given. A changed
                        ' JAN therefore takes stock out of the old product and puts it into the
                        ' new one.
                        If Item.lngJan_Old > 0 Then
                            Fnc商品マスター在庫処理 = Fnc商品在庫_OLD(Item)   'キー変更した場合は元キーでも在庫減算
                        End If
                    Else
                        Fnc商品マスター在庫処理 = False
                    End If
                Case 3 '削除
                    Fnc商品マスター在庫処理 = Fnc商品在庫_OLD(Item)
            End Select
        End If
        '
    End Function

    '商品マスター在庫処理

    Private Function Fnc商品在庫_New(ByVal Item As Data_M) As Boolean
        ' Adds the line's quantity and amounts, times mintSign, as a stock difference for this
        ' store and JAN. Lines with intERR 99999999 or JAN 0 are skipped and return True.
        Fnc商品在庫_New = True

        If Item.intERR <> 99999999 Then  'ケンム出力有りの場合は読み飛ばし
            If Item.lngJAN > 0 Then
                With mobjSyohn
                    .mintKaisya = mintKaisya
                    .mintTenpo = mudtKey.intTENPO
                    .mlngCd = Item.lngJAN
                    ' Example: quantity 5 on a kind 1 slip adds 5. The same quantity on a kind 2
                    ' slip adds -5.
                    .mdecZKOSU_Sa = Item.decKOSU * mintSign
                    .mdecZDKEI_Sa = Item.decDKEI * mintSign
                    .mdecZUKEI_sa = Item.decUKEI * mintSign
                    Fnc商品在庫_New = .Fnc在庫差分追加()
                End With
            End If
        End If

    End Function

    ''' <summary>
    ''' Reverses earlier stock by adding the old values with the sign flipped. Nothing is done when
    ''' lngJan_Old is 0.
    ''' </summary>
    Private Function Fnc商品在庫_OLD(ByVal Item As Data_M) As Boolean
        Fnc商品在庫_OLD = True

        Dim intSign_W As Integer
        ' Example: an old quantity of 5 on a kind 1 slip becomes -5. On a kind 2 slip the flipped
        ' sign is 1, so the old reduction of 5 is given back.
        intSign_W = mintSign * -1
        If Item.lngJan_Old > 0 Then

            With mobjSyohn
                .mintKaisya = mintKaisya
                .mintTenpo = mudtKey.intTENPO
                .mlngCd = Item.lngJan_Old
                .mdecZKOSU_Sa = Item.decZKOSU_Old * intSign_W
                .mdecZDKEI_Sa = Item.decZDKEI_Old * intSign_W
                .mdecZUKEI_sa = Item.decZUKEI_Old * intSign_W
                Fnc商品在庫_OLD = .Fnc在庫差分追加()
            End With
        End If

    End Function

    ''' <summary>
    ''' Inserts every mudtMB entry as an MKUBN 2 detail row. Where intJAN_Flag is 2, it first copies
    ''' the product row into this store. It then posts the row's stock and stops at the first
    ''' failure.
    ''' </summary>
    Private Function FncMakeSQL_Insert_Bara() As Boolean

        FncMakeSQL_Insert_Bara = True

        For intLine As Integer = 1 To mintMB_udt_Max
            ' The store copy must exist before the detail row refers to it, so it runs before the
            ' insert.
            If mudtMB(intLine).intJAN_Flag = 2 Then
                If FncBARA_Syohn_NEW(0, mudtMB(intLine).lngJAN) Then
                Else
                    FncMakeSQL_Insert_Bara = False
                    Exit For
                End If
            End If

            ' The extra row takes the GYO written for its parent line. A parent that was skipped
            ' leaves 0 in mintudtGyo.
            mudtMB(intLine).intGYO = mintudtGyo(mudtMB(intLine).intLine)
            mudtMB(intLine).intMKUBN = 2
            subMakeSQL_Insert_M(mudtMB(intLine))
            If FncSQL_Write_Exec() Then
                ' Stock is posted for the new extra rows only under the same condition that
                ' gathers the old rows for reversal.
                If mintMate <> 2 And mintZaikoUp = 1 Then
                    If Fnc商品マスター在庫処理(mudtMB(intLine), 1) = True Then
                    Else
                        FncMakeSQL_Insert_Bara = False
                        Exit For
                    End If
                End If
            Else
                FncMakeSQL_Insert_Bara = False
                Exit For
            End If
        Next intLine

    End Function

    ''' <summary>
    ''' Reverses the stock of the MKUBN 2 rows collected by SubBara_Data_Get, using delete mode 3.
    ''' When the condition is off, it returns True without action.
    ''' </summary>
    Private Function FncMakeSQL_Delete_Bara() As Boolean

        FncMakeSQL_Delete_Bara = True

        If mintMate <> 2 And mintZaikoUp = 1 Then

            For intLine As Integer = 1 To mintMBD_udt_Max

                If Fnc商品マスター在庫処理(mudtMBD(intLine), 3) = True Then
                Else
                    FncMakeSQL_Delete_Bara = False
                    Exit For
                End If

            Next intLine

        End If

    End Function

    ''' <summary>
    ''' Collects the live MKUBN 2 rows of the slip into mudtMBD, keeping only the old JAN and the
    ''' amounts, made positive by mintSign. Zero key fields drop out of the filter, as in the other
    ''' readers.
    ''' </summary>
    Private Sub SubBara_Data_Get()

        mintMBD_udt_Max = 0
        ' An array with upper bound -1 is empty. Growing it with ReDim Preserve gives 1-based
        ' entries, with element 0 left unused.
        ReDim mudtMBD(-1)

        mstrSQL = ""

        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "   NVL(JAN     ,0 ) AS JAN    "
        mstrSQL = mstrSQL & "  ,NVL(KOSU    ,0 ) AS KOSU   "
        mstrSQL = mstrSQL & "  ,NVL(DKEI    ,0 ) AS DKEI   "
        mstrSQL = mstrSQL & "  ,NVL(UKEI    ,0 ) AS UKEI   "
        mstrSQL = mstrSQL & " FROM SITZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND  MKUBN   = 2 "
        mstrSQL = mstrSQL & "   AND  DELDATE = 0 "
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL = mstrSQL & " ORDER BY SEQ , GYO "
        '


        ' Stored values carry the sign of the kind. They are held positive, as in mudtM.
        subSign_Check()
        ' When the read fails, the array stays empty and the count stays 0. The delete step then
        ' has nothing to reverse.
        If fncSQL_Read_Exec() Then
            Do Until mdrdMate.Read = False
                mintMBD_udt_Max = mintMBD_udt_Max + 1
                ReDim Preserve mudtMBD(mintMBD_udt_Max)
                With mudtMBD(mintMBD_udt_Max)
                    .lngJan_Old = mdrdMate("JAN")
                    .decZKOSU_Old = CDec(mdrdMate("KOSU")) * mintSign '明細数量
                    .decZDKEI_Old = CDec(mdrdMate("DKEI")) * mintSign '仕入金額
                    .decZUKEI_Old = CDec(mdrdMate("UKEI")) * mintSign
                End With
            Loop
        End If


        '
        mdrdMate.Close()
    End Sub

    ''' <summary>
    ''' Makes this store's product row for a JAN by deleting any existing row and copying the row of
    ''' store intTenpo_S through the helper's store-copy SQL. It then produces the send file. With
    ''' the store-level lock at 1, product rows are company level, so it returns True at once.
    ''' </summary>
    Private Function FncBARA_Syohn_NEW(ByVal intTenpo_S As Integer, _
                                       ByVal lngJAN As Long) As Boolean

        FncBARA_Syohn_NEW = True
        Dim strSQL As String

        If mintSyohnTenpoLock = 1 Then
            Exit Function
        End If

        With mobjSyohn
            .mintKaisya = mintKaisya
            .mintTenpo = mudtKey.intTENPO
            .mintTenpo_S = intTenpo_S
            .mlngCd = lngJAN
            .mintKinkyu = 0
            strSQL = ""
            .subSYOHN_Delete_SQL(strSQL)
            If .FncSQL_write_Exec_No(strSQL) Then
                strSQL = ""
                ' The copy runs only when the delete succeeded, so a stale store row never
                ' survives next to the copy.
                .sub店間コピー_SQL_1(strSQL)
                If .FncSQL_write_Exec_No(strSQL) Then
                    '送信データ作成
                    .sub商品_Clear_All()
                    .mudtSYOHN(0).mintKAISYA = .mintKaisya
                    .mudtSYOHN(0).mintTENPO = .mintTenpo
                    .mudtSYOHN(0).mlngCD = .mlngCd

                    If .Fnc送信商品ファイル処理(1) Then
                    Else
                        FncBARA_Syohn_NEW = False
                    End If
                Else
                    FncBARA_Syohn_NEW = False
                End If
            Else
                FncBARA_Syohn_NEW = False
            End If
        End With

    End Function

    ''' <summary>
    ''' Counts live rows for the key: detail rows with GYO equal to mintGyo and BGYO 0 when
    ''' blnGYO_Chk is True, otherwise total rows. It returns -1 when the query fails.
    ''' </summary>
    Public Function FncSITZ_Check(ByVal blnGYO_Chk As Boolean) As Integer
        '
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) "
        If blnGYO_Chk Then
            mstrSQL = mstrSQL & "  FROM SITZM "
        Else
            mstrSQL = mstrSQL & "  FROM SITZT "
        End If
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        If blnGYO_Chk Then
            mstrSQL = mstrSQL & "   AND GYO  = " & mintGyo
            mstrSQL = mstrSQL & "   AND BGYO = 0 "
        End If
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        '
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read Then
                    ' COUNT(*) always returns one row, so the Else branch giving 0 only covers a
                    ' reader with no row.
                    FncSITZ_Check = .Item(0)
                Else
                    FncSITZ_Check = 0
                End If
            End With

        Else
            FncSITZ_Check = -1
        End If
        '
        mdrdMate.Close()
    End Function

    ''' <summary>
    ''' Counts the distinct SEQ values among live total rows for store, kind and slip number,
    ''' leaving SEQ out of the filter. A result above 1 means the same slip number exists under
    ''' several sequences; -1 means the query failed.
    ''' </summary>
    Public Function FncSITZ_Check_SEQ() As Integer
        '

        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) AS COUNT "
        mstrSQL = mstrSQL & "  FROM ( SELECT SEQ "
        mstrSQL = mstrSQL & "           FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        mstrSQL = mstrSQL & "          GROUP BY SEQ ) "
        '
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read Then
                    FncSITZ_Check_SEQ = .Item("COUNT")
                Else
                    FncSITZ_Check_SEQ = 0
                End If
            End With
        Else
            FncSITZ_Check_SEQ = -1
        End If

        mdrdMate.Close()

    End Function

    ''' <summary>
    ''' Copies the SEQ of the first live total row matching store, kind and slip number into
    ''' mudtKey.intSEQ. It returns False when no row matches or the query fails. Without ORDER BY,
    ''' the row picked among several is not fixed.
    ''' </summary>
    Public Function FncSITZ_SEQ_Get() As Boolean
        FncSITZ_SEQ_Get = True

        mstrSQL = ""

        mstrSQL = mstrSQL & " SELECT NVL(SEQ , 0) AS SEQ  FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        '
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read Then
                    mudtKey.intSEQ = .Item("SEQ")
                    FncSITZ_SEQ_Get = True
                Else
                    FncSITZ_SEQ_Get = False
                End If
            End With
        Else
            FncSITZ_SEQ_Get = False
        End If
        '
        mdrdMate.Close()
    End Function

    ''' <summary>
    ''' Runs the same distinct-SEQ count as FncSITZ_Check_SEQ and returns the count, 0 or -1 on the
    ''' same terms.
    ''' </summary>
    Public Function FncSITZ_Check_SEQ_SDATE() As Integer   '040113,0401123
        '

        mstrSQL = ""

        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) AS COUNT "
        mstrSQL = mstrSQL & "  FROM ( SELECT SEQ "
        mstrSQL = mstrSQL & "           FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        mstrSQL = mstrSQL & "          GROUP BY SEQ ) "
        '
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read Then
                    FncSITZ_Check_SEQ_SDATE = .Item("COUNT")
                Else
                    FncSITZ_Check_SEQ_SDATE = 0
                End If
            End With
        Else
            FncSITZ_Check_SEQ_SDATE = -1
        End If

        mdrdMate.Close()

    End Function

    ''' <summary>
    ''' Reads SEQ and S_DATE of the first matching live total row but copies only SEQ into mudtKey.
    ''' It returns False when nothing matches.
    ''' </summary>
    Public Function FncSITZ_SEQ_Get_SDATE() As Boolean
        FncSITZ_SEQ_Get_SDATE = True

        mstrSQL = ""

        mstrSQL = mstrSQL & " SELECT NVL(SEQ , 0) AS SEQ, NVL(S_DATE , 0) AS S_DATE "
        mstrSQL = mstrSQL & " FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        '
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read Then
                    mudtKey.intSEQ = .Item("SEQ")
                    FncSITZ_SEQ_Get_SDATE = True
                Else
                    FncSITZ_SEQ_Get_SDATE = False
                End If
            End With
        Else
            FncSITZ_SEQ_Get_SDATE = False
        End If
        '
        mdrdMate.Close()
    End Function

    ''' <summary>
    ''' Clears the print flag (DENPR 1 to 0) on live total rows of the company, limited to one
    ''' terminal when int端末No is above zero. This runs in its own transaction.
    ''' </summary>
    Public Function FncSITZ_Update_DENPR(ByVal int端末No As Integer) As Boolean

        FncSITZ_Update_DENPR = True

        '
        mobjcommDB.pfcGetSysdate()
        mintSysDate = mobjcommDB.mintSYSDATE    'SySDATE(YYYYMMDD)
        mintSystime = mobjcommDB.mintSYSDATE_Time    'SySTIME(HHMMSS)
        mstrSQL = ""
        mstrSQL = mstrSQL & " UPDATE SITZT SET "
        mstrSQL = mstrSQL & "  HENDATE = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME = " & mintSystime
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,DENPR   = 0"
        '
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND DENPR   = 1"
        ' A terminal number of 0 or less leaves the filter out, so flagged rows of every terminal
        ' are reset.
        If int端末No > 0 Then
            mstrSQL = mstrSQL & "   AND TNMTNO  = " & int端末No.ToString      '150329
        End If
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        '
        'TRANSACTION-START
        mtrnOracle = mcnnMate.BeginTransaction

        If FncSQL_Write_Exec() Then
            '
            'TRANSACTION-順C
            'COMMIT
            mtrnOracle.Commit()
            mobjcommDB.psbログ出力("clsSITZ ,仕入伝票印刷  ,印字フラグをゼロに更新しました。")
        Else
            FncSITZ_Update_DENPR = False
        End If

    End Function

    '機能：SQL文実行（READ)
    Private Function fncSQL_Read_Exec() As Boolean

        ' Runs mstrSQL as a query and leaves the reader open in mdrdMate for the caller, who must
        ' close it. On error it logs the SQL and returns False.
        Try
            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With

            mdrdMate = mcmdMate.ExecuteReader()
            fncSQL_Read_Exec = True
        Catch objException As Exception
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            fncSQL_Read_Exec = False
        End Try

    End Function

    ''' <summary>
    ''' Same as fncSQL_Read_Exec, but fills the second reader ndrdMate, so a result can be read
    ''' alongside mdrdMate.
    ''' </summary>
    Private Function fncSQL_Read_Exec_N() As Boolean

        Try
            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With

            ndrdMate = mcmdMate.ExecuteReader()
            fncSQL_Read_Exec_N = True
        Catch objException As Exception
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            fncSQL_Read_Exec_N = False
        End Try

    End Function

    '機能：SQL文実行（Insert,Update,Delete)
    Public Function FncSQL_Write_Exec() As Boolean
        ' Executes mstrSQL inside mtrnOracle. Binding the transaction on every call is what puts
        ' each statement of a procedure into the one unit of work.
        Try
            '順番
            'TRANSACTION-SET
            mcmdMate.Transaction = mtrnOracle

            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            mcmdMate.ExecuteNonQuery()
            FncSQL_Write_Exec = True
        Catch objException As Exception
            ' A failing statement rolls back the whole transaction, including all earlier writes
            ' of the procedure. Callers treat False as the end of the run and never commit
            ' afterwards.
            mtrnOracle.Rollback()
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            FncSQL_Write_Exec = False
        End Try

    End Function '台帳アップデート

    ''' <summary>
    ''' Runs any query into a DataTable supplied by the caller and returns the row count, or -1
    ''' after logging a failure. The table is cleared first, so a failed run leaves it empty.
    ''' </summary>
    Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, _
                                  ByRef dtbSITZ As DataTable) As Integer
        Dim objdrdMate As OracleDataReader
        '
        dtbSITZ.Clear()
        '
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            '
            objdrdMate = mcmdMate.ExecuteReader()
            dtbSITZ.Clear()
            dtbSITZ.Load(objdrdMate, LoadOption.OverwriteChanges)

            FncSQL_DataTable_EXEC = dtbSITZ.Rows.Count
        Catch objException As Exception
            mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            FncSQL_DataTable_EXEC = -1
        End Try
        '
    End Function

    ''' <summary>
    ''' Loads the slip's live detail rows into mudtM (BGYO 0, DELDATE 0 or 99999999), with amounts
    ''' made positive by mintSign. It takes store, kind, SEQ, slip number and the CYOUAI value into
    ''' mudtKey from the first row.
    ''' </summary>
    Private Function FncSITZM_Data_Get() As Boolean
        FncSITZM_Data_Get = True
        ''
        mbln単価対応値引 = Fnc単価対応値引_Check()

        ' Sign_Check（取消,返品,値下・減数・売切：マイナス)
        subSign_Check() '
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "   NVL(S_DATE  ,0 ) AS S_DATE "
        mstrSQL = mstrSQL & "  ,NVL(SIIRE   ,0 ) AS SIIRE "
        mstrSQL = mstrSQL & "  ,NVL(DDATE   ,0 ) AS DDATE "
        mstrSQL = mstrSQL & "  ,NVL(TENPO   ,0 ) AS TENPO  "
        mstrSQL = mstrSQL & "  ,NVL(KUBN    ,0 ) AS KUBN   "
        mstrSQL = mstrSQL & "  ,NVL(SIIRE   ,0 ) AS SIIRE  "
        mstrSQL = mstrSQL & "  ,NVL(SEQ     ,0 ) AS SEQ    "
        mstrSQL = mstrSQL & "  ,NVL(DDATE   ,0 ) AS DDATE  "
        mstrSQL = mstrSQL & "  ,NVL(DENP    ,0 ) AS DENP   "
        mstrSQL = mstrSQL & "  ,NVL(MKUBN   ,0 ) AS MKUBN  "
        mstrSQL = mstrSQL & "  ,NVL(GYO     ,0 ) AS GYO    "
        mstrSQL = mstrSQL & "  ,NVL(BGYO    ,0 ) AS BGYO   "
        mstrSQL = mstrSQL & "  ,NVL(TANTO   ,0 ) AS TANTO  "
        mstrSQL = mstrSQL & "  ,NVL(MAKER   ,0 ) AS MAKER  "
        mstrSQL = mstrSQL & "  ,NVL(BUMON   ,0 ) AS BUMON  "
        mstrSQL = mstrSQL & "  ,NVL(JAN     ,0 ) AS JAN    "
        mstrSQL = mstrSQL & "  ,NVL(TOKUBAI ,0 ) AS TOKUBAI"
        mstrSQL = mstrSQL & "  ,NVL(HAHOU   ,0 ) AS HAHOU  "
        mstrSQL = mstrSQL & "  ,NVL(ITAK    ,0 ) AS ITAK   "
        mstrSQL = mstrSQL & "  ,NVL(TAXKUBN ,0 ) AS TAXKUBN"
        mstrSQL = mstrSQL & "  ,NVL(KOSU    ,0 ) AS KOSU   "
        mstrSQL = mstrSQL & "  ,NVL(DKIN    ,0 ) AS DKIN   "
        mstrSQL = mstrSQL & "  ,NVL(DKINS   ,0 ) AS DKINS  "
        mstrSQL = mstrSQL & "  ,NVL(DKINN   ,0 ) AS DKINN  "
        mstrSQL = mstrSQL & "  ,NVL(UKIN    ,0 ) AS UKIN   "
        mstrSQL = mstrSQL & "  ,NVL(UKINS   ,0 ) AS UKINS  "
        mstrSQL = mstrSQL & "  ,NVL(UKINN   ,0 ) AS UKINN  "
        mstrSQL = mstrSQL & "  ,NVL(DKEI    ,0 ) AS DKEI   "
        mstrSQL = mstrSQL & "  ,NVL(DKEIS   ,0 ) AS DKEIS  "
        mstrSQL = mstrSQL & "  ,NVL(DKEIN   ,0 ) AS DKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(UKEI    ,0 ) AS UKEI   "
        mstrSQL = mstrSQL & "  ,NVL(UKEIS   ,0 ) AS UKEIS  "
        mstrSQL = mstrSQL & "  ,NVL(UKEIN   ,0 ) AS UKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(ZKOSIN  ,0 ) AS ZKOSIN "
        mstrSQL = mstrSQL & "  ,NVL(HINBAN  ,0 ) AS HINBAN "
        mstrSQL = mstrSQL & "  ,NVL(COLONO  ,0 ) AS COLONO "
        mstrSQL = mstrSQL & "  ,NVL(SIZENO  ,0 ) AS SIZENO "
        mstrSQL = mstrSQL & "  ,NVL(KISETU  ,0 ) AS KISETU "
        mstrSQL = mstrSQL & "  ,NVL(KKEI    ,0 ) AS KKEI   "
        mstrSQL = mstrSQL & "  ,NVL(KKEIS   ,0 ) AS KKEIS  "
        mstrSQL = mstrSQL & "  ,NVL(KKEIN   ,0 ) AS KKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(PKEIN   ,0 ) AS PKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(NDATE   ,0 ) AS NDATE  "
        mstrSQL = mstrSQL & "  ,NVL(HSDATE  ,0 ) AS HSDATE "  '移動依頼関連項目     
        mstrSQL = mstrSQL & "  ,NVL(HDENP   ,0 ) AS HDENP  "  '移動依頼関連項目     
        mstrSQL = mstrSQL & "  ,NVL(HGYO    ,0 ) AS HGYO   "  '移動依頼関連項目     
        mstrSQL = mstrSQL & "  ,NVL(MGYO    ,0 ) AS MGYO   " '150308 M明細行番号
        mstrSQL = mstrSQL & "  ,NVL(CYOUAI  ,0 ) AS CYOUAI "
        mstrSQL = mstrSQL & "  ,NVL(DELDATE ,0 ) AS DELDATE " 'S-MSG入力異常　フラグ+ 150415
        mstrSQL = mstrSQL & "  ,NVL(SSIZE      , ' ') AS SSIZE " 'S-MSG入力異常　フラグ+ 150415
        mstrSQL = mstrSQL & "  ,NVL(COLOR      , ' ') AS COLOR " 'S-MSG入力異常　フラグ+ 150415
        mstrSQL = mstrSQL & "  ,NVL(MPOS    ,0 ) AS MPOS    "
        mstrSQL = mstrSQL & "  ,NVL(SIZEPAT ,0 ) AS SIZEPAT "
        ' NFLAG is selected only when SITZN exists, matching the insert and update builders.
        If mbln単価対応値引 = True Then
            mstrSQL = mstrSQL & "  ,NVL(NFLAG   ,0 ) AS NFLAG   "
        End If
        '
        mstrSQL = mstrSQL & " FROM SITZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        ' Rows with BGYO above zero are left out, since each write procedure purges them anyway.
        mstrSQL = mstrSQL & "   AND BGYO    = 0 "
        ' Rows marked 99999999 are still loaded, so flagged lines can be shown and corrected.
        ' Logically deleted rows carry a real date and are excluded.
        mstrSQL = mstrSQL & "   AND ( DELDATE = 0 OR DELDATE = 99999999 )"
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If

        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If

        ' Ordering by MGYO before GYO keeps lines in their M-line order inside a sequence.
        mstrSQL = mstrSQL & " ORDER BY SEQ , MGYO, GYO "
        '
        If fncSQL_Read_Exec() = True Then
            mintMax = 0
            ' Starts from an empty array, so a query returning no rows leaves mudtM empty and
            ' mintMax 0, and still returns True.
            ReDim mudtM(-1)
            Do While mdrdMate.Read = True
                mintMax = mintMax + 1
                ReDim Preserve mudtM(mintMax)
                ' Key fields come from the first row only. With a partial key, rows of several
                ' slips may follow under that first slip's key.
                If mintMax = 1 Then
                    mudtKey.intTENPO = mdrdMate("TENPO")
                    mudtKey.intKUBN = mdrdMate("KUBN")
                    mudtM(mintMax).intSIIRE = mdrdMate("SIIRE")
                    '
                    mudtKey.intSEQ = mdrdMate("SEQ")
                    mudtKey.intDENP = mdrdMate("DENP")
                    mudtKey.intCYOUAI = mdrdMate("CYOUAI") '101105
                End If
                '
                ' Sign_Check（取消,返品,値下・減数・売切：マイナス)
                subSign_Check() '
                With mudtM(mintMax)
                    .intSIIRE = mdrdMate("SIIRE")
                    .intS_DATE = mdrdMate("S_DATE")
                    .intDDATE = mdrdMate("DDATE")
                    .intMKUBN = mdrdMate("MKUBN")
                    .intGYO = mdrdMate("GYO")
                    .intBGYO = mdrdMate("BGYO")
                    .lngTANTO = mdrdMate("TANTO")
                    .intMAKER = mdrdMate("MAKER")
                    .intBUMON = mdrdMate("BUMON")
                    .lngJAN = mdrdMate("JAN")
                    .intTOKUBAI = mdrdMate("TOKUBAI")
                    .intHAHOU = mdrdMate("HAHOU")
                    .intITAK = mdrdMate("ITAK")
                    .intTAXKUBN = mdrdMate("TAXKUBN")
                    ' Example: on a kind 2 slip a stored KOSU of -4 is held as 4. The writers
                    ' multiply by mintSign again and store -4.
                    .decKOSU = CDec(mdrdMate("KOSU")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decDKIN = mdrdMate("DKIN")  ''仕入単価（伝票単位） 2007/09/28
                    .decDKINS = mdrdMate("DKINS")  ''仕入単価（伝票単位） 2007/09/28
                    .decDKINN = mdrdMate("DKINN")  ''仕入単価（伝票単位） 2007/09/28
                    .decUKIN = mdrdMate("UKIN")
                    .decUKINS = mdrdMate("UKINS")
                    .decUKINN = mdrdMate("UKINN")
                    .decDKEI = CDec(mdrdMate("DKEI")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decDKEIS = CDec(mdrdMate("DKEIS")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decDKEIN = CDec(mdrdMate("DKEIN")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decUKEI = CDec(mdrdMate("UKEI")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decUKEIS = CDec(mdrdMate("UKEIS")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decUKEIN = CDec(mdrdMate("UKEIN")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .intZKOSIN = mdrdMate("ZKOSIN")
                    .strHINBAN = mdrdMate("HINBAN")
                    .intCOLONO = mdrdMate("COLONO")
                    .intSIZENO = mdrdMate("SIZENO")
                    .intKISETU = mdrdMate("KISETU")  '120826 
                    .decKKEI = CDec(mdrdMate("KKEI")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decKKEIS = CDec(mdrdMate("KKEIS")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decKKEIN = CDec(mdrdMate("KKEIN")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .decPKEIN = CDec(mdrdMate("PKEIN")) * mintSign 'Sign-Check（取消,返品,値下・減数・売切：マイナス)
                    .intNDATE = mdrdMate("NDATE")            '納期
                    .intHSDate = mdrdMate("HSDATE")            '移動依頼関連項目
                    .intHDenp = mdrdMate("HDENP")            '移動依頼関連項目
                    .intHGyo = mdrdMate("HGYO")            '移動依頼関連項目
                    .intMGyo = mdrdMate("MGYO")            '150308 M明細行番号
                    .intERR = mdrdMate("DELDATE")            'DELDATE>0のケース 1:Ccode error
                    '                                             5:マスタ新規作成エラー

                    .strCOLONAME = mdrdMate("COLOR")            '150312
                    .strSIZENAME = mdrdMate("SSIZE")
                    .intMPOS = mdrdMate("MPOS")
                    .intSIZEPAT = mdrdMate("SIZEPAT")

                End With
            Loop
            '
            FncSITZM_Data_Get = True
        Else
            FncSITZM_Data_Get = False
        End If
        '
        mdrdMate.Close()
    End Function

    ''' <summary>
    ''' Reads the highest GYO among BGYO 0 rows for store and SEQ into mintLast_GYO. An empty slip
    ''' gives 0.
    ''' </summary>
    Private Function FncSITZMLast_Gyo_Get() As Boolean
        FncSITZMLast_Gyo_Get = True
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    MAX(NVL(GYO ,0 )) AS GYO"
        mstrSQL = mstrSQL & "   FROM SITZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If
        mstrSQL = mstrSQL & "   AND BGYO    = 0 "
        '
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read Then
                    ' MAX over no rows yields one NULL row, not zero rows, so the NULL must be
                    ' caught here.
                    If IsDBNull(.Item("GYO")) Then
                        mintLast_GYO = 0
                    Else
                        mintLast_GYO = .Item("GYO")
                    End If
                Else
                    mintLast_GYO = 0
                End If
            End With
            '
            FncSITZMLast_Gyo_Get = True
        Else
            FncSITZMLast_Gyo_Get = False
        End If

        mdrdMate.Close()

    End Function

    ''' <summary>
    ''' Physically deletes the slip's rows with BGYO above zero. A zero key field widens the delete
    ''' to every store, kind or SEQ of the company.
    ''' </summary>
    Private Function FncSITZM_BGyo_Delete() As Boolean
        FncSITZM_BGyo_Delete = True
        '
        mstrSQL = "DELETE  FROM  SITZM "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If
        mstrSQL = mstrSQL & "   AND BGYO    > 0 "
        If FncSQL_Write_Exec() Then

        Else
            FncSITZM_BGyo_Delete = False
        End If
        '
    End Function

    ''' <summary>
    ''' Builds the detail INSERT for one line into mstrSQL. The caller executes it. Item is a copy,
    ''' so the cost-total override below does not reach the array.
    ''' </summary>
    Private Sub subMakeSQL_Insert_M(ByVal Item As Data_M)
        'SJISのバイト配列化
        Dim strSSIZE As String = ""
        Dim strCOLOR As String = ""

        strCOLOR = Fncバイトカット(Item.strCOLONAME, 10)
        strSSIZE = Fncバイトカット(Item.strSIZENAME, 10)
        ' Below mode 2, the cost totals KKEI, KKEIS and KKEIN are taken from the purchase totals
        ' DKEI, DKEIS and DKEIN.
        If mintMate < 2 Then
            Item.decKKEI = Item.decDKEI
            Item.decKKEIS = Item.decDKEIS
            Item.decKKEIN = Item.decDKEIN
        End If
        '
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT   INTO  SITZM  ( "
        mstrSQL = mstrSQL & "  KAISYA    "
        mstrSQL = mstrSQL & " ,S_DATE    "
        mstrSQL = mstrSQL & " ,TENPO     "
        mstrSQL = mstrSQL & " ,KUBN      "
        mstrSQL = mstrSQL & " ,SIIRE     "
        mstrSQL = mstrSQL & " ,SEQ       "
        mstrSQL = mstrSQL & " ,DDATE     "
        mstrSQL = mstrSQL & " ,DENP      "
        mstrSQL = mstrSQL & " ,MKUBN     "
        mstrSQL = mstrSQL & " ,GYO     "
        mstrSQL = mstrSQL & " ,BGYO    "
        mstrSQL = mstrSQL & " ,TANTO   "
        mstrSQL = mstrSQL & " ,MAKER   "
        mstrSQL = mstrSQL & " ,BUMON   "
        mstrSQL = mstrSQL & " ,JAN     "
        mstrSQL = mstrSQL & " ,TOKUBAI "
        mstrSQL = mstrSQL & " ,HAHOU   "
        mstrSQL = mstrSQL & " ,ITAK    "
        mstrSQL = mstrSQL & " ,TAXKUBN "
        mstrSQL = mstrSQL & " ,KOSU    "
        mstrSQL = mstrSQL & " ,DKIN    "
        mstrSQL = mstrSQL & " ,DKINS   "
        mstrSQL = mstrSQL & " ,DKINN   "
        mstrSQL = mstrSQL & " ,UKIN    "
        mstrSQL = mstrSQL & " ,UKINS   "
        mstrSQL = mstrSQL & " ,UKINN   "
        mstrSQL = mstrSQL & " ,DKEI    "
        mstrSQL = mstrSQL & " ,DKEIS   "
        mstrSQL = mstrSQL & " ,DKEIN   "
        mstrSQL = mstrSQL & " ,UKEI    "
        mstrSQL = mstrSQL & " ,UKEIS   "
        mstrSQL = mstrSQL & " ,UKEIN   "
        mstrSQL = mstrSQL & " ,ZKOSIN  "
        mstrSQL = mstrSQL & " ,SETDATE "
        mstrSQL = mstrSQL & " ,HENDATE "
        mstrSQL = mstrSQL & " ,DELDATE "
        mstrSQL = mstrSQL & " ,KOSDATE "
        mstrSQL = mstrSQL & " ,KOSTIME "
        mstrSQL = mstrSQL & " ,TNMTNO  "
        mstrSQL = mstrSQL & " ,PGMID   "
        mstrSQL = mstrSQL & " ,HINBAN "
        mstrSQL = mstrSQL & " ,COLONO "
        mstrSQL = mstrSQL & " ,SIZENO "
        mstrSQL = mstrSQL & " ,KISETU "
        mstrSQL = mstrSQL & " ,KKEI   " '140407 S原単価
        mstrSQL = mstrSQL & " ,KKEIS  " '140407 S原単価(伝票単位）
        mstrSQL = mstrSQL & " ,KKEIN  " '140407 S原単価(伝票単位）
        mstrSQL = mstrSQL & " ,PKEIN  " '140407 S粗利額
        mstrSQL = mstrSQL & " ,NDATE  " '納期
        mstrSQL = mstrSQL & " ,HSDATE " '移動依頼関連項目
        mstrSQL = mstrSQL & " ,HDENP  " '移動依頼関連項目
        mstrSQL = mstrSQL & " ,HGYO   " '移動依頼関連項目
        mstrSQL = mstrSQL & " ,MGYO   " '150308 M明細行番号
        mstrSQL = mstrSQL & " ,CYOUAI "
        mstrSQL = mstrSQL & "  ,SSIZE "
        mstrSQL = mstrSQL & "  ,COLOR "
        mstrSQL = mstrSQL & "  ,MPOS  "
        mstrSQL = mstrSQL & "  ,SIZEPAT "
        If mbln単価対応値引 = True Then
            mstrSQL = mstrSQL & "  ,NFLAG   "
        End If
        mstrSQL = mstrSQL & "     )  VALUES (  "
        mstrSQL = mstrSQL & "   " & mintKaisya
        mstrSQL = mstrSQL & " , " & Item.intS_DATE
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN
        mstrSQL = mstrSQL & " , " & Item.intSIIRE
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ            '100305
        mstrSQL = mstrSQL & " , " & Item.intDDATE

        mstrSQL = mstrSQL & " , " & mudtKey.intDENP
        mstrSQL = mstrSQL & " ," & Item.intMKUBN
        mstrSQL = mstrSQL & " ," & Item.intGYO
        mstrSQL = mstrSQL & " ," & Item.intBGYO
        mstrSQL = mstrSQL & " ," & mlngTANTO
        mstrSQL = mstrSQL & " ," & Item.intMAKER
        mstrSQL = mstrSQL & " ," & Item.intBUMON
        mstrSQL = mstrSQL & " ," & Item.lngJAN
        mstrSQL = mstrSQL & " ," & Item.intTOKUBAI
        mstrSQL = mstrSQL & " ," & Item.intHAHOU
        mstrSQL = mstrSQL & " ," & Item.intITAK
        mstrSQL = mstrSQL & " ," & Item.intTAXKUBN
        ' Quantities and amounts are multiplied by mintSign. Unit prices are written unsigned.
        mstrSQL = mstrSQL & " ," & Item.decKOSU * mintSign
        mstrSQL = mstrSQL & " ," & Item.decDKIN
        mstrSQL = mstrSQL & " ," & Item.decDKINS
        mstrSQL = mstrSQL & " ," & Item.decDKINN
        mstrSQL = mstrSQL & " ," & Item.decUKIN
        mstrSQL = mstrSQL & " ," & Item.decUKINS
        mstrSQL = mstrSQL & " ," & Item.decUKINN
        mstrSQL = mstrSQL & " ," & Item.decDKEI * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ," & Item.decDKEIS * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ," & Item.decDKEIN * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ," & Item.decUKEI * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ," & Item.decUKEIS * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ," & Item.decUKEIN * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ," & Item.intZKOSIN

        mstrSQL = mstrSQL & " , " & mintSysDate
        ' HENDATE starts at 0 on a new row. The update and cost-change SQL set it later.
        mstrSQL = mstrSQL & " , 0 "     'mintSysDate
        ' DELDATE takes intERR, so 0 makes a live row and 99999999 a flagged one.
        mstrSQL = mstrSQL & " ,  " & Item.intERR    '
        mstrSQL = mstrSQL & " , " & mintSysDate
        mstrSQL = mstrSQL & " , " & mintSystime
        mstrSQL = mstrSQL & " , " & mintTNMTNO
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"      '101105
        mstrSQL = mstrSQL & " ,  '" & Replace(Item.strHINBAN, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,  " & Item.intCOLONO
        mstrSQL = mstrSQL & " ,  " & Item.intSIZENO
        mstrSQL = mstrSQL & " ,  " & Item.intKISETU
        mstrSQL = mstrSQL & " ,  " & Item.decKKEI * mintSign    'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ,  " & Item.decKKEIS * mintSign    'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ,  " & Item.decKKEIN * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ,  " & Item.decPKEIN * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
        mstrSQL = mstrSQL & " ,  " & Item.intNDATE
        mstrSQL = mstrSQL & " ,  " & Item.intHSDate
        mstrSQL = mstrSQL & " ,  " & Item.intHDenp
        mstrSQL = mstrSQL & " ,  " & Item.intHGyo
        mstrSQL = mstrSQL & " ,  " & Item.intMGyo
        mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI
        mstrSQL = mstrSQL & " ,'" & Replace(strSSIZE, "'", "''") & "'"

        mstrSQL = mstrSQL & " ,'" & Replace(strCOLOR, "'", "''") & "'"

        mstrSQL = mstrSQL & " ,  " & Item.intMPOS
        mstrSQL = mstrSQL & " ,  " & Item.intSIZEPAT

        If mbln単価対応値引 = True Then
            mstrSQL = mstrSQL & " ,  " & Item.intNFLAG
        End If

        mstrSQL = mstrSQL & "     ) "
        '
    End Sub

    ''' <summary>
    ''' Builds the UPDATE for mudtM(intLine), matched by key and GYO, into mstrSQL. Unlike the
    ''' insert builder it writes through the array, so the cost override below stays in mudtM.
    ''' </summary>
    Private Sub subMakeSQL_UpDate_M(ByVal intLine As Integer)
        'SJISのバイト配列化
        Dim strSSIZE As String = ""
        Dim strCOLOR As String = ""

        strCOLOR = Fncバイトカット(mudtM(intLine).strCOLONAME, 10)
        strSSIZE = Fncバイトカット(mudtM(intLine).strSIZENAME, 10)


        With mudtM(intLine)
            ' The cost totals copied here are the values the history row for this line will also
            ' see.
            If mintMate < 2 Then
                .decKKEI = .decDKEI '140407 
                .decKKEIS = .decDKEIS  '140407 
                .decKKEIN = .decDKEIN  '140407 
            End If
            '
            mstrSQL = " UPDATE SITZM SET "
            mstrSQL = mstrSQL & "  MKUBN      = " & .intMKUBN
            mstrSQL = mstrSQL & " ,BGYO       = " & .intBGYO
            mstrSQL = mstrSQL & " ,TANTO      = " & mlngTANTO
            mstrSQL = mstrSQL & " ,MAKER      = " & .intMAKER
            mstrSQL = mstrSQL & " ,BUMON      = " & .intBUMON
            mstrSQL = mstrSQL & " ,JAN        = " & .lngJAN
            mstrSQL = mstrSQL & " ,TOKUBAI    = " & .intTOKUBAI
            mstrSQL = mstrSQL & " ,HAHOU      = " & .intHAHOU
            mstrSQL = mstrSQL & " ,ITAK       = " & .intITAK
            mstrSQL = mstrSQL & " ,TAXKUBN    = " & .intTAXKUBN
            mstrSQL = mstrSQL & " ,KOSU       = " & .decKOSU * mintSign      'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,DKIN       = " & .decDKIN                 '119.仕入単価（伝票単位）
            mstrSQL = mstrSQL & " ,DKINS      = " & .decDKINS                '119.仕入単価（伝票単位）
            mstrSQL = mstrSQL & " ,DKINN      = " & .decDKINN                '119.仕入単価（伝票単位）
            mstrSQL = mstrSQL & " ,UKIN       = " & .decUKIN                 '129.売上単価（伝票単位）
            mstrSQL = mstrSQL & " ,UKINS      = " & .decUKINS                '129.売上単価（伝票単位）
            mstrSQL = mstrSQL & " ,UKINN      = " & .decUKINN                '129.売上単価（伝票単位）
            mstrSQL = mstrSQL & " ,DKEI       = " & .decDKEI * mintSign      'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,DKEIS      = " & .decDKEIS * mintSign     'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,DKEIN      = " & .decDKEIN * mintSign     'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,UKEI       = " & .decUKEI * mintSign      'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,UKEIS      = " & .decUKEIS * mintSign     'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,UKEIN      = " & .decUKEIN * mintSign     'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,ZKOSIN     = " & .intZKOSIN

            mstrSQL = mstrSQL & " ,HENDATE    = " & mintSysDate
            mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
            mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
            mstrSQL = mstrSQL & " ,PGMID      = '" & Replace(mstrPGMID, "'", "''") & "'"      '101105

            mstrSQL = mstrSQL & "  ,HINBAN    = '" & Replace(.strHINBAN, "'", "''") & "'"
            mstrSQL = mstrSQL & "  ,COLONO    = " & .intCOLONO
            mstrSQL = mstrSQL & "  ,SIZENO    = " & .intSIZENO
            mstrSQL = mstrSQL & "  ,KISETU    = " & .intKISETU
            mstrSQL = mstrSQL & "  ,KKEI      = " & .decKKEI * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & "  ,KKEIS     = " & .decKKEIS * mintSign    'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & "  ,KKEIN     = " & .decKKEIN * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & "  ,PKEIN     = " & .decPKEIN * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & "  ,NDATE     = " & .intNDATE      '納期
            mstrSQL = mstrSQL & "  ,HSDATE    = " & .intHSDate      '移動依頼関連項目
            mstrSQL = mstrSQL & "  ,HDENP     = " & .intHDenp      '移動依頼関連項目
            mstrSQL = mstrSQL & "  ,HGYO      = " & .intHGyo      '移動依頼関連項目
            mstrSQL = mstrSQL & "  ,MGYO      = " & .intMGyo      '150308 M明細行番号
            mstrSQL = mstrSQL & "  ,CYOUAI     = " & mudtKey.intCYOUAI
            ' DELDATE is rewritten from intERR, so an edit can flag a row with 99999999 or clear
            ' the flag back to 0.
            mstrSQL = mstrSQL & " ,DELDATE = " & .intERR

            mstrSQL = mstrSQL & "  ,DDATE  = " & .intDDATE
            mstrSQL = mstrSQL & "  ,DENP   = " & mudtKey.intDENP

            mstrSQL = mstrSQL & "  ,MPOS      = " & .intMPOS
            mstrSQL = mstrSQL & "  ,SIZEPAT   = " & .intSIZEPAT
            If mbln単価対応値引 = True Then
                mstrSQL = mstrSQL & "  ,NFLAG     = " & .intNFLAG
            End If
            mstrSQL = mstrSQL & " ,SIIRE  = " & .intSIIRE
            mstrSQL = mstrSQL & " ,S_DATE = " & .intS_DATE

            mstrSQL = mstrSQL & " ,SSIZE    = '" & Replace(strSSIZE, "'", "''") & "'"
            mstrSQL = mstrSQL & " ,COLOR    = '" & Replace(strCOLOR, "'", "''") & "'"

            mstrSQL = mstrSQL & " WHERE "
            mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
            mstrSQL = mstrSQL & "   AND GYO    = " & mudtM(intLine).intGYO
            ' Only live or flagged rows are updated. A logically deleted row no longer matches.
            mstrSQL = mstrSQL & "   AND DELDATE IN ( 0 , 99999999 ) "
        End With
    End Sub

    ''' <summary>
    ''' Builds a logical delete: DELDATE and KOSDATE get today, and KUBN gets 80 added. With
    ''' blnGYO_Delete False, every live line of the SEQ is matched.
    ''' </summary>
    Private Sub subMakeSQL_Delete_M(ByVal blnGYO_Delete As Boolean, _
                                    ByVal intLine As Integer _
                        )
        mstrSQL = " UPDATE SITZM SET "
        mstrSQL = mstrSQL & "  DELDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
        ' Example: a kind 1 line becomes kind 81 and a kind 2 line becomes 82. The WHERE clause
        ' still matches the original kind.
        mstrSQL = mstrSQL & " ,KUBN       = " & mudtKey.intKUBN + 80   '[80.削除][81.不正伝票]
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN    '110422
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        If blnGYO_Delete Then
            mstrSQL = mstrSQL & "  AND GYO  = " & mudtM(intLine).intGYO
        End If
        mstrSQL = mstrSQL & "  AND DELDATE IN ( 0 , 99999999 ) "    '110422

    End Sub

    ''' <summary>
    ''' Loads live total rows for the key into mudtT, with amounts made positive by mintSign, in SEQ
    ''' and GYO order. A query with no rows leaves mudtT empty and returns True.
    ''' </summary>
    Private Function FncSITZT_Data_Get() As Boolean
        FncSITZT_Data_Get = True
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "  NVL(S_DATE           , 0  ) AS  S_DATE        "
        mstrSQL = mstrSQL & " ,NVL(SIIRE            , 0  ) AS  SIIRE         "
        mstrSQL = mstrSQL & "  ,NVL(DDATE           , 0 ) AS DDATE "
        mstrSQL = mstrSQL & " ,NVL(TENPO            , 0  ) AS  TENPO         "
        mstrSQL = mstrSQL & " ,NVL(KUBN             , 0  ) AS  KUBN          "
        mstrSQL = mstrSQL & " ,NVL(SIIRE            , 0  ) AS  SIIRE         "
        mstrSQL = mstrSQL & " ,NVL(SEQ              , 0  ) AS  SEQ           "
        mstrSQL = mstrSQL & " ,NVL(DDATE            , 0  ) AS  DDATE         "
        mstrSQL = mstrSQL & " ,NVL(DENP             , 0  ) AS  DENP          "
        mstrSQL = mstrSQL & " ,NVL(GYO              , 0  ) AS  GYO           "
        mstrSQL = mstrSQL & " ,NVL(TANTO            , 0  ) AS  TANTO         "
        mstrSQL = mstrSQL & " ,NVL(TKOSU            , 0  ) AS  TKOSU         "
        mstrSQL = mstrSQL & " ,NVL(TDKEI            , 0  ) AS  TDKEI         "
        mstrSQL = mstrSQL & " ,NVL(TDKEIS           , 0  ) AS  TDKEIS        "
        mstrSQL = mstrSQL & " ,NVL(TDKEIN           , 0  ) AS  TDKEIN        "
        mstrSQL = mstrSQL & " ,NVL(TUKEI            , 0  ) AS  TUKEI         "
        mstrSQL = mstrSQL & " ,NVL(TUKEIS           , 0  ) AS  TUKEIS        "
        mstrSQL = mstrSQL & " ,NVL(TUKEIN           , 0  ) AS  TUKEIN        "
        mstrSQL = mstrSQL & " ,NVL(SZEI_TAISYO_D    , 0  ) AS  SZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,NVL(SZEI_TAISYO_U    , 0  ) AS  SZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NVL(UZEI_TAISYO_D    , 0  ) AS  UZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,NVL(UZEI_TAISYO_U    , 0  ) AS  UZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NVL(HZEI_TAISYO_D    , 0  ) AS  HZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,NVL(HZEI_TAISYO_U    , 0  ) AS  HZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NVL(NEBIKI           , 0  ) AS  NEBIKI        "
        mstrSQL = mstrSQL & " ,NVL(SORYO            , 0  ) AS  SORYO         "
        mstrSQL = mstrSQL & " ,NVL(TAXKIN           , 0  ) AS  TAXKIN        "
        mstrSQL = mstrSQL & " ,NVL(ITAK             , 0  ) AS  ITAK          "
        mstrSQL = mstrSQL & " ,NVL(SKEI             , 0  ) AS  SKEI          "
        mstrSQL = mstrSQL & " ,NVL(TEGATA           , 0  ) AS  TEGATA        "
        mstrSQL = mstrSQL & " ,NVL(TEDATE           , 0  ) AS  TEDATE        "
        mstrSQL = mstrSQL & " ,NVL(TESURYO          , 0  ) AS  TESURYO       "
        mstrSQL = mstrSQL & " ,NVL(ZAN              , 0  ) AS  ZAN           "
        mstrSQL = mstrSQL & " ,NVL(MEMO             , ' ') AS  MEMO          "
        mstrSQL = mstrSQL & " ,NVL(DENPR            , 0  ) AS  DENPR         "
        '110310
        mstrSQL = mstrSQL & " ,NVL(TKKEI            , 0  ) AS  TKKEI         "
        mstrSQL = mstrSQL & " ,NVL(TKKEIS           , 0  ) AS  TKKEIS        "
        mstrSQL = mstrSQL & " ,NVL(TKKEIN           , 0  ) AS  TKKEIN        "
        mstrSQL = mstrSQL & " ,NVL(TPKEIN           , 0  ) AS  TPKEIN        "
        mstrSQL = mstrSQL & " ,NVL(SZEI_TAISYO_K    , 0  ) AS  SZEI_TAISYO_K "
        mstrSQL = mstrSQL & " ,NVL(TAXKKIN          , 0  ) AS  TAXKKIN       "
        mstrSQL = mstrSQL & " ,NVL(CYOUAI           , 0  ) AS  CYOUAI        "

        mstrSQL = mstrSQL & "   FROM SITZT "
        mstrSQL = mstrSQL & "  WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If

        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If

        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If

        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If

        mstrSQL = mstrSQL & " ORDER BY SEQ , GYO "
        '
        If fncSQL_Read_Exec() = True Then
            mintMax = 0
            ReDim mudtT(-1)
            Do While mdrdMate.Read = True
                mintMax = mintMax + 1
                ReDim Preserve mudtT(mintMax)
                ' The key is overwritten by every row, so the last row read decides mudtKey.
                ' FncSITZM_Data_Get, run next, then filters by the SEQ found here.
                mudtKey.intTENPO = mdrdMate("TENPO")
                mudtKey.intKUBN = mdrdMate("KUBN")
                mudtKey.intSEQ = mdrdMate("SEQ")
                mudtKey.intDENP = mdrdMate("DENP")
                mudtKey.intCYOUAI = mdrdMate("CYOUAI")
                ' Sign-Check（取消,返品,値下・減数・売切：マイナス)
                subSign_Check()
                With mudtT(mintMax)
                    .intGYO = mdrdMate("GYO")
                    .lngTANTO = mdrdMate("TANTO")
                    .decTKOSU = CDec(mdrdMate("TKOSU")) * mintSign
                    .decTDKEI = CDec(mdrdMate("TDKEI")) * mintSign
                    .decTDKEIS = CDec(mdrdMate("TDKEIS")) * mintSign
                    .decTDKEIN = CDec(mdrdMate("TDKEIN")) * mintSign
                    .decTUKEI = CDec(mdrdMate("TUKEI")) * mintSign
                    .decTUKEIS = CDec(mdrdMate("TUKEIS")) * mintSign
                    .decTUKEIN = CDec(mdrdMate("TUKEIN")) * mintSign
                    .decSZEI_TAISYO_D = CDec(mdrdMate("SZEI_TAISYO_D")) * mintSign
                    .decSZEI_TAISYO_U = CDec(mdrdMate("SZEI_TAISYO_U")) * mintSign
                    .decUZEI_TAISYO_D = CDec(mdrdMate("UZEI_TAISYO_D")) * mintSign
                    .decUZEI_TAISYO_U = CDec(mdrdMate("UZEI_TAISYO_U")) * mintSign
                    .decHZEI_TAISYO_D = CDec(mdrdMate("HZEI_TAISYO_D")) * mintSign
                    .decHZEI_TAISYO_U = CDec(mdrdMate("HZEI_TAISYO_U")) * mintSign
                    .decNEBIKI = CDec(mdrdMate("NEBIKI")) * mintSign
                    .decSORYO = CDec(mdrdMate("SORYO")) * mintSign
                    .decTAXKIN = CDec(mdrdMate("TAXKIN")) * mintSign
                    .intITAK = mdrdMate("ITAK")
                    .decSKEI = CDec(mdrdMate("SKEI")) * mintSign
                    .lngTEGATA = mdrdMate("TEGATA")
                    .intTEDATE = mdrdMate("TEDATE")
                    .decTESURYO = CDec(mdrdMate("TESURYO")) * mintSign
                    .lngZAN = mdrdMate("ZAN")
                    .strMEMO = mdrdMate("MEMO")
                    .intDENPR = mdrdMate("DENPR")
                    '110310
                    .decTKKEI = CDec(mdrdMate("TKKEI")) * mintSign
                    .decTKKEIS = CDec(mdrdMate("TKKEIS")) * mintSign
                    .decTKKEIN = CDec(mdrdMate("TKKEIN")) * mintSign
                    .decTPKEIN = CDec(mdrdMate("TPKEIN")) * mintSign
                    .decSZEI_TAISYO_K = CDec(mdrdMate("SZEI_TAISYO_K")) * mintSign
                    .decTAXKKIN = CDec(mdrdMate("TAXKKIN")) * mintSign

                    .intS_DATE = mdrdMate("S_DATE")              'DATA SET
                    .intSIIRE = mdrdMate("SIIRE")                'DATA SET
                    .intDDATE = mdrdMate("DDATE")                'DATA SET
                End With
            Loop
            '
            FncSITZT_Data_Get = True
        Else
            FncSITZT_Data_Get = False
        End If
        '
        mdrdMate.Close()
    End Function

    ''' <summary>
    ''' Builds the total INSERT for mudtT(intLine) into mstrSQL, with amounts multiplied by
    ''' mintSign, DELDATE 0 and HENDATE 0.
    ''' </summary>
    Private Sub subMakeSQL_Insert_T(ByVal intLine As Integer)
        '
        '
        If mintMate < 2 Then
            ' Below mode 2, the cost totals and the cost-based taxable and tax amounts are copied
            ' from the purchase values. The With on the array element changes mudtT itself.
            With mudtT(intLine)
                .decTKKEI = .decTDKEI '110310
                .decTKKEIS = .decTDKEIS '110310
                .decTKKEIN = .decTDKEIN '110310
                .decSZEI_TAISYO_K = .decSZEI_TAISYO_D
                .decTAXKKIN = .decTAXKIN
            End With
        End If
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT   INTO  SITZT  ( "
        mstrSQL = mstrSQL & "  KAISYA    "
        mstrSQL = mstrSQL & " ,S_DATE    "
        mstrSQL = mstrSQL & " ,TENPO     "
        mstrSQL = mstrSQL & " ,KUBN      "
        mstrSQL = mstrSQL & " ,SIIRE     "
        mstrSQL = mstrSQL & " ,SEQ       "
        mstrSQL = mstrSQL & " ,DDATE     "
        mstrSQL = mstrSQL & " ,DENP      "
        mstrSQL = mstrSQL & " ,GYO       "
        mstrSQL = mstrSQL & " ,TANTO         "
        mstrSQL = mstrSQL & " ,TKOSU         "
        mstrSQL = mstrSQL & " ,TDKEI         "
        mstrSQL = mstrSQL & " ,TDKEIS        "
        mstrSQL = mstrSQL & " ,TDKEIN        "
        mstrSQL = mstrSQL & " ,TUKEI         "
        mstrSQL = mstrSQL & " ,TUKEIS        "
        mstrSQL = mstrSQL & " ,TUKEIN        "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NEBIKI        "
        mstrSQL = mstrSQL & " ,SORYO         "
        mstrSQL = mstrSQL & " ,TAXKIN        "
        mstrSQL = mstrSQL & " ,ITAK          "
        mstrSQL = mstrSQL & " ,SKEI          "
        mstrSQL = mstrSQL & " ,TEGATA        "
        mstrSQL = mstrSQL & " ,TEDATE        "
        mstrSQL = mstrSQL & " ,TESURYO       "
        mstrSQL = mstrSQL & " ,ZAN           "
        mstrSQL = mstrSQL & " ,MEMO          "
        mstrSQL = mstrSQL & " ,SETDATE       "
        mstrSQL = mstrSQL & " ,HENDATE       "
        mstrSQL = mstrSQL & " ,DELDATE       "
        mstrSQL = mstrSQL & " ,KOSDATE       "
        mstrSQL = mstrSQL & " ,KOSTIME       "
        mstrSQL = mstrSQL & " ,TNMTNO        "
        mstrSQL = mstrSQL & " ,PGMID         "
        mstrSQL = mstrSQL & " ,DENPR         "
        mstrSQL = mstrSQL & " ,TKKEI         " '110310
        mstrSQL = mstrSQL & " ,TKKEIS        " '110310
        mstrSQL = mstrSQL & " ,TKKEIN        " '110310
        mstrSQL = mstrSQL & " ,TPKEIN        " '110310
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_K " '110310
        mstrSQL = mstrSQL & " ,TAXKKIN       " '110310
        mstrSQL = mstrSQL & " ,CYOUAI        "
        mstrSQL = mstrSQL & "     )  values (  "
        mstrSQL = mstrSQL & "   " & mintKaisya
        mstrSQL = mstrSQL & " , " & mudtT(intLine).intS_DATE
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN
        mstrSQL = mstrSQL & " , " & mudtT(intLine).intSIIRE
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ
        mstrSQL = mstrSQL & " , " & mudtT(intLine).intDDATE
        mstrSQL = mstrSQL & " , " & mudtKey.intDENP
        mstrSQL = mstrSQL & " , " & mudtT(intLine).intGYO
        With mudtT(intLine)
            mstrSQL = mstrSQL & " , " & mlngTANTO
            mstrSQL = mstrSQL & " , " & .decTKOSU * mintSign
            mstrSQL = mstrSQL & " , " & .decTDKEI * mintSign
            mstrSQL = mstrSQL & " , " & .decTDKEIS * mintSign
            mstrSQL = mstrSQL & " , " & .decTDKEIN * mintSign
            mstrSQL = mstrSQL & " , " & .decTUKEI * mintSign
            mstrSQL = mstrSQL & " , " & .decTUKEIS * mintSign
            mstrSQL = mstrSQL & " , " & .decTUKEIN * mintSign
            mstrSQL = mstrSQL & " , " & .decSZEI_TAISYO_D * mintSign
            mstrSQL = mstrSQL & " , " & .decSZEI_TAISYO_U * mintSign
            mstrSQL = mstrSQL & " , " & .decUZEI_TAISYO_D * mintSign
            mstrSQL = mstrSQL & " , " & .decUZEI_TAISYO_U * mintSign
            mstrSQL = mstrSQL & " , " & .decHZEI_TAISYO_D * mintSign
            mstrSQL = mstrSQL & " , " & .decHZEI_TAISYO_U * mintSign
            mstrSQL = mstrSQL & " , " & .decNEBIKI * mintSign
            mstrSQL = mstrSQL & " , " & .decSORYO * mintSign
            mstrSQL = mstrSQL & " , " & .decTAXKIN * mintSign  '110313
            mstrSQL = mstrSQL & " , " & .intITAK
            mstrSQL = mstrSQL & " , " & .decSKEI * mintSign
            mstrSQL = mstrSQL & " , " & .lngTEGATA
            mstrSQL = mstrSQL & " , " & .intTEDATE
            mstrSQL = mstrSQL & " , " & .decTESURYO * mintSign
            mstrSQL = mstrSQL & " , " & .lngZAN
            mstrSQL = mstrSQL & " , '" & Replace(.strMEMO, "'", "''") & "'"
            mstrSQL = mstrSQL & " , " & mintSysDate
            mstrSQL = mstrSQL & " , 0 "     'mintSysDate
            mstrSQL = mstrSQL & " , 0 "
            mstrSQL = mstrSQL & " , " & mintSysDate
            mstrSQL = mstrSQL & " , " & mintSystime
            mstrSQL = mstrSQL & " , " & mintTNMTNO
            mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"      '101105
            mstrSQL = mstrSQL & " , " & .intDENPR
            mstrSQL = mstrSQL & " ,  " & .decTKKEI * mintSign
            mstrSQL = mstrSQL & " ,  " & .decTKKEIS * mintSign
            mstrSQL = mstrSQL & " ,  " & .decTKKEIN * mintSign
            mstrSQL = mstrSQL & " ,  " & .decTPKEIN * mintSign
            mstrSQL = mstrSQL & " ,  " & .decSZEI_TAISYO_K * mintSign
            mstrSQL = mstrSQL & " ,  " & .decTAXKKIN * mintSign
            mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI
            mstrSQL = mstrSQL & "     ) "
        End With
        '
    End Sub

    ''' <summary>
    ''' Builds an UPDATE of total rows by key, optionally limited to one GYO, applying the same mode
    ''' 2 cost-copy rule and sign as the insert builder.
    ''' </summary>
    Private Sub subMakeSQL_UpDate_T(ByVal intLine As Integer, _
                                    Optional ByVal blnFlgKeyT As Boolean = False _
                                   )
        'OFF-LINE仮仕入伝票UPDATE
        '合計SQL
        '
        If mintMate < 2 Then
            With mudtT(intLine)
                .decTKKEI = .decTDKEI   '110310
                .decTKKEIS = .decTDKEIS '110310
                .decTKKEIN = .decTDKEIN '110310
                .decSZEI_TAISYO_K = .decSZEI_TAISYO_D
                .decTAXKKIN = .decTAXKIN
            End With
        End If
        '
        With mudtT(intLine)
            mstrSQL = " UPDATE SITZT SET "
            mstrSQL = mstrSQL & "   TANTO         = " & mlngTANTO
            mstrSQL = mstrSQL & "  ,SIIRE         = " & .intSIIRE
            mstrSQL = mstrSQL & "  ,S_DATE        = " & .intS_DATE
            mstrSQL = mstrSQL & "  ,TKOSU         = " & .decTKOSU * mintSign
            mstrSQL = mstrSQL & "  ,TDKEI         = " & .decTDKEI * mintSign
            mstrSQL = mstrSQL & "  ,TDKEIS        = " & .decTDKEIS * mintSign
            mstrSQL = mstrSQL & "  ,TDKEIN        = " & .decTDKEIN * mintSign
            mstrSQL = mstrSQL & "  ,TUKEI         = " & .decTUKEI * mintSign
            mstrSQL = mstrSQL & "  ,TUKEIS        = " & .decTUKEIS * mintSign
            mstrSQL = mstrSQL & "  ,TUKEIN        = " & .decTUKEIN * mintSign
            mstrSQL = mstrSQL & "  ,SZEI_TAISYO_D = " & .decSZEI_TAISYO_D * mintSign
            mstrSQL = mstrSQL & "  ,SZEI_TAISYO_U = " & .decSZEI_TAISYO_U * mintSign
            mstrSQL = mstrSQL & "  ,UZEI_TAISYO_D = " & .decUZEI_TAISYO_D * mintSign
            mstrSQL = mstrSQL & "  ,UZEI_TAISYO_U = " & .decUZEI_TAISYO_U * mintSign
            mstrSQL = mstrSQL & "  ,HZEI_TAISYO_D = " & .decHZEI_TAISYO_D * mintSign
            mstrSQL = mstrSQL & "  ,HZEI_TAISYO_U = " & .decHZEI_TAISYO_U * mintSign
            mstrSQL = mstrSQL & "  ,NEBIKI        = " & .decNEBIKI * mintSign
            mstrSQL = mstrSQL & "  ,SORYO         = " & .decSORYO * mintSign
            '110313
            mstrSQL = mstrSQL & "  ,TAXKIN        = " & .decTAXKIN * mintSign
            mstrSQL = mstrSQL & "  ,ITAK          = " & .intITAK
            mstrSQL = mstrSQL & "  ,SKEI          = " & .decSKEI * mintSign
            mstrSQL = mstrSQL & "  ,TEGATA        = " & .lngTEGATA
            mstrSQL = mstrSQL & "  ,TEDATE        = " & .intTEDATE
            mstrSQL = mstrSQL & "  ,TESURYO       = " & .decTESURYO * mintSign
            mstrSQL = mstrSQL & "  ,ZAN           = " & .lngZAN
            mstrSQL = mstrSQL & "  ,MEMO          = '" & Replace(.strMEMO, "'", "''") & "'"
            mstrSQL = mstrSQL & "  ,HENDATE       = " & mintSysDate
            mstrSQL = mstrSQL & "  ,KOSDATE       = " & mintSysDate
            mstrSQL = mstrSQL & "  ,KOSTIME       = " & mintSystime
            mstrSQL = mstrSQL & "  ,PGMID         = '" & Replace(mstrPGMID, "'", "''") & "'"        '101105
            mstrSQL = mstrSQL & "  ,DENPR         = " & .intDENPR
            mstrSQL = mstrSQL & "  ,TKKEI         = " & .decTKKEI * mintSign          '110310
            mstrSQL = mstrSQL & "  ,TKKEIS        = " & .decTKKEIS * mintSign          '110310
            mstrSQL = mstrSQL & "  ,TKKEIN        = " & .decTKKEIN * mintSign          '110310
            mstrSQL = mstrSQL & "  ,TPKEIN        = " & .decTPKEIN * mintSign          '110310
            mstrSQL = mstrSQL & "  ,SZEI_TAISYO_K = " & .decSZEI_TAISYO_K * mintSign   '110310
            mstrSQL = mstrSQL & "  ,TAXKKIN       = " & .decTAXKKIN * mintSign   '110310
            mstrSQL = mstrSQL & "  ,CYOUAI        = " & mudtKey.intCYOUAI
            '150120
            mstrSQL = mstrSQL & "  ,DDATE  = " & .intDDATE
            mstrSQL = mstrSQL & "  ,DENP   = " & mudtKey.intDENP
            '
            mstrSQL = mstrSQL & " WHERE "
            mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
            ' Without the GYO filter, every live total row of the SEQ receives this row's values.
            If blnFlgKeyT = True Then
                mstrSQL = mstrSQL & "   AND GYO = " & mudtT(intLine).intGYO
            End If
            mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        End With
    End Sub

    ''' <summary>
    ''' Builds a logical delete of total rows. The default marks every live row of the SEQ with KUBN
    ''' plus 80; blnFlgKeyT True marks only the GYO of mudtT(intLine), with KUBN 99.
    ''' </summary>
    Private Sub subMakeSQL_Delete_T(ByVal intLine As Integer, _
                                    Optional ByVal blnFlgKeyT As Boolean = False _
                                   )
        mstrSQL = " UPDATE SITZT SET "
        mstrSQL = mstrSQL & "  DELDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
        If blnFlgKeyT = True Then
            mstrSQL = mstrSQL & " ,KUBN       = 99"
        Else
            mstrSQL = mstrSQL & " ,KUBN       = " & mudtKey.intKUBN + 80   '[80.削除][81.不正伝票]
        End If
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        If blnFlgKeyT = True Then
            mstrSQL = mstrSQL & "   AND GYO = " & mudtT(intLine).intGYO
        End If
        mstrSQL = mstrSQL & "  AND DELDATE = 0 "    '110422

    End Sub

    ''' <summary>
    ''' Physically deletes all total rows of the key, live or not. The insert and update procedures
    ''' then write mudtT as the complete new set.
    ''' </summary>
    Private Function FncSITZT_Delete() As Boolean
        FncSITZT_Delete = True
        mstrSQL = " DELETE FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        '
        If FncSQL_Write_Exec() Then
        Else
            FncSITZT_Delete = False
        End If
    End Function

    ''' <summary>
    ''' Loads the totals first, then the detail rows, and copies the detail count into
    ''' mintM_Raed_Max.
    ''' </summary>
    Public Function FncSITZ_DATA_Get() As Boolean
        'First-Chk（Key条件よりTBL読込)
        FncSITZ_DATA_Get = True

        ' Totals come first because they fill mudtKey, including SEQ, from the stored rows. A
        ' caller who knows only the slip number then gets detail rows of the same SEQ.
        If FncSITZT_Data_Get() Then
            If FncSITZM_Data_Get() Then
                ' mintMax now holds the detail count, because FncSITZM_Data_Get ran last and
                ' overwrote the total count.
                mintM_Raed_Max = mintMax
                FncSITZ_DATA_Get = True
            Else
                FncSITZ_DATA_Get = False
            End If
        Else
            FncSITZ_DATA_Get = False
        End If
    End Function

    ''' <summary>
    ''' Writes one SIPRM history row for mudtM(intLine) when the XML history setting is on,
    ''' otherwise returns True. intMODE tells insert (1), update (2) or delete (3) apart, and
    ''' intTYPE gives the line action.
    ''' </summary>
    Private Function Fnc仕入明細履歴_Write_Syori(ByVal intMODE As Integer, _
                                                 ByVal intTYPE As Integer, _
                                                 ByVal intLine As Integer _
                                                 ) As Boolean
        Fnc仕入明細履歴_Write_Syori = True

        ' Works on a copy of the line, so the cost override below shapes only the history row.
        Dim Item As Data_M = mudtM(intLine)
        Dim strCOLOR As String = ""
        Dim strSSIZE As String = ""

        strCOLOR = Fncバイトカット(Item.strCOLONAME, 10)
        strSSIZE = Fncバイトカット(Item.strSIZENAME, 10)

        ' Read fresh on every call, so the setting applies line by line without a restart.
        mblnMoniter = mobjcommDB.Xml初期設定.Xml履歴実行
        If mblnMoniter = True Then
            '仕入明細履歴/INSERT
            If mintMate < 2 Then
                Item.decKKEI = Item.decDKEI
                Item.decKKEIS = Item.decDKEIS
                Item.decKKEIN = Item.decDKEIN
            End If
            '
            mstrSQL = ""
            mstrSQL = ""
            mstrSQL = mstrSQL & " INSERT   INTO  SIPRM  ( "
            mstrSQL = mstrSQL & "  PR_SEQ    "
            mstrSQL = mstrSQL & " ,PR_MODE    "
            mstrSQL = mstrSQL & " ,PR_TYPE    "
            mstrSQL = mstrSQL & " ,KAISYA    "
            mstrSQL = mstrSQL & " ,S_DATE    "
            mstrSQL = mstrSQL & " ,TENPO     "
            mstrSQL = mstrSQL & " ,KUBN      "
            mstrSQL = mstrSQL & " ,SIIRE     "
            mstrSQL = mstrSQL & " ,SEQ       "
            mstrSQL = mstrSQL & " ,DDATE     "
            mstrSQL = mstrSQL & " ,DENP      "
            mstrSQL = mstrSQL & " ,MKUBN     "
            mstrSQL = mstrSQL & " ,GYO     "
            mstrSQL = mstrSQL & " ,BGYO    "
            mstrSQL = mstrSQL & " ,TANTO   "
            mstrSQL = mstrSQL & " ,MAKER   "
            mstrSQL = mstrSQL & " ,BUMON   "
            mstrSQL = mstrSQL & " ,JAN     "
            mstrSQL = mstrSQL & " ,TOKUBAI "
            mstrSQL = mstrSQL & " ,HAHOU   "
            mstrSQL = mstrSQL & " ,ITAK    "
            mstrSQL = mstrSQL & " ,TAXKUBN "
            mstrSQL = mstrSQL & " ,KOSU    "
            mstrSQL = mstrSQL & " ,DKIN    "
            mstrSQL = mstrSQL & " ,DKINS   "
            mstrSQL = mstrSQL & " ,DKINN   "
            mstrSQL = mstrSQL & " ,UKIN    "
            mstrSQL = mstrSQL & " ,UKINS   "
            mstrSQL = mstrSQL & " ,UKINN   "
            mstrSQL = mstrSQL & " ,DKEI    "
            mstrSQL = mstrSQL & " ,DKEIS   "
            mstrSQL = mstrSQL & " ,DKEIN   "
            mstrSQL = mstrSQL & " ,UKEI    "
            mstrSQL = mstrSQL & " ,UKEIS   "
            mstrSQL = mstrSQL & " ,UKEIN   "
            mstrSQL = mstrSQL & " ,ZKOSIN  "
            mstrSQL = mstrSQL & " ,SETDATE "
            mstrSQL = mstrSQL & " ,HENDATE "
            mstrSQL = mstrSQL & " ,DELDATE "
            mstrSQL = mstrSQL & " ,KOSDATE "
            mstrSQL = mstrSQL & " ,KOSTIME "
            mstrSQL = mstrSQL & " ,TNMTNO  "
            mstrSQL = mstrSQL & " ,PGMID   "
            mstrSQL = mstrSQL & " ,HINBAN "
            mstrSQL = mstrSQL & " ,COLONO "
            mstrSQL = mstrSQL & " ,SIZENO "
            mstrSQL = mstrSQL & " ,KISETU "
            mstrSQL = mstrSQL & " ,KKEI   " '140407 S原単価
            mstrSQL = mstrSQL & " ,KKEIS  " '140407 S原単価(伝票単位）
            mstrSQL = mstrSQL & " ,KKEIN  " '140407 S原単価(伝票単位）
            mstrSQL = mstrSQL & " ,PKEIN  " '140407 S粗利額
            mstrSQL = mstrSQL & " ,NDATE  " '納期
            mstrSQL = mstrSQL & " ,HSDATE " '移動依頼関連項目
            mstrSQL = mstrSQL & " ,HDENP  " '移動依頼関連項目
            mstrSQL = mstrSQL & " ,HGYO   " '移動依頼関連項目
            mstrSQL = mstrSQL & " ,MGYO   " '150308 M明細行番号
            mstrSQL = mstrSQL & " ,CYOUAI "
            mstrSQL = mstrSQL & "  ,SSIZE "
            mstrSQL = mstrSQL & "  ,COLOR "
            mstrSQL = mstrSQL & "  ,MPOS  "
            mstrSQL = mstrSQL & "  ,SIZEPAT "
            If mbln単価対応値引 = True Then
                mstrSQL = mstrSQL & "  ,NFLAG   "
                mstrSQL = mstrSQL & "  ,NKOSU   "
                mstrSQL = mstrSQL & "  ,NODKIN  "
                mstrSQL = mstrSQL & "  ,NODKINS "
                mstrSQL = mstrSQL & "  ,NNDKIN  "
                mstrSQL = mstrSQL & "  ,NNDKINS "
                mstrSQL = mstrSQL & "  ,NRITU   "
                mstrSQL = mstrSQL & "  ,NOUKIN  "
                mstrSQL = mstrSQL & "  ,NOUKINS "
                mstrSQL = mstrSQL & "  ,NNUKIN  "
                mstrSQL = mstrSQL & "  ,NNUKINS "
                mstrSQL = mstrSQL & "  ,NRITUU   "
            End If
            mstrSQL = mstrSQL & "     )  VALUES (  "
            ' PR_SEQ is the number fetched in Sub初期設定, shared by every history row of this run.
            ' Amounts are signed as in SITZM; the N* values are written as held.
            mstrSQL = mstrSQL & "   " & mintMoniterSEQ
            mstrSQL = mstrSQL & " , " & intMODE
            mstrSQL = mstrSQL & " , " & intTYPE
            mstrSQL = mstrSQL & " , " & mintKaisya
            mstrSQL = mstrSQL & " , " & Item.intS_DATE
            mstrSQL = mstrSQL & " , " & mudtKey.intTENPO
            mstrSQL = mstrSQL & " , " & mudtKey.intKUBN
            mstrSQL = mstrSQL & " , " & Item.intSIIRE
            mstrSQL = mstrSQL & " , " & mudtKey.intSEQ            '100305
            mstrSQL = mstrSQL & " , " & Item.intDDATE
            mstrSQL = mstrSQL & " , " & mudtKey.intDENP
            mstrSQL = mstrSQL & " , " & Item.intMKUBN
            mstrSQL = mstrSQL & " ," & Item.intGYO
            mstrSQL = mstrSQL & " ," & Item.intBGYO
            mstrSQL = mstrSQL & " ," & mlngTANTO
            mstrSQL = mstrSQL & " ," & Item.intMAKER
            mstrSQL = mstrSQL & " ," & Item.intBUMON
            mstrSQL = mstrSQL & " ," & Item.lngJAN
            mstrSQL = mstrSQL & " ," & Item.intTOKUBAI
            mstrSQL = mstrSQL & " ," & Item.intHAHOU
            mstrSQL = mstrSQL & " ," & Item.intITAK
            mstrSQL = mstrSQL & " ," & Item.intTAXKUBN
            mstrSQL = mstrSQL & " ," & Item.decKOSU * mintSign
            mstrSQL = mstrSQL & " ," & Item.decDKIN
            mstrSQL = mstrSQL & " ," & Item.decDKINS
            mstrSQL = mstrSQL & " ," & Item.decDKINN
            mstrSQL = mstrSQL & " ," & Item.decUKIN
            mstrSQL = mstrSQL & " ," & Item.decUKINS
            mstrSQL = mstrSQL & " ," & Item.decUKINN
            mstrSQL = mstrSQL & " ," & Item.decDKEI * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ," & Item.decDKEIS * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ," & Item.decDKEIN * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ," & Item.decUKEI * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ," & Item.decUKEIS * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ," & Item.decUKEIN * mintSign  'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ," & Item.intZKOSIN
            mstrSQL = mstrSQL & " , " & mintSysDate
            mstrSQL = mstrSQL & " , 0 "     'mintSysDate
            mstrSQL = mstrSQL & " , 0 "
            mstrSQL = mstrSQL & " , " & mintSysDate
            mstrSQL = mstrSQL & " , " & mintSystime
            mstrSQL = mstrSQL & " , " & mintTNMTNO
            mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"      '101105
            mstrSQL = mstrSQL & " ,  '" & Replace(Item.strHINBAN, "'", "''") & "'"
            mstrSQL = mstrSQL & " ,  " & Item.intCOLONO
            mstrSQL = mstrSQL & " ,  " & Item.intSIZENO
            mstrSQL = mstrSQL & " ,  " & Item.intKISETU
            mstrSQL = mstrSQL & " ,  " & Item.decKKEI * mintSign    'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,  " & Item.decKKEIS * mintSign    'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,  " & Item.decKKEIN * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,  " & Item.decPKEIN * mintSign   'Sign-Check（取消,返品,値下・減数・売切：マイナス)
            mstrSQL = mstrSQL & " ,  " & Item.intNDATE
            mstrSQL = mstrSQL & " ,  " & Item.intHSDate
            mstrSQL = mstrSQL & " ,  " & Item.intHDenp
            mstrSQL = mstrSQL & " ,  " & Item.intHGyo
            mstrSQL = mstrSQL & " ,  " & Item.intMGyo
            mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI
            mstrSQL = mstrSQL & " ,'" & Replace(strSSIZE, "'", "''") & "'"
            mstrSQL = mstrSQL & " ,'" & Replace(strCOLOR, "'", "''") & "'"
            mstrSQL = mstrSQL & " ,  " & Item.intMPOS
            mstrSQL = mstrSQL & " ,  " & Item.intSIZEPAT

            If mbln単価対応値引 = True Then
                mstrSQL = mstrSQL & " ,  " & Item.intNFLAG
                mstrSQL = mstrSQL & " ,  " & Item.decNKOSU
                mstrSQL = mstrSQL & " ,  " & Item.decNODKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNODKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNNDKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNNDKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNRITU
                mstrSQL = mstrSQL & " ,  " & Item.decNOUKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNOUKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNNUKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNNUKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNRITUU
            End If
            mstrSQL = mstrSQL & "     ) "
            Fnc仕入明細履歴_Write_Syori = FncSQL_Write_Exec()
        End If


    End Function


End Class
