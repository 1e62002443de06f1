Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.ClsLASTSIIRE

    ''' <summary>
    ''' Last purchase LASTSIIRE: one row for each company, store and JAN.
    ''' </summary>
    Public Class mclsLastSiire

        ''' <summary>
        ''' The caller sets the connection and transaction. Writes run inside mtrnOracle, and a
        ''' failure rolls back that whole transaction, including the caller's earlier writes.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

        Public mintKAISYA As Integer        '会社
        Public mintTENPO As Integer         '店舗
        Public mlngJAN As Long              'JAN
        ''' <summary>
        ''' A YYYYMMDD integer, so numeric order is date order, which the update condition relies
        ''' on.
        ''' </summary>
        Public mintLDATE As Integer         '最終仕入日
        Public mintSIIRE As Integer         '仕入先
        Public mdecDKIN As Decimal          '仕入単価
        Public mdecDKINS As Decimal         '仕入単価（標準）
        Public mdecUKIN As Decimal          '売上単価
        Public mdecUKINS As Decimal         '売上単価（標準）
        Public mintTNMTNO As Integer        '端末番号
        Public mstrPGMID As String          'PGMID

        ''' <summary>
        ''' Written to the log as the source of errors.
        ''' </summary>
        Private Const C_PGMID As String = "clsLASTSIIRE"

        '機能：最終仕入の書込み（より新しい最終仕入日が既にあれば書かない）
        Public Function Fnc最終仕入書込み() As Boolean
            Dim strSQL As String = ""
            Dim intCount As Integer

            ' A count of the key decides between insert and update. If the count fails, the
            ' caller's transaction is rolled back, the SQL is logged and False is returned without
            ' writing.
            strSQL = " SELECT COUNT(*) FROM LASTSIIRE WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND JAN = :JAN "
            Try
                intCount = mobjcommDB.FncParam_Command(mcnnMate, mtrnOracle, strSQL, _
                                "KAISYA", mintKAISYA, "TENPO", mintTENPO, "JAN", mlngJAN).ExecuteScalar()
            Catch objException As Exception
                mtrnOracle.Rollback()
                mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, objException)
                Return False
            End Try

            strSQL = ""
            ' With no row yet, a new row is inserted with all values.
            If intCount = 0 Then
                strSQL = strSQL & " INSERT INTO LASTSIIRE "
                strSQL = strSQL & "   (KAISYA, TENPO, JAN, LDATE, SIIRE, DKIN, DKINS, UKIN, UKINS, TNMTNO, PGMID) "
                strSQL = strSQL & " VALUES "
                strSQL = strSQL & "   (:KAISYA, :TENPO, :JAN, :LDATE, :SIIRE, :DKIN, :DKINS, :UKIN, :UKINS, :TNMTNO, :PGMID) "
            Else
                ' An existing row is overwritten only when its LDATE is not later than the new
                ' one. If the stored date is later than mintLDATE, zero rows change and the row
                ' keeps the newer purchase, yet the function still returns True because the row
                ' count is not checked.
                strSQL = strSQL & " UPDATE LASTSIIRE SET "
                strSQL = strSQL & "   LDATE  = :LDATE "
                strSQL = strSQL & "  ,SIIRE  = :SIIRE "
                strSQL = strSQL & "  ,DKIN   = :DKIN "
                strSQL = strSQL & "  ,DKINS  = :DKINS "
                strSQL = strSQL & "  ,UKIN   = :UKIN "
                strSQL = strSQL & "  ,UKINS  = :UKINS "
                strSQL = strSQL & "  ,TNMTNO = :TNMTNO "
                strSQL = strSQL & "  ,PGMID  = :PGMID "
                strSQL = strSQL & " WHERE KAISYA = :KAISYA "
                strSQL = strSQL & "   AND TENPO  = :TENPO "
                strSQL = strSQL & "   AND JAN    = :JAN "
                strSQL = strSQL & "   AND LDATE <= :LDATE "
            End If

            ' Both statements use all eleven named parameters, so one call serves either branch.
            ' :LDATE in the update is bound once by name and used twice.
            Fnc最終仕入書込み = mobjcommDB.FncParam_Write_Exec(mcnnMate, mtrnOracle, C_PGMID, strSQL, _
                                    "KAISYA", mintKAISYA, "TENPO", mintTENPO, "JAN", mlngJAN, _
                                    "LDATE", mintLDATE, "SIIRE", mintSIIRE, _
                                    "DKIN", mdecDKIN, "DKINS", mdecDKINS, "UKIN", mdecUKIN, "UKINS", mdecUKINS, _
                                    "TNMTNO", mintTNMTNO, "PGMID", mstrPGMID)
        End Function

    End Class

End Namespace
