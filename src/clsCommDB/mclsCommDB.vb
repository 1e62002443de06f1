Option Strict Off
Option Explicit On
Imports System.Data.OracleClient

Namespace Global.clsCommDB

    ''' <summary>
    ''' Common DB object: the settings of clsCommDB.xml, the caller's connection, the system date,
    ''' the numbering of slip and history SEQs, and the log file.
    ''' </summary>
    Public Class mclsCommDB

        '機能：初期設定ファイル(clsCommDB.xml)の項目定義
        Public Structure Data_Xml
            Public XmlMATE As Integer           'MATE区分
            Public Xml発仕分配 As Integer       '発注・仕入分配
            Public Xml会社 As Integer           'その他名マスターの会社
            Public Xml最終仕入Set As Integer    '1:最終仕入情報を保持
            Public Xml履歴実行 As Boolean       'True:仕入明細履歴を書込み
        End Structure

        ''' <summary>
        ''' Filled once by the constructor from clsCommDB.xml in the program folder.
        ''' </summary>
        Public Xml初期設定 As Data_Xml
        Public mcnnMate As OracleConnection

        ''' <summary>
        ''' Both stay 0 until pfcGetSysdate is called. The other classes read them for the HENDATE,
        ''' KOSDATE and KOSTIME stamps.
        ''' </summary>
        Public mintSYSDATE As Integer           'SySDATE(YYYYMMDD)
        Public mintSYSDATE_Time As Integer      'SySTIME(HHMMSS)
        ''' <summary>
        ''' These hold the last number taken by pfcGetSirtzSEQ_999 and pfcGetSirtzSEQ_888
        ''' respectively.
        ''' </summary>
        Public mintSirtzSEQ_999 As Integer      '仕入伝票連番
        Public mintSirtzSEQ_888 As Integer      '仕入明細履歴連番

        Private Const C_PGMID As String = "clsCommDB"

        ''' <summary>
        ''' Each of the five elements MATE, 発仕分配, 会社, 最終仕入Set and 履歴実行 must exist under the root and
        ''' hold an integer, or the constructor throws. 履歴実行 becomes True only for the value 1.
        ''' </summary>
        Public Sub New()
            Dim objXml As New System.Xml.XmlDocument
            objXml.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clsCommDB.xml"))
            With objXml.DocumentElement
                Xml初期設定.XmlMATE = CInt(.Item("MATE").InnerText)
                Xml初期設定.Xml発仕分配 = CInt(.Item("発仕分配").InnerText)
                Xml初期設定.Xml会社 = CInt(.Item("会社").InnerText)
                Xml初期設定.Xml最終仕入Set = CInt(.Item("最終仕入Set").InnerText)
                Xml初期設定.Xml履歴実行 = (CInt(.Item("履歴実行").InnerText) = 1)
            End With
        End Sub

        Public Sub pfcGetSysdate()
            ' Now is read once so that date and time belong to the same instant. Format returns
            ' strings that Option Strict Off converts to Integer, so 09:30:05 becomes 93005 with
            ' the leading zero dropped.
            Dim datNow As Date = Now
            mintSYSDATE = Format(datNow, "yyyyMMdd")
            mintSYSDATE_Time = Format(datNow, "HHmmss")
        End Sub

        ''' <summary>
        ''' Key 999 of SAIBAN numbers slips, and key 888 numbers line-history rows.
        ''' </summary>
        Public Function pfcGetSirtzSEQ_999() As Boolean
            pfcGetSirtzSEQ_999 = FncSEQ_Get(999, mintSirtzSEQ_999)
        End Function

        Public Function pfcGetSirtzSEQ_888() As Boolean
            pfcGetSirtzSEQ_888 = FncSEQ_Get(888, mintSirtzSEQ_888)
        End Function

        '機能：採番テーブルから次の連番を取る
        Private Function FncSEQ_Get(ByVal intSKBN As Integer, ByRef intSEQ As Integer) As Boolean
            Dim strSQL As String = ""
            Try
                strSQL = " UPDATE SAIBAN SET SEQ = SEQ + 1 WHERE SKBN = :SKBN "
                FncParam_Command(mcnnMate, Nothing, strSQL, "SKBN", intSKBN).ExecuteNonQuery()
                strSQL = " SELECT SEQ FROM SAIBAN WHERE SKBN = :SKBN "
                intSEQ = FncParam_Command(mcnnMate, Nothing, strSQL, "SKBN", intSKBN).ExecuteScalar()
                FncSEQ_Get = True
            Catch objException As Exception
                psbログ出力ERR(C_PGMID, strSQL, objException)
                FncSEQ_Get = False
            End Try
        End Function

        ''' <summary>
        ''' Appends one timestamped line to clsCommDB.log in the program folder, creating the file
        ''' when it does not exist.
        ''' </summary>
        Public Sub psbログ出力(ByVal strMSG As String)
            IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clsCommDB.log"), _
                                  Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strMSG & vbCrLf)
        End Sub

        ''' <summary>
        ''' The line layout is program ID ,ERR ,SQL ,message. The message part is left out when no
        ''' exception is given.
        ''' </summary>
        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal objException As Exception)
            If objException Is Nothing Then
                psbログ出力(strPGMID & " ,ERR ," & strSQL)
            Else
                psbログ出力(strPGMID & " ,ERR ," & strSQL & " ," & objException.Message)
            End If
        End Sub

        '機能：パラメータ付きSQL文（値は :名前 , 値 の組で渡す）
        Friend Function FncParam_Command(ByVal cnnMate As OracleConnection, _
                                         ByVal trnOracle As OracleTransaction, _
                                         ByVal strSQL As String, _
                                         ByVal ParamArray objParam() As Object) As OracleCommand
            ' Parameters come as alternating name and value, with names given without the colon.
            ' The loop stops at UBound-1, so a trailing unpaired element is ignored: ("SKBN", 999)
            ' has UBound 1 and adds one parameter, while an empty array has UBound -1 and adds
            ' none. The command is only built here, not executed.
            FncParam_Command = New OracleCommand
            With FncParam_Command
                .Connection = cnnMate
                .Transaction = trnOracle
                .CommandText = strSQL
                For intI As Integer = 0 To UBound(objParam) - 1 Step 2
                    .Parameters.AddWithValue(objParam(intI), objParam(intI + 1))
                Next
            End With
        End Function

        '機能：パラメータ付きSQL文実行（Insert,Update,Delete) 失敗時はロールバックしてログ出力
        Friend Function FncParam_Write_Exec(ByVal cnnMate As OracleConnection, _
                                            ByVal trnOracle As OracleTransaction, _
                                            ByVal strPGMID As String, _
                                            ByVal strSQL As String, _
                                            ByVal ParamArray objParam() As Object) As Boolean
            ' The parameter array is passed on as it stands. The row count is not checked, so a
            ' statement that matches no row still returns True. On any exception the given
            ' transaction is rolled back before logging and False is returned, so callers pass
            ' their live transaction.
            Try
                FncParam_Command(cnnMate, trnOracle, strSQL, objParam).ExecuteNonQuery()
                FncParam_Write_Exec = True
            Catch objException As Exception
                trnOracle.Rollback()
                psbログ出力ERR(strPGMID, strSQL, objException)
                FncParam_Write_Exec = False
            End Try
        End Function

    End Class

End Namespace
