Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

Public Class InsertTests

    <Fact>
    Public Sub Insert_then_DATA_Get_reads_the_slip_back()
        Dim cnnMate = FncNew_DB()
        Dim objSITZ = FncNew_SITZ(cnnMate, 1)
        SubSet_Slip(objSITZ, FncLine(1, 4901234567890, 3, 120, 200), FncLine(2, 4901234567891, 2, 50, 80))

        Assert.True(objSITZ.FncSITZ_Insert_Syori())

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

End Class
