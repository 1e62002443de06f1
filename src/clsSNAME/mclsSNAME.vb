Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.clsSNAME

    ''' <summary>
    ''' Other-names master SNAME: one VALUE1 for each company, MAIN and SUB.
    ''' </summary>
    Public Class mclsSNAME

        '機能：その他名マスターの項目定義
        Public Structure Data_SNAME
            Public mintKAISYA As Integer
            Public mintMAIN As Integer
            Public mlngSUB As Long
            Public mdecVALUE1 As Decimal
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        ''' <summary>
        ''' Element 0 carries both the key set by the caller and the VALUE1 read back.
        ''' </summary>
        Public mudtSNAME(0) As Data_SNAME

        Private Const C_PGMID As String = "clsSNAME"

        '機能：VALUE1の取得（該当あり:True）
        Public Function fncその他名_get() As Boolean
            fncその他名_get = False

            Dim strSQL As String = ""
            strSQL = strSQL & " SELECT VALUE1 FROM SNAME "
            strSQL = strSQL & " WHERE KAISYA = :KAISYA "
            strSQL = strSQL & "   AND MAIN   = :MAIN "
            strSQL = strSQL & "   AND SUB    = :SUB "
            Try
                With mudtSNAME(0)
                    ' No transaction is passed, so the lookup runs on the bare connection.
                    Dim objVALUE1 As Object = mobjcommDB.FncParam_Command(mcnnMate, Nothing, strSQL, _
                                "KAISYA", .mintKAISYA, "MAIN", .mintMAIN, "SUB", .mlngSUB).ExecuteScalar()
                    ' ExecuteScalar gives Nothing when no row matches: the result stays False and
                    ' VALUE1 keeps its earlier value. A row whose VALUE1 is null stores 0 and
                    ' returns True.
                    If objVALUE1 IsNot Nothing Then
                        .mdecVALUE1 = IIf(IsDBNull(objVALUE1), 0, objVALUE1)
                        fncその他名_get = True
                    End If
                End With
            Catch objException As Exception
                ' Errors are only logged, and the function returns False.
                mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, objException)
            End Try
        End Function

    End Class

End Namespace
