Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class StockTests

    Private Const JAN1 As Long = 4900000000001
    Private Const JAN2 As Long = 4900000000002
    Private Const JAN3 As Long = 4900000000003

    ''' <summary>
    ''' Reads the stock count of one product in the test store TENPO.
    ''' </summary>
    Private Function FncZKOSU(ByVal cnnMate As System.Data.OracleClient.OracleConnection, ByVal lngJAN As Long) As Decimal
        Return FncDec(cnnMate, "SELECT ZKOSU FROM SYOHN WHERE TENPO = " & TENPO & " AND CD = " & lngJAN)
    End Function

    <Theory>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(12)>
    Public Sub Minus_kinds_are_stored_negative_read_back_positive_and_take_stock_away(ByVal intKUBN As Integer)
        Dim cnnMate = FncNew_DB()
        ' SNAME SUB 25 with VALUE1 1 turns on stock updates for the insert.
        SubSNAME(cnnMate, 25, 1)
        SubSYOHN(cnnMate, TENPO, JAN1)
        Dim intSEQ = FncInsert_Slip(cnnMate, intKUBN, FncLine(1, JAN1, 3, 100, 200)).mudtKey.intSEQ

        Assert.Equal(-3D, FncDec(cnnMate, "SELECT KOSU FROM SITZM"))
        Assert.Equal(-300D, FncDec(cnnMate, "SELECT DKEI FROM SITZM"))
        Assert.Equal(-3D, FncDec(cnnMate, "SELECT TKOSU FROM SITZT"))
        Assert.Equal(-3D, FncZKOSU(cnnMate, JAN1))
        Dim objRead = FncNew_SITZ(cnnMate, intKUBN)
        objRead.mudtKey.intSEQ = intSEQ
        Assert.True(objRead.FncSITZ_DATA_Get())
        Assert.Equal(3D, objRead.mudtM(1).decKOSU)
        Assert.Equal(300D, objRead.mudtM(1).decDKEI)
        Assert.Equal(3D, objRead.mudtT(1).decTKOSU)
        cnnMate.Close()
    End Sub

    <Fact>
    Public Sub Insert_adds_stock_only_with_SUB_25_on_for_live_lines_dated_up_to_today()
        Dim cnnMate = FncNew_DB()
        SubSYOHN(cnnMate, TENPO, JAN1)
        SubSYOHN(cnnMate, TENPO, JAN2)
        SubSYOHN(cnnMate, TENPO, JAN3)
        FncInsert_Slip(cnnMate, 1, FncLine(1, JAN1, 3, 100, 200))
        ' No SNAME SUB 25 row exists yet, so the insert leaves stock at 0.
        Assert.Equal(0D, FncZKOSU(cnnMate, JAN1))

        SubSNAME(cnnMate, 25, 1)
        Dim udtLater = FncLine(2, JAN2, 4, 100, 200)
        udtLater.intS_DATE = CInt(Format(Now.AddDays(1), "yyyyMMdd"))
        Dim udtErr = FncLine(3, JAN3, 5, 100, 200)
        udtErr.intERR = 99999999
        FncInsert_Slip(cnnMate, 1, FncLine(1, JAN1, 3, 100, 200), udtLater, udtErr)
        Assert.Equal(3D, FncZKOSU(cnnMate, JAN1))
        Assert.Equal(300D, FncDec(cnnMate, "SELECT ZDKEI FROM SYOHN WHERE TENPO = " & TENPO & " AND CD = " & JAN1))
        Assert.Equal(0D, FncZKOSU(cnnMate, JAN2))
        Assert.Equal(0D, FncZKOSU(cnnMate, JAN3))
        cnnMate.Close()
    End Sub

    <Theory>
    <InlineData(1, 1)>
    <InlineData(2, -1)>
    Public Sub Update_takes_off_the_old_values_and_delete_and_sub_rows_reverse_theirs(ByVal intKUBN As Integer, ByVal intSign As Integer)
        Dim cnnMate = FncNew_DB()
        SubSNAME(cnnMate, 25, 1)
        SubSYOHN(cnnMate, TENPO, JAN1)
        SubSYOHN(cnnMate, TENPO, JAN2)
        Dim objIns = FncNew_SITZ(cnnMate, intKUBN)
        SubSet_Slip(objIns, FncLine(1, JAN1, 3, 100, 200))
        SubAdd_Bara(objIns, 1, FncLine(0, JAN2, 2, 10, 20))
        Assert.True(objIns.FncSITZ_Insert_Syori())
        Assert.Equal(3D * intSign, FncZKOSU(cnnMate, JAN1))
        Assert.Equal(2D * intSign, FncZKOSU(cnnMate, JAN2))

        Dim objUpd = FncNew_SITZ(cnnMate, intKUBN)
        Dim udtM = FncLine(1, JAN1, 5, 100, 200)
        ' lngJan_Old and decZKOSU_Old give the values to take off before the new ones go on: 3 - 3
        ' + 5 = 5 for JAN1. The sub row drops from 2 to 1, so JAN2 ends at 1.
        udtM.lngJan_Old = JAN1
        udtM.decZKOSU_Old = 3
        SubSet_Slip(objUpd, udtM)
        SubAdd_Bara(objUpd, 1, FncLine(0, JAN2, 1, 10, 20))
        objUpd.mudtKey.intSEQ = objIns.mudtKey.intSEQ
        Assert.True(objUpd.FncSITZ_Update_Syori())
        Assert.Equal(5D * intSign, FncZKOSU(cnnMate, JAN1))
        Assert.Equal(1D * intSign, FncZKOSU(cnnMate, JAN2))

        Dim objDel = FncNew_SITZ(cnnMate, intKUBN)
        ' decZKOSU_Old must be the 5 saved by the update. objDel is given no sub rows, yet JAN2
        ' also returns to 0, so the delete reverses the sub row saved in the database.
        udtM.decZKOSU_Old = 5
        SubSet_Slip(objDel, udtM)
        objDel.mudtKey.intSEQ = objIns.mudtKey.intSEQ
        Assert.True(objDel.FncSITZ_Delete_Syori())
        Assert.Equal(0D, FncZKOSU(cnnMate, JAN1))
        Assert.Equal(0D, FncZKOSU(cnnMate, JAN2))
        cnnMate.Close()
    End Sub

End Class
