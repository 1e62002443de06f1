Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.clsHINBAN

    ''' <summary>
    ''' Article-number master. ClsSITZ_DI only joins it to its connection and transaction.
    ''' </summary>
    Public Class mclsHINBAN

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

    End Class

End Namespace
