Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class ChangeTests

    ''' <summary>
    ''' On update each line's intchkDelete picks its action. The unflagged first line is rewritten
    ''' in place, 1 marks a line deleted and 2 inserts it. A line with GYO 0 is passed over even
    ''' when flagged for insert.
    ''' </summary>
    <Fact>
    Public Sub Update_applies_line_actions_0_update_1_delete_2_insert_and_skips_GYO_0()
        Dim cnnMate = FncNew_DB()
        Dim intSEQ = FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200), FncLine(2, 4900000000002, 2, 50, 80)).mudtKey.intSEQ

        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        Dim udtDel = FncLine(2, 4900000000002, 2, 50, 80)
        udtDel.intchkDelete = 1
        Dim udtIns = FncLine(3, 4900000000003, 6, 10, 20)
        udtIns.intchkDelete = 2
        Dim udtSkip = FncLine(0, 4900000000004, 9, 10, 20)
        udtSkip.intchkDelete = 2
        SubSet_Slip(objSITZ, FncLine(1, 4900000000001, 4, 100, 200), udtDel, udtIns, udtSkip)
        ' The update is aimed at the slip inserted above through its SEQ.
        objSITZ.mudtKey.intSEQ = intSEQ
        Assert.True(objSITZ.FncSITZ_Update_Syori())

        Dim strSEQ As String = " WHERE SEQ = " & intSEQ
        Assert.Equal(4D, FncDec(cnnMate, "SELECT KOSU FROM SITZM" & strSEQ & " AND GYO = 1 AND KUBN = 1 AND DELDATE = 0"))
        ' A deleted line stays in SITZM, with its KUBN moved from 1 to 81.
        Assert.Equal(81L, FncValue(cnnMate, "SELECT KUBN FROM SITZM" & strSEQ & " AND GYO = 2"))
        Assert.Equal(6D, FncDec(cnnMate, "SELECT KOSU FROM SITZM" & strSEQ & " AND GYO = 3 AND KUBN = 1 AND DELDATE = 0"))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM WHERE JAN = 4900000000004"))
        Assert.Equal(1L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZT" & strSEQ))
        ' Under PR_MODE 2 the history rows in GYO order carry PR_TYPE 2 for the rewritten line, 3
        ' for the deleted one and 1 for the inserted one.
        Assert.Equal("2,3,1", FncValue(cnnMate, "SELECT GROUP_CONCAT(PR_TYPE) FROM (SELECT PR_TYPE FROM SIPRM" & strSEQ & " AND PR_MODE = 2 ORDER BY GYO)"))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' Deleting the slip removes the sub-rows (BGYO above 0) outright. The main lines and the total
    ''' row are kept, with KUBN 1+80 = 81 and DELDATE set to today's yyyyMMdd.
    ''' </summary>
    <Fact>
    Public Sub Delete_moves_KUBN_up_by_80_stamps_DELDATE_and_removes_the_sub_rows()
        Dim cnnMate = FncNew_DB()
        Dim objIns = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objIns, FncLine(1, 4900000000001, 3, 100, 200), FncLine(2, 4900000000002, 2, 50, 80))
        SubAdd_Bara(objIns, 1, FncLine(0, 4900000000003, 1, 30, 40))
        Assert.True(objIns.FncSITZ_Insert_Syori())

        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncLine(1, 4900000000001, 3, 100, 200), FncLine(2, 4900000000002, 2, 50, 80))
        objSITZ.mudtKey.intSEQ = objIns.mudtKey.intSEQ
        Assert.True(objSITZ.FncSITZ_Delete_Syori())

        Dim strToday As String = Format(Now, "yyyyMMdd")
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM WHERE BGYO > 0"))
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM WHERE KUBN = 81 AND DELDATE = " & strToday))
        Assert.Equal(1L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZT WHERE KUBN = 81 AND DELDATE = " & strToday))
        ' There are two history rows with PR_MODE 3 and PR_TYPE 3, matching the two main lines.
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SIPRM WHERE PR_MODE = 3 AND PR_TYPE = 3"))
        cnnMate.Close()
    End Sub

End Class
