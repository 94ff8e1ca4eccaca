' Calls the site-visit report on the database and prints the rows it returns.
Module Program
    Sub Main()
        Dim loData As DataSet = New RALNETEC.BPAMS.Reports.Reports().GetSiteVisiteReport(sDeptNm:="ALL", sCaseTrack:="ALL")
        If loData Is Nothing Then
            Console.WriteLine("The report failed; see the error log above.")
            Environment.Exit(1)
        End If
        For Each loRow As DataRow In loData.Tables(0).Rows
            Console.WriteLine("{0}  {1}  due {2:yyyy-MM-dd}  {3}", loRow("BcpNo"), loRow("BIName"), loRow("SiteVisitDueDate"), loRow("Remarks"))
        Next
        Console.WriteLine("{0} row(s)", loData.Tables(0).Rows.Count)
    End Sub
End Module
