Imports System.Data.OracleClient
Imports Xunit
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

' Every ClsSITZ_DI appends to the same clsCommDB.log.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' A fresh stand-in database made from the shipped schema, joined to ClsSITZ_DI as a caller does.
Module TestDB

    ''' <summary>
    ''' Every slip key and every product row uses these, and FncZKOSU filters on TENPO.
    ''' </summary>
    Public Const KAISYA As Integer = 1
    Public Const TENPO As Integer = 5

    ''' <summary>
    ''' Each call opens a new database file in the temp folder named by a fresh GUID, so tests share
    ''' no rows. schema.sql is read from the test output folder and run as one command. Each test
    ''' closes the connection itself.
    ''' </summary>
    Public Function FncNew_DB() As OracleConnection
        Dim cnnMate As New OracleConnection
        cnnMate.ConnectionString = "Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        cnnMate.Open()
        FncExec(cnnMate, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
        Return cnnMate
    End Function

    ''' <summary>
    ''' The connection goes to both the object and its mobjcommDB so that both work on the same
    ''' database. Every slip made here gets slip number 1001 and terminal 3 unless a test changes
    ''' them.
    ''' </summary>
    Public Function FncNew_SITZ(ByVal cnnMate As OracleConnection, ByVal intKUBN As Integer) As SITZ
        Dim objSITZ As New SITZ
        objSITZ.mcnnMate = cnnMate
        objSITZ.mobjcommDB.mcnnMate = cnnMate
        objSITZ.mintKaisya = KAISYA
        objSITZ.mudtKey.intKAISYA = KAISYA
        objSITZ.mudtKey.intTENPO = TENPO
        objSITZ.mudtKey.intKUBN = intKUBN
        objSITZ.mudtKey.intDENP = 1001
        objSITZ.mlngTANTO = 7
        objSITZ.mintTNMTNO = 3
        objSITZ.mstrPGMID = "TEST"
        Return objSITZ
    End Function

    ''' <summary>
    ''' Builds a line dated today, with DKINS and UKINS copied from the prices. Totals are
    ''' multiplied, so 3 at 100 and 200 gives DKEI 300 and UKEI 600.
    ''' </summary>
    Public Function FncLine(ByVal intGYO As Integer, ByVal lngJAN As Long, ByVal decKOSU As Decimal, _
                            ByVal decDKIN As Decimal, ByVal decUKIN As Decimal) As SITZ.Data_M
        Dim udtM As New SITZ.Data_M
        udtM.intGYO = intGYO
        udtM.intS_DATE = CInt(Format(Now, "yyyyMMdd"))
        udtM.intSIIRE = 300
        udtM.lngJAN = lngJAN
        udtM.strHINBAN = "H" & intGYO
        udtM.decKOSU = decKOSU
        udtM.decDKIN = decDKIN
        udtM.decDKINS = decDKIN
        udtM.decUKIN = decUKIN
        udtM.decUKINS = decUKIN
        udtM.decDKEI = decKOSU * decDKIN
        udtM.decUKEI = decKOSU * decUKIN
        udtM.strCOLONAME = "赤"
        udtM.strSIZENAME = "M"
        Return udtM
    End Function

    ''' <summary>
    ''' The arrays are 1-based: ReDim to Length gives indexes 0..n and CopyTo starts at 1, leaving
    ''' index 0 empty. The single totals row sums the lines, so KOSU 3 and 2 give TKOSU 5. Its date
    ''' and SIIRE come from the first line, so at least one line is required.
    ''' </summary>
    Public Sub SubSet_Slip(ByVal objSITZ As SITZ, ByVal ParamArray udtLines() As SITZ.Data_M)
        objSITZ.mintM_udt_Max = udtLines.Length
        ReDim objSITZ.mudtM(udtLines.Length)
        udtLines.CopyTo(objSITZ.mudtM, 1)
        Dim udtT As New SITZ.Data_T
        udtT.intGYO = 1
        udtT.intS_DATE = udtLines(0).intS_DATE
        udtT.intSIIRE = udtLines(0).intSIIRE
        udtT.strMEMO = ""
        For Each udtM As SITZ.Data_M In udtLines
            udtT.decTKOSU += udtM.decKOSU
            udtT.decTDKEI += udtM.decDKEI
            udtT.decTUKEI += udtM.decUKEI
        Next
        objSITZ.mintT_udt_Max = 1
        objSITZ.mudtT = New SITZ.Data_T() {Nothing, udtT}
    End Sub

    ''' <summary>
    ''' Asserts that the insert succeeded and returns the object, so a test can read the SEQ placed
    ''' in mudtKey.
    ''' </summary>
    Public Function FncInsert_Slip(ByVal cnnMate As OracleConnection, ByVal intKUBN As Integer, _
                                   ByVal ParamArray udtLines() As SITZ.Data_M) As SITZ
        Dim objSITZ As SITZ = FncNew_SITZ(cnnMate, intKUBN)
        SubSet_Slip(objSITZ, udtLines)
        Assert.True(objSITZ.FncSITZ_Insert_Syori())
        Return objSITZ
    End Function

    ' A sub row of the line at mudtM index intParent.
    Public Sub SubAdd_Bara(ByVal objSITZ As SITZ, ByVal intParent As Integer, ByVal udtMB As SITZ.Data_M)
        objSITZ.mintMB_udt_Max += 1
        ReDim Preserve objSITZ.mudtMB(objSITZ.mintMB_udt_Max)
        udtMB.intLine = intParent
        udtMB.intBGYO = objSITZ.mintMB_udt_Max
        objSITZ.mudtMB(objSITZ.mintMB_udt_Max) = udtMB
    End Sub

    ''' <summary>
    ''' Deleting first means that repeated calls leave a single row for the SUB value.
    ''' </summary>
    Public Sub SubSNAME(ByVal cnnMate As OracleConnection, ByVal intSUB As Integer, ByVal decVALUE1 As Decimal)
        FncExec(cnnMate, "DELETE FROM SNAME WHERE SUB = " & intSUB)
        FncExec(cnnMate, "INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1) VALUES (1, 999, " & intSUB & ", " & decVALUE1 & ")")
    End Sub

    Public Sub SubSYOHN(ByVal cnnMate As OracleConnection, ByVal intTenpo As Integer, ByVal lngJAN As Long)
        ' Stock starts at 0, so each test reads the change made by the slip directly.
        FncExec(cnnMate, "INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, DKIN, ZKOSU, SSDATE) VALUES (1, " & intTenpo & ", " & lngJAN & ", 'X', 100, 0, 0)")
    End Sub

    Public Function FncDec(ByVal cnnMate As OracleConnection, ByVal strSQL As String) As Decimal
        Return CDec(FncValue(cnnMate, strSQL))
    End Function

    Public Sub FncExec(ByVal cnnMate As OracleConnection, ByVal strSQL As String)
        Dim cmdMate As New OracleCommand
        cmdMate.Connection = cnnMate
        cmdMate.CommandText = strSQL
        cmdMate.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row; the GROUP_CONCAT checks in QueryTests rely on
    ''' this.
    ''' </summary>
    Public Function FncValue(ByVal cnnMate As OracleConnection, ByVal strSQL As String) As Object
        Dim cmdMate As New OracleCommand
        cmdMate.Connection = cnnMate
        cmdMate.CommandText = strSQL
        Return cmdMate.ExecuteScalar()
    End Function

End Module
