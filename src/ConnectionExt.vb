' Works out which database engine an OLE DB connection targets from its provider string.
Imports System.Data.OleDb

Namespace MAP
Public Module ConnectionExt
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConnnectionType(ByVal MyConnection As OleDbConnection) As ConnectionTypeEnum
        ' Only the Jet 4.0 provider counts as Access; every other provider, including other Access
        ' providers, is reported as SqlServer.
        If MyConnection.Provider = "Microsoft.Jet.OLEDB.4.0" Then
            Return ConnectionTypeEnum.Access
        Else
            Return ConnectionTypeEnum.SqlServer
        End If

    End Function

End Module
End Namespace
