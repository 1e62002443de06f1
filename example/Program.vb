Imports System.Data.OracleClient
Imports SITZ = clsSITZ_DI.ClsSITZ_DI

' Does a caller's part: registers a purchase slip of two lines with its total row in sitz.db of
' the current folder (made from the shipped schema when it does not exist yet), then reads it back.
Module Program

    Function Main() As Integer
        ' The database file is looked for in the current folder, while schema.sql is read from the
        ' program's own folder.
        Dim strFile As String = IO.Path.GetFullPath("sitz.db")
        ' This is decided before the connection is opened, so the schema runs only when the file
        ' was missing at start.
        Dim blnNew As Boolean = Not IO.File.Exists(strFile)
        Dim cnnMate As New OracleConnection
        cnnMate.ConnectionString = "Data Source=" & strFile
        cnnMate.Open()
        If blnNew Then
            Dim cmdMate As New OracleCommand
            cmdMate.Connection = cnnMate
            ' The whole schema file is sent as a single command text.
            cmdMate.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql"))
            cmdMate.ExecuteNonQuery()
        End If

        Dim objSITZ As SITZ = FncNew_SITZ(cnnMate)
        ' Today's date as an eight-digit YYYYMMDD integer, used as the slip date on every line and
        ' on the total row.
        Dim intS_DATE As Integer = CInt(Format(Now, "yyyyMMdd"))
        ' The line arrays are used from index 1. The Max count tells the slip class how many lines
        ' are filled, and a ReDim to that count leaves index 0 unused.
        objSITZ.mintM_udt_Max = 2
        ReDim objSITZ.mudtM(2)
        SubSet_Line(objSITZ.mudtM(1), 1, intS_DATE, 4901234567890, 3, 120, 200)
        SubSet_Line(objSITZ.mudtM(2), 2, intS_DATE, 4901234567891, 2, 50, 80)
        objSITZ.mintT_udt_Max = 1
        ReDim objSITZ.mudtT(1)
        ' The total row sums the lines: TKOSU 3+2=5, TDKEI 360+100=460, TUKEI 600+160=760. Its
        ' supplier 300 matches the lines'.
        With objSITZ.mudtT(1)
            .intGYO = 1
            .intS_DATE = intS_DATE
            .intSIIRE = 300
            .strMEMO = ""
            For intLine As Integer = 1 To 2
                .decTKOSU += objSITZ.mudtM(intLine).decKOSU
                .decTDKEI += objSITZ.mudtM(intLine).decDKEI
                .decTUKEI += objSITZ.mudtM(intLine).decUKEI
            Next
        End With
        ' Exit code 1 marks failure. Code 0 is returned only after the slip has been read back and
        ' printed.
        If Not objSITZ.FncSITZ_Insert_Syori() Then
            Console.WriteLine("The slip was not registered (see clsCommDB.log).")
            Return 1
        End If

        ' A fresh object with the same company, store, kind and slip number reads the slip back.
        ' Only the SEQ is copied over from the writing object.
        Dim objRead As SITZ = FncNew_SITZ(cnnMate)
        objRead.mudtKey.intSEQ = objSITZ.mudtKey.intSEQ
        If Not objRead.FncSITZ_DATA_Get() Then
            Console.WriteLine("The slip was not read back (see clsCommDB.log).")
            Return 1
        End If
        With objRead.mudtKey
            Console.WriteLine("Slip SEQ {0}  DENP {1}  company {2}  store {3}  kind {4}", .intSEQ, .intDENP, objRead.mintKaisya, .intTENPO, .intKUBN)
        End With
        ' mintM_Raed_Max is set by the read and bounds the printed lines.
        For intLine As Integer = 1 To objRead.mintM_Raed_Max
            With objRead.mudtM(intLine)
                Console.WriteLine("  line {0}  JAN {1}  KOSU {2}  DKIN {3}  DKEI {4}  UKIN {5}  UKEI {6}", .intGYO, .lngJAN, .decKOSU, .decDKIN, .decDKEI, .decUKIN, .decUKEI)
            End With
        Next
        With objRead.mudtT(1)
            Console.WriteLine("  total  TKOSU {0}  TDKEI {1}  TUKEI {2}", .decTKOSU, .decTDKEI, .decTUKEI)
        End With
        cnnMate.Close()
        Return 0
    End Function

    ''' <summary>
    ''' Both the slip object and its common DB object get the caller's connection, because
    ''' mclsCommDB numbers SEQs on its own mcnnMate. Company, store, kind, slip number, person,
    ''' terminal and program ID are fixed sample values.
    ''' </summary>
    Private Function FncNew_SITZ(ByVal cnnMate As OracleConnection) As SITZ
        Dim objSITZ As New SITZ
        objSITZ.mcnnMate = cnnMate
        objSITZ.mobjcommDB.mcnnMate = cnnMate
        objSITZ.mintKaisya = 1
        objSITZ.mudtKey.intKAISYA = 1
        objSITZ.mudtKey.intTENPO = 5
        objSITZ.mudtKey.intKUBN = 1
        objSITZ.mudtKey.intDENP = 1001
        objSITZ.mlngTANTO = 7
        objSITZ.mintTNMTNO = 3
        objSITZ.mstrPGMID = "EXAMPLE"
        Return objSITZ
    End Function

    ''' <summary>
    ''' ByRef lets the caller pass an array element and have it filled in place. The standard prices
    ''' DKINS and UKINS are set equal to the actual ones, and each amount is quantity times price.
    ''' </summary>
    Private Sub SubSet_Line(ByRef udtM As SITZ.Data_M, ByVal intGYO As Integer, ByVal intS_DATE As Integer, _
                            ByVal lngJAN As Long, ByVal decKOSU As Decimal, ByVal decDKIN As Decimal, ByVal decUKIN As Decimal)
        udtM.intGYO = intGYO
        udtM.intS_DATE = intS_DATE
        udtM.intSIIRE = 300
        udtM.lngJAN = lngJAN
        udtM.strHINBAN = ""
        udtM.decKOSU = decKOSU
        udtM.decDKIN = decDKIN
        udtM.decDKINS = decDKIN
        udtM.decUKIN = decUKIN
        udtM.decUKINS = decUKIN
        udtM.decDKEI = decKOSU * decDKIN
        udtM.decUKEI = decKOSU * decUKIN
    End Sub

End Module
