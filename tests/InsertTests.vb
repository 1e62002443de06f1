Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class InsertTests

    ''' <summary>
    ''' Reads the slip back by SEQ alone: the header key, two lines indexed from 1, and the totals.
    ''' The figures are DKEI 3×120=360, UKEI 2×80=160, TKOSU 3+2=5 and TDKEI 360+2×50=460.
    ''' </summary>
    <Fact>
    Public Sub Insert_then_DATA_Get_reads_the_slip_back()
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncInsert_Slip(cnnMate, 1, FncLine(1, 4901234567890, 3, 120, 200), FncLine(2, 4901234567891, 2, 50, 80))

        Dim objRead = FncNew_SITZ(cnnMate, 1)
        objRead.mudtKey.intSEQ = objSITZ.mudtKey.intSEQ
        Assert.True(objRead.FncSITZ_DATA_Get())
        Assert.Equal(TENPO, objRead.mudtKey.intTENPO)
        Assert.Equal(1, objRead.mudtKey.intKUBN)
        Assert.Equal(1001, objRead.mudtKey.intDENP)
        Assert.Equal(2, objRead.mintM_Raed_Max)
        Assert.Equal(4901234567890, objRead.mudtM(1).lngJAN)
        Assert.Equal(3D, objRead.mudtM(1).decKOSU)
        Assert.Equal(360D, objRead.mudtM(1).decDKEI)
        Assert.Equal(2D, objRead.mudtM(2).decKOSU)
        Assert.Equal(160D, objRead.mudtM(2).decUKEI)
        Assert.Equal(5D, objRead.mudtT(1).decTKOSU)
        Assert.Equal(460D, objRead.mudtT(1).decTDKEI)
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' Lines numbered GYO 10 and 20 get one sub-row added under the second. The sub-row is stored
    ''' with its parent's GYO 20, BGYO 1 and MKUBN 2, while both main lines have BGYO 0 and MKUBN 0.
    ''' </summary>
    <Fact>
    Public Sub Insert_writes_lines_sub_rows_under_their_parent_GYO_totals_and_history()
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncLine(10, 4900000000001, 3, 100, 200), FncLine(20, 4900000000002, 2, 50, 80))
        SubAdd_Bara(objSITZ, 2, FncLine(0, 4900000000003, 1, 30, 40))

        Assert.True(objSITZ.FncSITZ_Insert_Syori())

        Dim strSEQ As String = " WHERE SEQ = " & objSITZ.mudtKey.intSEQ
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM" & strSEQ & " AND BGYO = 0 AND MKUBN = 0"))
        Assert.Equal(20L, FncValue(cnnMate, "SELECT GYO FROM SITZM" & strSEQ & " AND BGYO = 1 AND MKUBN = 2"))
        ' TDKEI 400 is 3×100 + 2×50; the sub-row's 30 is not added.
        Assert.Equal(400D, FncDec(cnnMate, "SELECT TDKEI FROM SITZT" & strSEQ))
        ' Two history rows with PR_MODE 1 and PR_TYPE 1 carry the slip's mintMoniterSEQ as PR_SEQ.
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SIPRM" & strSEQ & " AND PR_MODE = 1 AND PR_TYPE = 1 AND PR_SEQ = " & objSITZ.mintMoniterSEQ))
        cnnMate.Close()
    End Sub

    <Fact>
    Public Sub A_failing_statement_rolls_the_whole_slip_back()
        Dim cnnMate = FncNew_DB()
        SubSNAME(cnnMate, 25, 1)
        SubSYOHN(cnnMate, TENPO, 4900000000001)
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        Dim udtM = FncLine(1, 4900000000002, 3, 100, 200)
        udtM.intJAN_Flag = 2
        SubSet_Slip(objSITZ, FncLine(1, 4900000000001, 3, 100, 200), udtM)
        ' Two total rows with the same GYO: the second insert breaks the key.
        objSITZ.mintT_udt_Max = 2
        ' Index 0 is left Nothing because the arrays count from 1, and mintT_udt_Max = 2 makes the
        ' insert write both copies.
        objSITZ.mudtT = New SITZ.Data_T() {Nothing, objSITZ.mudtT(1), objSITZ.mudtT(1)}

        ' The failure rolls everything back: there are no lines, totals or history rows, no SYOHN
        ' row for the flagged JAN, and the existing product's ZKOSU still reads 0.
        Assert.False(objSITZ.FncSITZ_Insert_Syori())

        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM"))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZT"))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SIPRM"))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHN WHERE CD = 4900000000002"))
        Assert.Equal(0D, FncDec(cnnMate, "SELECT ZKOSU FROM SYOHN WHERE CD = 4900000000001"))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' Shift_JIS counts A as one byte and each kana as two. A plus four kana is 9 bytes and a fifth
    ''' kana would make 11, so the colour stops at 9 bytes. Five kana are exactly 10 bytes and fit.
    ''' </summary>
    <Fact>
    Public Sub Colour_and_size_names_are_cut_to_10_Shift_JIS_bytes_without_half_a_character()
        Dim cnnMate = FncNew_DB()
        Dim udtM = FncLine(1, 4900000000001, 1, 100, 200)
        udtM.strCOLONAME = "Aあいうえおか"
        udtM.strSIZENAME = "あいうえおかき"
        FncInsert_Slip(cnnMate, 1, udtM)

        Assert.Equal("Aあいうえ", FncValue(cnnMate, "SELECT COLOR FROM SITZM"))
        Assert.Equal("あいうえお", FncValue(cnnMate, "SELECT SSIZE FROM SITZM"))
        cnnMate.Close()
    End Sub

End Class
