Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class ProductTests

    Private Const JAN1 As Long = 4900000000001
    Private Const JAN2 As Long = 4900000000002
    Private Const JAN3 As Long = 4900000000003

    ''' <summary>
    ''' Sets the product flag and name on a line built by FncLine and returns it, so the call can be
    ''' nested inline.
    ''' </summary>
    Private Function FncFlag(ByVal udtM As SITZ.Data_M, ByVal intJAN_Flag As Integer, ByVal strNAME As String) As SITZ.Data_M
        udtM.intJAN_Flag = intJAN_Flag
        udtM.strNAME = strNAME
        Return udtM
    End Function

    ''' <summary>
    ''' Flag 2 creates the SYOHN row for company 1, this store and the JAN, with the line's name,
    ''' DKIN 100 and KINKYU 2, plus one SYOHNSO row. Flag 1 on a later update writes the new name,
    ''' UKIN 250 and DKINS 120. It leaves DKIN at 100 and KINKYU at 2, and adds a second SYOHNSO
    ''' row.
    ''' </summary>
    <Fact>
    Public Sub JAN_Flag_2_creates_the_product_with_send_data_and_1_changes_the_flagged_columns_only()
        Dim cnnMate = FncNew_DB()
        Dim intSEQ = FncInsert_Slip(cnnMate, 1, FncFlag(FncLine(1, JAN1, 3, 100, 200), 2, "商品A")).mudtKey.intSEQ
        Dim strKey As String = " WHERE KAISYA = 1 AND TENPO = " & TENPO & " AND CD = " & JAN1
        Assert.Equal("商品A", FncValue(cnnMate, "SELECT NM FROM SYOHN" & strKey))
        Assert.Equal(100D, FncDec(cnnMate, "SELECT DKIN FROM SYOHN" & strKey))
        Assert.Equal(2L, FncValue(cnnMate, "SELECT KINKYU FROM SYOHN" & strKey))
        Assert.Equal(1L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHNSO" & strKey))

        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncFlag(FncLine(1, JAN1, 3, 120, 250), 1, "商品B"))
        objSITZ.mudtKey.intSEQ = intSEQ
        Assert.True(objSITZ.FncSITZ_Update_Syori())
        Assert.Equal("商品B", FncValue(cnnMate, "SELECT NM FROM SYOHN" & strKey))
        Assert.Equal(250D, FncDec(cnnMate, "SELECT UKIN FROM SYOHN" & strKey))
        Assert.Equal(120D, FncDec(cnnMate, "SELECT DKINS FROM SYOHN" & strKey))
        Assert.Equal(100D, FncDec(cnnMate, "SELECT DKIN FROM SYOHN" & strKey))
        Assert.Equal(2L, FncValue(cnnMate, "SELECT KINKYU FROM SYOHN" & strKey))
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHNSO" & strKey))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' The first trigger aborts every SYOHN insert, so a flag-2 line fails the whole insert and no
    ''' SITZM row is left. The second fires only when NM is updated, so the plain insert before it
    ''' passes. A flag-1 update then fails, and the line keeps KOSU 3 instead of 5.
    ''' </summary>
    <Fact>
    Public Sub A_failed_product_master_write_fails_the_line_and_leaves_no_slip()
        Dim cnnMate = FncNew_DB()
        SubSYOHN(cnnMate, TENPO, JAN1)
        FncExec(cnnMate, "CREATE TRIGGER SYOHN_NG BEFORE INSERT ON SYOHN BEGIN SELECT RAISE(ABORT, 'NG'); END")
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncFlag(FncLine(1, JAN1, 3, 100, 200), 2, "商品A"))
        Assert.False(objSITZ.FncSITZ_Insert_Syori())
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM"))

        FncExec(cnnMate, "DROP TRIGGER SYOHN_NG")
        Dim intSEQ = FncInsert_Slip(cnnMate, 1, FncLine(1, JAN1, 3, 100, 200)).mudtKey.intSEQ
        FncExec(cnnMate, "CREATE TRIGGER SYOHN_NG BEFORE UPDATE OF NM ON SYOHN BEGIN SELECT RAISE(ABORT, 'NG'); END")
        objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncFlag(FncLine(1, JAN1, 5, 100, 200), 1, "商品B"))
        objSITZ.mudtKey.intSEQ = intSEQ
        Assert.False(objSITZ.FncSITZ_Update_Syori())
        Assert.Equal(3D, FncDec(cnnMate, "SELECT KOSU FROM SITZM"))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' Without setting 40, a flag-2 sub-row whose JAN was seeded at store 0 gets its own row for
    ''' this store and one SYOHNSO row; its NM reads X although the line's name is empty. With
    ''' setting 40 at 1, the flag-2 main line's name goes to the store-0 row, and neither JAN gets a
    ''' row for this store.
    ''' </summary>
    <Fact>
    Public Sub Sub_rows_of_new_products_get_a_store_copy_unless_SUB_40_keeps_products_at_store_0()
        Dim cnnMate = FncNew_DB()
        SubSYOHN(cnnMate, 0, JAN2)
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncLine(1, JAN1, 3, 100, 200))
        SubAdd_Bara(objSITZ, 1, FncFlag(FncLine(0, JAN2, 1, 10, 20), 2, ""))
        Assert.True(objSITZ.FncSITZ_Insert_Syori())
        Assert.Equal("X", FncValue(cnnMate, "SELECT NM FROM SYOHN WHERE TENPO = " & TENPO & " AND CD = " & JAN2))
        Assert.Equal(1L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHNSO WHERE TENPO = " & TENPO & " AND CD = " & JAN2))

        SubSNAME(cnnMate, 40, 1)
        SubSYOHN(cnnMate, 0, JAN3)
        objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncFlag(FncLine(1, JAN1, 3, 100, 200), 2, "商品A"))
        SubAdd_Bara(objSITZ, 1, FncFlag(FncLine(0, JAN3, 1, 10, 20), 2, ""))
        Assert.True(objSITZ.FncSITZ_Insert_Syori())
        Assert.Equal("商品A", FncValue(cnnMate, "SELECT NM FROM SYOHN WHERE TENPO = 0 AND CD = " & JAN1))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHN WHERE TENPO = " & TENPO & " AND CD IN (" & JAN1 & ", " & JAN3 & ")"))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' Inserts a one-line slip of the given kind with the given sale and delivery dates, then
    ''' returns the product's SSDATE at this store.
    ''' </summary>
    Private Function FncSSDATE(ByVal cnnMate As System.Data.OracleClient.OracleConnection, ByVal intKUBN As Integer, _
                               ByVal intS_DATE As Integer, ByVal intNDATE As Integer) As Decimal
        Dim udtM = FncLine(1, JAN1, 1, 100, 200)
        udtM.intS_DATE = intS_DATE
        udtM.intNDATE = intNDATE
        FncInsert_Slip(cnnMate, intKUBN, udtM)
        Return FncDec(cnnMate, "SELECT SSDATE FROM SYOHN WHERE TENPO = " & TENPO & " AND CD = " & JAN1)
    End Function

    ''' <summary>
    ''' Without setting 66, kinds 1 and 11 write the sale date, and the delivery date is not used.
    ''' 20260510 is stored first, 20260505 then replaces it, and 20260520 does not. A kind 2 slip
    ''' leaves SSDATE at 0.
    ''' </summary>
    <Fact>
    Public Sub New_sale_date_keeps_the_first_trade_date_of_kinds_1_and_11()
        Dim cnnMate = FncNew_DB()
        SubSYOHN(cnnMate, TENPO, JAN1)
        Assert.Equal(20260510D, FncSSDATE(cnnMate, 1, 20260510, 20260601))
        Assert.Equal(20260505D, FncSSDATE(cnnMate, 11, 20260505, 0))
        Assert.Equal(20260505D, FncSSDATE(cnnMate, 1, 20260520, 0))
        FncExec(cnnMate, "UPDATE SYOHN SET SSDATE = 0")
        Assert.Equal(0D, FncSSDATE(cnnMate, 2, 20260501, 0))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' With setting 66 at 1, the delivery date 20260601 is stored and a later 20260501 does not
    ''' replace it. At 2, 20260701 replaces 20260601. A delivery date of 99999999 is not taken, and
    ''' the sale date 20260515 is stored instead.
    ''' </summary>
    <Fact>
    Public Sub New_sale_date_follows_the_delivery_date_with_SUB_66_1_for_the_first_and_2_for_every_one()
        Dim cnnMate = FncNew_DB()
        SubSYOHN(cnnMate, TENPO, JAN1)
        SubSNAME(cnnMate, 66, 1)
        Assert.Equal(20260601D, FncSSDATE(cnnMate, 1, 20260510, 20260601))
        Assert.Equal(20260601D, FncSSDATE(cnnMate, 1, 20260510, 20260501))
        SubSNAME(cnnMate, 66, 2)
        Assert.Equal(20260701D, FncSSDATE(cnnMate, 11, 20260510, 20260701))
        Assert.Equal(20260515D, FncSSDATE(cnnMate, 1, 20260515, 99999999))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' LASTSIIRE takes the cost of the plain line, while the intTOKUBAI and intERR lines add no
    ''' row.
    ''' </summary>
    <Fact>
    Public Sub Last_purchase_price_is_kept_for_plain_lines_and_for_kind_3_with_NFLAG_1()
        Dim cnnMate = FncNew_DB()
        Dim udtTokubai = FncLine(2, JAN2, 1, 90, 200)
        udtTokubai.intTOKUBAI = 1
        Dim udtErr = FncLine(3, JAN3, 1, 90, 200)
        udtErr.intERR = 1
        FncInsert_Slip(cnnMate, 1, FncLine(1, JAN1, 1, 100, 200), udtTokubai, udtErr)
        Assert.Equal(100D, FncDec(cnnMate, "SELECT DKIN FROM LASTSIIRE WHERE TENPO = " & TENPO & " AND JAN = " & JAN1))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM LASTSIIRE WHERE JAN <> " & JAN1))

        ' A line with an older S_DATE and cost 80 leaves the stored 100 in place.
        Dim udtOlder = FncLine(1, JAN1, 1, 80, 200)
        udtOlder.intS_DATE = 20200101
        FncInsert_Slip(cnnMate, 1, udtOlder)
        Assert.Equal(100D, FncDec(cnnMate, "SELECT DKIN FROM LASTSIIRE WHERE JAN = " & JAN1))

        Dim udtN = FncLine(1, JAN2, 1, 90, 200)
        udtN.intNFLAG = 1
        udtN.decNNDKIN = 85
        udtN.decNNUKIN = 190
        ' A kind 3 slip with NFLAG 1 stores the line's NNDKIN 85 and NNUKIN 190 rather than its 90
        ' and 200.
        FncInsert_Slip(cnnMate, 3, udtN)
        Assert.Equal(85D, FncDec(cnnMate, "SELECT DKIN FROM LASTSIIRE WHERE JAN = " & JAN2))
        Assert.Equal(190D, FncDec(cnnMate, "SELECT UKIN FROM LASTSIIRE WHERE JAN = " & JAN2))

        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        ' Setting Xml最終仕入Set to 0 stops the last-price write, even for a plain line.
        objSITZ.mobjcommDB.Xml初期設定.Xml最終仕入Set = 0
        SubSet_Slip(objSITZ, FncLine(1, JAN3, 1, 70, 200))
        Assert.True(objSITZ.FncSITZ_Insert_Syori())
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM LASTSIIRE WHERE JAN = " & JAN3))
        cnnMate.Close()
    End Sub

End Class
