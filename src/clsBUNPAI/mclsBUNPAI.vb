Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports clsCommDB

Namespace Global.clsBUNPAI

    ''' <summary>
    ''' Distribution table. ClsSITZ_DI only joins it to its connection and transaction.
    ''' </summary>
    Public Class mclsBUNPAI

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        Public mtrnOracle As OracleTransaction

    End Class

End Namespace
