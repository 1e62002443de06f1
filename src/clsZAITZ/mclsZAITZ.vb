Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.clsZAITZ

    ''' <summary>
    ''' Stock table ZAITZ: one row for each company, store and JAN.
    ''' </summary>
    Public Class mclsZAITZ

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

        ''' <summary>
        ''' Set these before calling. The WHERE has no store column, so each store's ZAITZ row for
        ''' this company and JAN is repriced.
        ''' </summary>
        Public mintZKAISYA As Integer       '会社
        Public mlngZJAN As Long             'JAN

        Private Const C_PGMID As String = "clsZAITZ"

        '機能：そのJANの全店の在庫に新しい仕入単価を載せ、在庫金額を数量から作り直す
        Public Function Fnc在庫_原価変更処理(ByVal intSysDate As Integer, _
                                             ByVal intSysTime As Integer, _
                                             ByVal decDKIN As Decimal, _
                                             ByVal decDKINS As Decimal) As Boolean
            ' Builds one UPDATE and passes its :name parameters to FncParam_Write_Exec as
            ' name/value pairs without the colon. It runs in mtrnOracle alongside the caller's
            ' other writes, and the method returns the helper's Boolean.
            Dim strSQL As String = ""
            strSQL = strSQL & " UPDATE ZAITZ SET "
            strSQL = strSQL & "   DKIN    = :DKIN "
            strSQL = strSQL & "  ,DKINS   = :DKINS "
            ' ZDKEI and ZDKEIS are recomputed from each row's ZKOSU: ZKOSU 10 at a new DKIN of 120
            ' gives ZDKEI 1200, and a row with ZKOSU 0 gets 0.
            strSQL = strSQL & "  ,ZDKEI   = ZKOSU * :DKIN "
            strSQL = strSQL & "  ,ZDKEIS  = ZKOSU * :DKINS "
            ' HENDATE and KOSDATE both take the one date parameter, and KOSTIME takes the time.
            strSQL = strSQL & "  ,HENDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSTIME = :SYSTIME "
            strSQL = strSQL & " WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "   AND JAN    = :JAN "

            Fnc在庫_原価変更処理 = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                        "DKIN", decDKIN, "DKINS", decDKINS, _
                                        "SYSDATE", intSysDate, "SYSTIME", intSysTime, _
                                        "KAISYA", mintZKAISYA, "JAN", mlngZJAN)
        End Function

    End Class

End Namespace
