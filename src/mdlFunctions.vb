''' <summary>
''' Converts a comma-separated string into single-quoted values with embedded quotes doubled after
''' trimming only its outer ends, so "O'Neil,b" becomes "'O''Neil','b'".
''' </summary>
Module mdlFunctions

#Region " Constants Declaration "
    Public Const TCDataSource As String = "TCDataSource"
#End Region

#Region "Global Function Definitions "

    Public Function GetComma(ByVal psInputString As String) As String
        psInputString = Trim(psInputString)
        Return ("'" + Replace(Replace(psInputString, "'", "''"), ",", "','") + "'")
    End Function

#End Region

End Module
