Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class ColumnTests

    ''' <summary>
    ''' The same NFLAG line is inserted twice. While table SITZN exists, SITZM.NFLAG and
    ''' SIPRM.NNDKIN are filled with 1 and 85. Once SITZN is dropped, both columns are left NULL.
    ''' </summary>
    <Fact>
    Public Sub NFLAG_columns_are_written_only_while_SITZN_answers()
        Dim cnnMate = FncNew_DB()
        Dim udtM = FncLine(1, 4900000000001, 1, 100, 200)
        udtM.intNFLAG = 1
        udtM.decNNDKIN = 85
        Dim intSEQ = FncInsert_Slip(cnnMate, 1, udtM).mudtKey.intSEQ
        Assert.Equal(1L, FncValue(cnnMate, "SELECT NFLAG FROM SITZM WHERE SEQ = " & intSEQ))
        Assert.Equal(85D, FncDec(cnnMate, "SELECT NNDKIN FROM SIPRM WHERE SEQ = " & intSEQ))

        FncExec(cnnMate, "DROP TABLE SITZN")
        intSEQ = FncInsert_Slip(cnnMate, 1, udtM).mudtKey.intSEQ
        Assert.True(IsDBNull(FncValue(cnnMate, "SELECT NFLAG FROM SITZM WHERE SEQ = " & intSEQ)))
        Assert.True(IsDBNull(FncValue(cnnMate, "SELECT NNDKIN FROM SIPRM WHERE SEQ = " & intSEQ)))
        cnnMate.Close()
    End Sub

    ''' <summary>
    ''' With Xml履歴実行 off, the line is written to SITZM but no SIPRM history row appears.
    ''' </summary>
    <Fact>
    Public Sub History_rows_are_written_only_when_the_setting_is_on()
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        objSITZ.mobjcommDB.Xml初期設定.Xml履歴実行 = False
        SubSet_Slip(objSITZ, FncLine(1, 4900000000001, 1, 100, 200))
        Assert.True(objSITZ.FncSITZ_Insert_Syori())
        Assert.Equal(1L, FncValue(cnnMate, "SELECT COUNT(*) FROM SITZM"))
        Assert.Equal(0L, FncValue(cnnMate, "SELECT COUNT(*) FROM SIPRM"))
        cnnMate.Close()
    End Sub

End Class
