' Stand-in for the maker's RALNETEC.DataAccess.clsFunctions: the error log and the database name.
Namespace RALNETEC.DataAccess

    Public Class clsFunctions

        Public Shared Sub ErrorLog(ByVal pdtDate As Date, ByVal psAssembly As String, ByVal psClass As String, ByVal psMethod As String, ByVal psMessage As String)
            Console.Error.WriteLine(pdtDate.ToString("yyyy-MM-dd") & " " & psAssembly & " " & psClass & "." & psMethod & ": " & psMessage)
        End Sub

        Public Shared Function GetDatabaseName(ByVal psDataSource As String) As String
            Return clsDataAccessFunctions.GetSetting(psDataSource, "DatabaseName")
        End Function

    End Class

End Namespace
