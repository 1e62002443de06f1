Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class CostChangeTests

    Private Const JAN As Long = 4900000000001

    ''' <summary>
    ''' Rewrites GYO 1 of an existing slip as 3 pieces of the JAN at the given cost price, with
    ''' intALL_DKIN_Chg set to the flag under test.
    ''' </summary>
    Private Sub SubUpdate(ByVal cnnMate As System.Data.OracleClient.OracleConnection, ByVal intSEQ As Integer, ByVal decDKIN As Decimal, ByVal intChg As Integer)
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        Dim udtM = FncLine(1, JAN, 3, decDKIN, 200)
        udtM.intALL_DKIN_Chg = intChg
        SubSet_Slip(objSITZ, udtM)
        objSITZ.mudtKey.intSEQ = intSEQ
        Assert.True(objSITZ.FncSITZ_Update_Syori())
    End Sub

    ''' <summary>
    ''' The seed data holds the JAN at cost 100 in two slips, in stock, in a movement row, in a
    ''' sales row and in product rows for two stores, so one price change can be traced through
    ''' every table.
    ''' </summary>
    <Fact>
    Public Sub Update_with_ALL_DKIN_Chg_spreads_the_new_price_over_every_record_of_the_JAN()
        Dim cnnMate = FncNew_DB()
        Dim intSEQ_A = FncInsert_Slip(cnnMate, 1, FncLine(1, JAN, 3, 100, 200)).mudtKey.intSEQ
        Dim intSEQ_B = FncInsert_Slip(cnnMate, 1, FncLine(1, JAN, 2, 100, 200), FncLine(2, 4900000000002, 1, 50, 80)).mudtKey.intSEQ
        FncExec(cnnMate, "INSERT INTO ZAITZ (KAISYA, TENPO, JAN, ZKOSU, DKIN, DKINS, ZDKEI, ZDKEIS) VALUES (1, 6, " & JAN & ", 10, 100, 100, 1000, 1000)")
        FncExec(cnnMate, "INSERT INTO IDOTM (KAISYA, TENPO, SEQ, GYO, JAN, KOSU, DKIN, DKINS, DKEI, DKEIS) VALUES (1, 6, 1, 1, " & JAN & ", 4, 100, 100, 400, 400)")
        FncExec(cnnMate, "INSERT INTO URTZM (KAISYA, TENPO, SEQ, GYO, JAN, KOSU, GENKIN, GENKINS, GENKEI, GENKEIS) VALUES (1, 6, 1, 1, " & JAN & ", 5, 100, 100, 500, 500)")
        FncExec(cnnMate, "INSERT INTO SYOHN (KAISYA, TENPO, CD, DKIN, DKINS) VALUES (1, 5, " & JAN & ", 100, 100)")
        FncExec(cnnMate, "INSERT INTO SYOHN (KAISYA, TENPO, CD, DKIN, DKINS) VALUES (1, 6, " & JAN & ", 100, 100)")

        ' At 120 with the flag on, each table is recomputed from its own quantity: slip B
        ' 2×120=240 with total 240+50=290, slip A total 3×120=360, stock 10×120=1200, movement
        ' 4×120=480 and sales 5×120=600. Both SYOHN rows take 120.
        SubUpdate(cnnMate, intSEQ_A, 120, 1)

        Assert.Equal(120L, FncValue(cnnMate, "SELECT DKIN FROM SITZM WHERE SEQ = " & intSEQ_B & " AND JAN = " & JAN))
        Assert.Equal(240L, FncValue(cnnMate, "SELECT DKEI FROM SITZM WHERE SEQ = " & intSEQ_B & " AND JAN = " & JAN))
        Assert.Equal(290L, FncValue(cnnMate, "SELECT TDKEI FROM SITZT WHERE SEQ = " & intSEQ_B))
        Assert.Equal(360L, FncValue(cnnMate, "SELECT TDKEI FROM SITZT WHERE SEQ = " & intSEQ_A))
        Assert.Equal(1200L, FncValue(cnnMate, "SELECT ZDKEI FROM ZAITZ"))
        Assert.Equal(480L, FncValue(cnnMate, "SELECT DKEI FROM IDOTM"))
        Assert.Equal(600L, FncValue(cnnMate, "SELECT GENKEI FROM URTZM"))
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHN WHERE DKIN = 120"))

        ' At 150 with the flag off, only slip A changes (3×150=450), and every figure set by the
        ' earlier change stays as it was.
        SubUpdate(cnnMate, intSEQ_A, 150, 0)

        Assert.Equal(450L, FncValue(cnnMate, "SELECT DKEI FROM SITZM WHERE SEQ = " & intSEQ_A))
        Assert.Equal(240L, FncValue(cnnMate, "SELECT DKEI FROM SITZM WHERE SEQ = " & intSEQ_B & " AND JAN = " & JAN))
        Assert.Equal(290L, FncValue(cnnMate, "SELECT TDKEI FROM SITZT WHERE SEQ = " & intSEQ_B))
        Assert.Equal(1200L, FncValue(cnnMate, "SELECT ZDKEI FROM ZAITZ"))
        Assert.Equal(480L, FncValue(cnnMate, "SELECT DKEI FROM IDOTM"))
        Assert.Equal(600L, FncValue(cnnMate, "SELECT GENKEI FROM URTZM"))
        Assert.Equal(2L, FncValue(cnnMate, "SELECT COUNT(*) FROM SYOHN WHERE DKIN = 120"))
        cnnMate.Close()
    End Sub

End Class
