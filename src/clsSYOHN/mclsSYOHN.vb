Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB
Imports clsSNAME

Namespace Global.clsSYOHN

    ''' <summary>
    ''' Product master SYOHN: one row for each company, store (0 = company level) and JAN (CD).
    ''' The sub..._SQL members hand back SQL text with :NAME parameters and keep the values for the
    ''' FncSQL_write_Exec_No that follows.
    ''' </summary>
    Public Class mclsSYOHN

        '機能：商品マスターの項目定義
        Public Structure Data_SYOHN
            Public mintKaisya As Integer
            Public mintTenpo As Integer
            Public mlngCd As Long
            Public mlngSCd As Long
            Public mstrNM As String
            Public mintBUMON As Integer
            Public mintCLASS As Integer
            Public mintMAKER As Integer
            Public mstrHINBAN As String
            Public mstrCOLOR As String
            Public mstrSSIZE As String
            Public mintURITAX As Integer
            Public mintSIRTAX As Integer
            Public mintITAK As Integer
            Public mdecYOURYOU As Decimal
            Public mdecIRISUU As Decimal
            Public mlngTANTO As Long
            Public mintSIIRE As Integer
            Public mdecTEIKA As Decimal
            Public mdecUKINS As Decimal
            Public mdecUKIN As Decimal
            Public mdecDKINS As Decimal
            Public mdecDKIN As Decimal
            Public mintCOLONO As Integer
            Public mintSIZENO As Integer
            Public mintKISETU As Integer
            Public mintGENKA As Integer
            Public mintPRES As Integer
            Public mintKIKAKCD1 As Integer
            Public mintKIKAKCD2 As Integer
            Public mintKIKAKCD3 As Integer
            Public mintKIKAKCD4 As Integer
            Public mintKIKAKCD5 As Integer
            Public mintKIKAKCD6 As Integer
            Public mintHINKUBN1 As Integer
            Public mintHINKUBN2 As Integer
            Public mintKINKYU As Integer
            Public mintDelDate As Integer
            Public mintTNMTNO As Integer
            Public mstrPGMID As String
        End Structure

        ''' <summary>
        ''' The caller supplies the connection, transaction and common DB object. Writes run inside
        ''' mtrnOracle, and a failed write rolls it back.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

        ''' <summary>
        ''' These key fields are used by delete, store copy, stock difference and cost change.
        ''' Insert, update, the send file and the product cost values take their data from
        ''' mudtSYOHN(0) instead.
        ''' </summary>
        Public mintKaisya As Integer        '会社
        Public mintTenpo As Integer         '店舗（0:会社レベル）
        Public mintTenpo_S As Integer       'コピー元店舗
        Public mlngCd As Long               '商品CD(JAN)
        Public mintKinkyu As Integer        '緊急区分（店間コピー）

        ''' <summary>
        ''' Element 0 holds the row values for insert and update, and the key for update and the
        ''' send file.
        ''' </summary>
        Public mudtSYOHN(0) As Data_SYOHN
        ''' <summary>
        ''' Indexes run from 0 to 80. subSYOHN_Items checks indexes between 4 and 69 to pick the
        ''' update columns.
        ''' </summary>
        Public mbln有効(80) As Boolean       '変更する列（添字は Fnc商品マスター_変更 の注記）

        ''' <summary>
        ''' These are the amounts added to ZKOSU, ZDKEI and ZUKEI by Fnc在庫差分追加.
        ''' </summary>
        Public mdecZKOSU_Sa As Decimal      '在庫数差分
        Public mdecZDKEI_Sa As Decimal      '在庫仕入額差分
        Public mdecZUKEI_sa As Decimal      '在庫売上額差分

        ''' <summary>
        ''' A flat list with the name at an even index and its value right after it, the layout
        ''' FncParam_Command reads in pairs.
        ''' </summary>
        Private mlstParam As New List(Of Object)    '次の FncSQL_write_Exec_No の値（名前 , 値）

        Private Const C_PGMID As String = "clsSYOHN"
        '店間コピーで元の店舗から写す列
        Private Const C_COPY As String = "SCD,NM,BUMON,CLASS,MAKER,HINBAN,COLOR,SSIZE,URITAX,SIRTAX,ITAK,YOURYOU,IRISUU,TANTO,SIIRE," & _
                                         "TEIKA,UKINS,UKIN,DKINS,DKIN,COLONO,SIZENO,KISETU,GENKA,PRES," & _
                                         "KIKAKCD1,KIKAKCD2,KIKAKCD3,KIKAKCD4,KIKAKCD5,KIKAKCD6,HINKUBN1,HINKUBN2,SSDATE,TNMTNO,PGMID"

        ''' <summary>
        ''' Replaces element 0 with a fresh one, so every field of the row returns to its default.
        ''' </summary>
        Public Sub sub商品_Clear_All()
            ReDim mudtSYOHN(0)
        End Sub

        '機能：追加SQL（値は mudtSYOHN(0)）
        Public Sub subSYOHN_Insert_SQL(ByRef strSQL As String)
            Dim strCols As String = ""
            Dim strVals As String = ""

            ' The list is cleared first so that values left from an earlier build are not sent
            ' along.
            mlstParam.Clear()
            subParam_Add("KAISYA", mudtSYOHN(0).mintKaisya)
            subParam_Add("TENPO", mudtSYOHN(0).mintTenpo)
            subParam_Add("DKIN", mudtSYOHN(0).mdecDKIN)
            subParam_Add("KINKYU", mudtSYOHN(0).mintKINKYU)
            ' SETDATE, like the stamps added later, is 0 unless pfcGetSysdate ran before this
            ' build.
            subParam_Add("SETDATE", mobjcommDB.mintSYSDATE)
            ' With blnAll True every item column is listed whatever mbln有効 holds, followed by
            ' DELDATE and the change stamps.
            subSYOHN_Items(True)
            ' Columns and placeholders come from the same list in the same order. For example,
            ' [KAISYA,1,TENPO,5] gives ",KAISYA,TENPO" and ",:KAISYA,:TENPO", and Mid(...,2) drops
            ' the leading comma.
            For intI As Integer = 0 To mlstParam.Count - 1 Step 2
                strCols = strCols & "," & mlstParam(intI)
                strVals = strVals & ",:" & mlstParam(intI)
            Next

            strSQL = " INSERT INTO SYOHN (" & Mid(strCols, 2) & ") VALUES (" & Mid(strVals, 2) & ") "
        End Sub

        '機能：変更SQL（mbln有効 の立った列と DELDATE・変更印、キーは mudtSYOHN(0)）
        Public Sub subSYOHN_UpDate_SQL(ByRef strSQL As String)
            Dim strSet As String = ""

            mlstParam.Clear()
            ' Only flagged columns go into SET, but DELDATE and the stamps are always listed, so
            ' the SET list is never empty. DKIN is not among the items, so this update never
            ' changes it.
            subSYOHN_Items(False)
            For intI As Integer = 0 To mlstParam.Count - 1 Step 2
                strSet = strSet & "," & mlstParam(intI) & " = :" & mlstParam(intI)
            Next

            strSQL = ""
            strSQL = strSQL & " UPDATE SYOHN SET " & Mid(strSet, 2)
            ' The key placeholders carry a KEY_ prefix so they do not clash with a CD placeholder
            ' in the SET list when flag 4 is on. They are added after the SET values, which works
            ' because parameters bind by name.
            strSQL = strSQL & " WHERE KAISYA = :KEY_KAISYA "
            strSQL = strSQL & "   AND TENPO  = :KEY_TENPO "
            strSQL = strSQL & "   AND CD     = :KEY_CD "
            subParam_Add("KEY_KAISYA", mudtSYOHN(0).mintKaisya)
            subParam_Add("KEY_TENPO", mudtSYOHN(0).mintTenpo)
            subParam_Add("KEY_CD", mudtSYOHN(0).mlngCd)
        End Sub

        '機能：削除SQL（キーは mintKaisya, mintTenpo, mlngCd）
        Public Sub subSYOHN_Delete_SQL(ByRef strSQL As String)
            mlstParam.Clear()
            ' The key comes from the class fields mintKaisya, mintTenpo and mlngCd, not from
            ' mudtSYOHN(0).
            strSQL = " DELETE FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD "
            subParam_Add("KAISYA", mintKaisya)
            subParam_Add("TENPO", mintTenpo)
            subParam_Add("CD", mlngCd)
        End Sub

        '機能：店間コピーSQL（店舗 mintTenpo_S の行を店舗 mintTenpo として写す）
        Public Sub sub店間コピー_SQL_1(ByRef strSQL As String)
            mlstParam.Clear()
            strSQL = ""
            ' C_COPY serves as both the column list and the select list, so each copied column
            ' lands in itself. The target store, KINKYU and the stamps replace the source's
            ' values, and DELDATE starts at 0. With no source row nothing is inserted, and the
            ' result is still True.
            strSQL = strSQL & " INSERT INTO SYOHN (KAISYA,TENPO,CD,KINKYU,SETDATE,KOSDATE,KOSTIME,DELDATE," & C_COPY & ") "
            ' :SYSDATE is bound once and fills both SETDATE and KOSDATE. CD and KAISYA are carried
            ' over from the source row.
            strSQL = strSQL & " SELECT KAISYA,:TENPO,CD,:KINKYU,:SYSDATE,:SYSDATE,:SYSTIME,0," & C_COPY
            strSQL = strSQL & "   FROM SYOHN "
            strSQL = strSQL & "  WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "    AND TENPO  = :TENPO_S "
            strSQL = strSQL & "    AND CD     = :CD "
            subParam_Add("TENPO", mintTenpo)
            subParam_Add("KINKYU", mintKinkyu)
            subParam_Add("SYSDATE", mobjcommDB.mintSYSDATE)
            subParam_Add("SYSTIME", mobjcommDB.mintSYSDATE_Time)
            subParam_Add("KAISYA", mintKaisya)
            subParam_Add("TENPO_S", mintTenpo_S)
            subParam_Add("CD", mlngCd)
        End Sub

        '機能：SQL文実行（直前の sub..._SQL の値で実行、失敗時はロールバック）
        Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
            ' This must follow the sub..._SQL call that built strSQL, with no other build in
            ' between. The list is cleared even on failure, so a repeated call would send no
            ' parameters.
            FncSQL_write_Exec_No = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, mlstParam.ToArray())
            mlstParam.Clear()
        End Function

        '機能：送信商品ファイル（SYOHNSO）へ mudtSYOHN(0) のキーの商品を書込む
        Public Function Fnc送信商品ファイル処理(ByVal intMode As Integer) As Boolean
            Dim strSQL As String = ""
            ' Copies the current SYOHN row for the mudtSYOHN(0) key into SYOHNSO with the given
            ' mode. If that row is missing nothing is copied, and the result is still True.
            strSQL = strSQL & " INSERT INTO SYOHNSO (SMODE,KAISYA,TENPO,CD,NM,TEIKA,UKINS,UKIN,DKINS,DKIN,KOSDATE,KOSTIME) "
            strSQL = strSQL & " SELECT :SMODE,KAISYA,TENPO,CD,NM,TEIKA,UKINS,UKIN,DKINS,DKIN,:SYSDATE,:SYSTIME "
            strSQL = strSQL & "   FROM SYOHN "
            strSQL = strSQL & "  WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "    AND TENPO  = :TENPO "
            strSQL = strSQL & "    AND CD     = :CD "

            Fnc送信商品ファイル処理 = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                        "SMODE", intMode, _
                                        "SYSDATE", mobjcommDB.mintSYSDATE, "SYSTIME", mobjcommDB.mintSYSDATE_Time, _
                                        "KAISYA", mudtSYOHN(0).mintKaisya, "TENPO", mudtSYOHN(0).mintTenpo, _
                                        "CD", mudtSYOHN(0).mlngCd)
        End Function

        '機能：在庫差分の加算（キーは mintKaisya, mintTenpo, mlngCd）
        Public Function Fnc在庫差分追加() As Boolean
            Dim strSQL As String = ""
            strSQL = strSQL & " UPDATE SYOHN SET "
            ' NVL counts a null stock as 0 before adding: a null ZKOSU plus a difference of 3
            ' gives 3, and a stored 10 plus -2 gives 8.
            strSQL = strSQL & "   ZKOSU   = NVL(ZKOSU, 0) + :ZKOSU "
            strSQL = strSQL & "  ,ZDKEI   = NVL(ZDKEI, 0) + :ZDKEI "
            strSQL = strSQL & "  ,ZUKEI   = NVL(ZUKEI, 0) + :ZUKEI "
            strSQL = strSQL & "  ,KOSDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSTIME = :SYSTIME "
            strSQL = strSQL & " WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "   AND TENPO  = :TENPO "
            strSQL = strSQL & "   AND CD     = :CD "

            Fnc在庫差分追加 = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                    "ZKOSU", mdecZKOSU_Sa, "ZDKEI", mdecZDKEI_Sa, "ZUKEI", mdecZUKEI_sa, _
                                    "SYSDATE", mobjcommDB.mintSYSDATE, "SYSTIME", mobjcommDB.mintSYSDATE_Time, _
                                    "KAISYA", mintKaisya, "TENPO", mintTenpo, "CD", mlngCd)
        End Function

        '機能：取引日付の処理（種別36:新売日 SSDATE に最初の取引日付を残す）
        Public Function Fnc取引日付_Syori(ByVal intSyubetu As Integer, _
                                          ByVal intDate As Integer, _
                                          ByVal intKaisya As Integer, _
                                          ByVal intTenpo As Integer, _
                                          ByVal lngJAN As Long, _
                                          ByVal intSysDate As Integer, _
                                          ByVal intSysTime As Integer) As Boolean
            ' Any kind other than 36 changes nothing and reports success.
            Fnc取引日付_Syori = True
            If intSyubetu = 36 Then
                ' The extra condition keeps the earliest date: SSDATE is written when it is empty
                ' or later than intDate, and left as is when it is already earlier or equal.
                Fnc取引日付_Syori = Fnc新売日_Update(intDate, intKaisya, intTenpo, lngJAN, intSysDate, intSysTime, _
                                        "   AND ( NVL(SSDATE, 0) = 0 OR SSDATE > :SSDATE ) ")
            End If
        End Function

        '機能：店頭投入日の処理（納品日、空(0,99999999)なら取引日付を新売日 SSDATE へ）
        '      その他名 SUB 66 = 1:最初の納品日のみ 2:全ての納品日
        Public Function Fnc店頭投入日_Syori(ByVal intNDATE As Integer, _
                                            ByVal intS_DATE As Integer, _
                                            ByVal intTenpo As Integer, _
                                            ByVal intKaisya As Integer, _
                                            ByVal lngJAN As Long) As Boolean
            ' The mode is read from SNAME for the company in the XML settings, with MAIN 999 and
            ' SUB 66, on the bare connection.
            Dim objSname As New mclsSNAME
            Dim strJoken As String = ""
            objSname.mcnnMate = mcnnMate
            objSname.mobjcommDB = mobjcommDB
            With objSname.mudtSNAME(0)
                .mintKAISYA = mobjcommDB.Xml初期設定.Xml会社
                .mintMAIN = 999
                .mlngSUB = 66
            End With
            objSname.fncその他名_get()
            ' Mode 1 adds a condition so that only an empty SSDATE is filled. Any other value,
            ' including the 0 left when the lookup finds no row, overwrites SSDATE
            ' unconditionally.
            If objSname.mudtSNAME(0).mdecVALUE1 = 1 Then
                strJoken = "   AND NVL(SSDATE, 0) = 0 "
            End If

            ' A delivery date of 0 or 99999999 counts as empty, and the slip date is used instead.
            If intNDATE = 0 Or intNDATE = 99999999 Then
                intNDATE = intS_DATE
            End If

            ' The stamps come from the common DB's system date, not from the caller.
            Fnc店頭投入日_Syori = Fnc新売日_Update(intNDATE, intKaisya, intTenpo, lngJAN, _
                                    mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE_Time, strJoken)
        End Function

        '機能：新売日 SSDATE の更新（strJoken は追加の条件）
        Private Function Fnc新売日_Update(ByVal intDate As Integer, _
                                          ByVal intKaisya As Integer, _
                                          ByVal intTenpo As Integer, _
                                          ByVal lngJAN As Long, _
                                          ByVal intSysDate As Integer, _
                                          ByVal intSysTime As Integer, _
                                          ByVal strJoken As String) As Boolean
            Dim strSQL As String = ""
            strSQL = strSQL & " UPDATE SYOHN SET "
            strSQL = strSQL & "   SSDATE  = :SSDATE "
            strSQL = strSQL & "  ,HENDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSTIME = :SYSTIME "
            strSQL = strSQL & " WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "   AND TENPO  = :TENPO "
            strSQL = strSQL & "   AND CD     = :CD "
            ' strJoken is appended after the key condition exactly as given, so it must start with
            ' AND. It may use :SSDATE, which is bound to intDate.
            strSQL = strSQL & strJoken

            ' CD is matched against the JAN passed in. SSDATE, HENDATE and KOSDATE all come from
            ' parameters, not from the database clock.
            Fnc新売日_Update = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                    "SSDATE", intDate, "SYSDATE", intSysDate, "SYSTIME", intSysTime, _
                                    "KAISYA", intKaisya, "TENPO", intTenpo, "CD", lngJAN)
        End Function

        '機能：そのJANの全店の商品に新しい仕入単価・原価・PRESを載せる（キーは mintKaisya, mlngCd）
        Public Function Fnc商品_原価変更処理(ByVal intSysDate As Integer, _
                                             ByVal intSysTime As Integer) As Boolean
            ' There is no TENPO condition, so every store's row for this company and JAN takes the
            ' new prices, including the company-level row with store 0.
            Dim strSQL As String = ""
            strSQL = strSQL & " UPDATE SYOHN SET "
            strSQL = strSQL & "   DKIN    = :DKIN "
            strSQL = strSQL & "  ,DKINS   = :DKINS "
            strSQL = strSQL & "  ,GENKA   = :GENKA "
            strSQL = strSQL & "  ,PRES    = :PRES "
            strSQL = strSQL & "  ,HENDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSTIME = :SYSTIME "
            strSQL = strSQL & " WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "   AND CD     = :CD "

            ' The values come from mudtSYOHN(0), while the key comes from mintKaisya and mlngCd,
            ' so both must be set before the call.
            With mudtSYOHN(0)
                Fnc商品_原価変更処理 = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                        "DKIN", .mdecDKIN, "DKINS", .mdecDKINS, "GENKA", .mintGENKA, "PRES", .mintPRES, _
                                        "SYSDATE", intSysDate, "SYSTIME", intSysTime, _
                                        "KAISYA", mintKaisya, "CD", mlngCd)
            End With
        End Function

        '機能：mudtSYOHN(0) の列と値を並べる（blnAll=False は mbln有効 の立った列のみ）
        '      DELDATE と変更印（HENDATE,KOSDATE,KOSTIME,TNMTNO,PGMID）は常に並べる
        Private Sub subSYOHN_Items(ByVal blnAll As Boolean)
            ' The numbers are mbln有効 indexes, and indexes missing from this list are checked by no
            ' column. KAISYA and TENPO are never items: the insert adds them itself, and the
            ' update uses them only as the key.
            With mudtSYOHN(0)
                subItem_Add(blnAll, 4, "CD", .mlngCd)
                subItem_Add(blnAll, 5, "SCD", .mlngSCd)
                subItem_Add(blnAll, 8, "NM", .mstrNM)
                subItem_Add(blnAll, 9, "BUMON", .mintBUMON)
                subItem_Add(blnAll, 10, "CLASS", .mintCLASS)
                subItem_Add(blnAll, 12, "MAKER", .mintMAKER)
                subItem_Add(blnAll, 13, "HINBAN", .mstrHINBAN)
                subItem_Add(blnAll, 14, "COLOR", .mstrCOLOR)
                subItem_Add(blnAll, 15, "SSIZE", .mstrSSIZE)
                subItem_Add(blnAll, 16, "URITAX", .mintURITAX)
                subItem_Add(blnAll, 17, "SIRTAX", .mintSIRTAX)
                subItem_Add(blnAll, 24, "ITAK", .mintITAK)
                subItem_Add(blnAll, 27, "YOURYOU", .mdecYOURYOU)
                subItem_Add(blnAll, 28, "IRISUU", .mdecIRISUU)
                subItem_Add(blnAll, 30, "TANTO", .mlngTANTO)
                subItem_Add(blnAll, 32, "SIIRE", .mintSIIRE)
                subItem_Add(blnAll, 33, "TEIKA", .mdecTEIKA)
                subItem_Add(blnAll, 34, "UKINS", .mdecUKINS)
                subItem_Add(blnAll, 35, "UKIN", .mdecUKIN)
                subItem_Add(blnAll, 36, "DKINS", .mdecDKINS)
                subItem_Add(blnAll, 57, "COLONO", .mintCOLONO)
                subItem_Add(blnAll, 58, "SIZENO", .mintSIZENO)
                subItem_Add(blnAll, 59, "KISETU", .mintKISETU)
                subItem_Add(blnAll, 60, "GENKA", .mintGENKA)
                subItem_Add(blnAll, 61, "PRES", .mintPRES)
                subItem_Add(blnAll, 62, "KIKAKCD1", .mintKIKAKCD1)
                subItem_Add(blnAll, 63, "KIKAKCD2", .mintKIKAKCD2)
                subItem_Add(blnAll, 64, "KIKAKCD3", .mintKIKAKCD3)
                subItem_Add(blnAll, 65, "KIKAKCD4", .mintKIKAKCD4)
                subItem_Add(blnAll, 66, "KIKAKCD5", .mintKIKAKCD5)
                subItem_Add(blnAll, 67, "KIKAKCD6", .mintKIKAKCD6)
                subItem_Add(blnAll, 68, "HINKUBN1", .mintHINKUBN1)
                subItem_Add(blnAll, 69, "HINKUBN2", .mintHINKUBN2)
                ' These six are added without a flag check, so every insert and update writes
                ' DELDATE, the current system date and time, the terminal and the program ID.
                subParam_Add("DELDATE", .mintDelDate)
                subParam_Add("HENDATE", mobjcommDB.mintSYSDATE)
                subParam_Add("KOSDATE", mobjcommDB.mintSYSDATE)
                subParam_Add("KOSTIME", mobjcommDB.mintSYSDATE_Time)
                subParam_Add("TNMTNO", .mintTNMTNO)
                subParam_Add("PGMID", .mstrPGMID)
            End With
        End Sub

        ''' <summary>
        ''' With blnAll True every column is taken. Otherwise the flag at intIdx decides whether the
        ''' column is added.
        ''' </summary>
        Private Sub subItem_Add(ByVal blnAll As Boolean, ByVal intIdx As Integer, _
                                ByVal strCol As String, ByVal objValue As Object)
            If blnAll OrElse mbln有効(intIdx) Then
                subParam_Add(strCol, objValue)
            End If
        End Sub

        ''' <summary>
        ''' Names are stored without the colon, and FncParam_Command passes them on unchanged as
        ''' parameter names.
        ''' </summary>
        Private Sub subParam_Add(ByVal strName As String, ByVal objValue As Object)
            mlstParam.Add(strName)
            mlstParam.Add(objValue)
        End Sub

    End Class

End Namespace
