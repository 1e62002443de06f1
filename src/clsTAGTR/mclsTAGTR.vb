Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.clsTAGTR

    ''' <summary>
    ''' Tag table TAGTR.
    ''' </summary>
    Public Class mclsTAGTR

        ''' <summary>
        ''' Set by the caller before the check, which passes no transaction.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

        Public mblnCMTEIKA As Boolean       'True:CM1,CM2,TAGTEIKA 対応中

        '機能：TAGTRのCM項目への問合せが通るかを保持する（150123 CM取込）
        Public Sub SubTAGTR_CMTEIKA_Check()
            Try
                ' Only whether the query runs counts; the scalar is discarded, so an empty TAGTR
                ' still gives True.
                mobjcommDB.FncParam_Command(mcnnMate, Nothing, _
                    " SELECT CM1, CM2, TAGTEIKA FROM TAGTR WHERE ROWNUM = 1 ").ExecuteScalar()
                mblnCMTEIKA = True
            Catch objException As Exception
                ' Any exception, whether from missing columns or from an unset connection or
                ' helper, gives False.
                mblnCMTEIKA = False
            End Try
        End Sub

    End Class

End Namespace
