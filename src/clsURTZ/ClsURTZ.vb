Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.clsURTZ

    ''' <summary>
    ''' Sales slips: lines in URTZM.
    ''' </summary>
    Public Class ClsURTZ

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

        ''' <summary>
        ''' Set these before calling the update. Every URTZM row of this company and JAN is
        ''' rewritten, whatever its store or slip.
        ''' </summary>
        Public mintKaisya As Integer        '会社
        Public mlngJAN As Long              'JAN

        ''' <summary>
        ''' Passed to FncParam_Write_Exec with each write as this class's program ID.
        ''' </summary>
        Private Const C_PGMID As String = "clsURTZ"

        '機能：そのJANの売上明細に新しい原価単価を載せ、原価額を数量から作り直す
        Public Function Fnc売上_原価変更処理(ByVal intSysDate As Integer, _
                                             ByVal intSysTime As Integer, _
                                             ByVal decDKIN As Decimal, _
                                             ByVal decDKINS As Decimal) As Boolean
            ' Builds one UPDATE and hands its :name parameters to FncParam_Write_Exec as
            ' name/value pairs without the colon. The write runs inside mtrnOracle, so it commits
            ' or rolls back with the caller's other writes. The method returns the helper's
            ' Boolean.
            Dim strSQL As String = ""
            strSQL = strSQL & " UPDATE URTZM SET "
            strSQL = strSQL & "   GENKIN  = :DKIN "
            strSQL = strSQL & "  ,GENKINS = :DKINS "
            ' Totals are recomputed per row from that row's own KOSU: KOSU 5 at a new cost of 120
            ' gives GENKEI 600.
            strSQL = strSQL & "  ,GENKEI  = KOSU * :DKIN "
            strSQL = strSQL & "  ,GENKEIS = KOSU * :DKINS "
            strSQL = strSQL & "  ,HENDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSDATE = :SYSDATE "
            strSQL = strSQL & "  ,KOSTIME = :SYSTIME "
            strSQL = strSQL & " WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "   AND JAN    = :JAN "

            Fnc売上_原価変更処理 = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                        "DKIN", decDKIN, "DKINS", decDKINS, _
                                        "SYSDATE", intSysDate, "SYSTIME", intSysTime, _
                                        "KAISYA", mintKaisya, "JAN", mlngJAN)
        End Function

    End Class

End Namespace
