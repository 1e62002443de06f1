Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class QueryTests

    <Fact>
    Public Sub Check_counts_a_live_line_or_the_live_totals()
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200))

        objSITZ.mintGyo = 1
        Assert.Equal(1, objSITZ.FncSITZ_Check(True))
        objSITZ.mintGyo = 2
        Assert.Equal(0, objSITZ.FncSITZ_Check(True))
        Assert.Equal(1, objSITZ.FncSITZ_Check(False))
        cnnMate.Close()
    End Sub

    <Fact>
    Public Sub Check_SEQ_counts_the_slips_behind_one_slip_number()
        ' FncNew_SITZ gives every slip the number 1001, so the second insert below shares the
        ' first slip's number but gets its own SEQ.
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200))
        Assert.Equal(1, objSITZ.FncSITZ_Check_SEQ())
        Assert.Equal(1, objSITZ.FncSITZ_Check_SEQ_SDATE())

        ' Both counts go from 1 to 2, so they count every SEQ filed under the slip number, not
        ' only the one held in objSITZ.
        FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200))
        Assert.Equal(2, objSITZ.FncSITZ_Check_SEQ())
        Assert.Equal(2, objSITZ.FncSITZ_Check_SEQ_SDATE())
        cnnMate.Close()
    End Sub

    <Fact>
    Public Sub SEQ_Get_finds_the_SEQ_of_a_slip_number()
        Dim cnnMate = FncNew_DB()
        FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200))
        ' The second slip's number is changed to 2002 directly in SITZT, so only that slip carries
        ' 2002. The lookup must then return its SEQ rather than the first slip's.
        Dim intSEQ = FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200)).mudtKey.intSEQ
        FncExec(cnnMate, "UPDATE SITZT SET DENP = 2002 WHERE SEQ = " & intSEQ)

        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        objSITZ.mudtKey.intDENP = 2002
        Assert.True(objSITZ.FncSITZ_SEQ_Get())
        Assert.Equal(intSEQ, objSITZ.mudtKey.intSEQ)
        ' SEQ is reset to 0 so that the _SDATE lookup has to fill in the key itself for the assert
        ' after it to pass.
        objSITZ.mudtKey.intSEQ = 0
        Assert.True(objSITZ.FncSITZ_SEQ_Get_SDATE())
        Assert.Equal(intSEQ, objSITZ.mudtKey.intSEQ)

        ' No slip has number 3003, so both lookups return False.
        objSITZ.mudtKey.intDENP = 3003
        Assert.False(objSITZ.FncSITZ_SEQ_Get())
        Assert.False(objSITZ.FncSITZ_SEQ_Get_SDATE())
        cnnMate.Close()
    End Sub

    <Fact>
    Public Sub Update_DENPR_clears_the_print_flag_of_one_terminal_or_of_all()
        Dim cnnMate = FncNew_DB()
        ' Two slips are saved, on terminals 3 and 4, and each has print flag DENPR = 1 on its
        ' totals row.
        For intTNMTNO As Integer = 3 To 4
            Dim objIns = FncNew_SITZ(cnnMate, 1)
            objIns.mintTNMTNO = intTNMTNO
            SubSet_Slip(objIns, FncLine(1, 4900000000001, 3, 100, 200))
            objIns.mudtT(1).intDENPR = 1
            Assert.True(objIns.FncSITZ_Insert_Syori())
        Next

        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        ' Terminal 3 clears only its own row, so rows ordered by TNMTNO read "0,1". Passing 0 then
        ' clears every row, giving "0,0".
        Assert.True(objSITZ.FncSITZ_Update_DENPR(3))
        Assert.Equal("0,1", FncValue(cnnMate, "SELECT GROUP_CONCAT(DENPR) FROM (SELECT DENPR FROM SITZT ORDER BY TNMTNO)"))
        Assert.True(objSITZ.FncSITZ_Update_DENPR(0))
        Assert.Equal("0,0", FncValue(cnnMate, "SELECT GROUP_CONCAT(DENPR) FROM (SELECT DENPR FROM SITZT ORDER BY TNMTNO)"))
        cnnMate.Close()
    End Sub

    <Fact>
    Public Sub DataTable_EXEC_returns_the_rows_or_minus_1()
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncInsert_Slip(cnnMate, 1, FncLine(1, 4900000000001, 3, 100, 200), FncLine(2, 4900000000002, 2, 50, 80))
        Dim dtbSITZ As New DataTable

        ' The return value is the row count. Row index 1 is the second line, whose KOSU is 2.
        Assert.Equal(2, objSITZ.FncSQL_DataTable_EXEC("SELECT GYO, KOSU FROM SITZM ORDER BY GYO", dtbSITZ))
        Assert.Equal(2D, CDec(dtbSITZ.Rows(1)("KOSU")))
        ' A query that fails returns -1 and leaves the DataTable with no rows, so no rows from the
        ' earlier query remain.
        Assert.Equal(-1, objSITZ.FncSQL_DataTable_EXEC("SELECT NOSUCH FROM SITZM", dtbSITZ))
        Assert.Equal(0, dtbSITZ.Rows.Count)
        cnnMate.Close()
    End Sub

End Class
