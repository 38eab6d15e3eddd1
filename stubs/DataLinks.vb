' Stand-in for the Windows data-link dialog (MSDASC.DataLinks) and the ADO connection it edits, host parts
' that are not here: an input box lets the user edit the connection string; Cancel answers False.
Namespace ADODB
    Public Class Connection
        Public Property ConnectionString As String
    End Class
End Namespace

Namespace MSDASC
    Public Class DataLinks
        Public Function PromptEdit(connection As ADODB.Connection) As Boolean
            Dim edited = Microsoft.VisualBasic.Interaction.InputBox("Connection string", "Data Link Properties", connection.ConnectionString)
            If edited = "" Then Return False
            connection.ConnectionString = edited
            Return True
        End Function
    End Class
End Namespace
