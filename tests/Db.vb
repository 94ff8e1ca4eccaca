Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Puts a test's own rows into the database that the reports read.
Public Module Db

    Private Function Open() As NpgsqlConnection
        Dim loConnection As New NpgsqlConnection(CStr(Configuration.ConfigurationSettings.GetConfig("DataSource")("ConnectionString")))
        loConnection.Open()
        Return loConnection
    End Function

    Private msLastTest As String

    ' Empties the named tables; the first call of a test empties every table, so that no other test's rows remain.
    Public Sub Reset(ParamArray psTables As String())
        Dim loTest = New Diagnostics.StackTrace().GetFrames().Select(Function(f) f.GetMethod()).First(Function(m) m.IsDefined(GetType(FactAttribute), False))
        If loTest.Name <> msLastTest Then
            msLastTest = loTest.Name
            Execute("DO $$ BEGIN EXECUTE (SELECT 'TRUNCATE ' || string_agg('dbo.' || quote_ident(tablename), ', ') FROM pg_tables WHERE schemaname = 'dbo'); END $$")
        Else
            Execute("TRUNCATE " & String.Join(", ", psTables.Select(Function(t) "dbo." & t)))
        End If
    End Sub

    ' Runs a statement of the test's own.
    Public Sub Execute(ByVal psSQL As String)
        Using loConnection As NpgsqlConnection = Open()
            Using loCommand As New NpgsqlCommand(psSQL, loConnection)
                loCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Adds one row: Insert("message", "msgid, msgclsid", 1, 6).
    Public Sub Insert(ByVal psTable As String, ByVal psColumns As String, ParamArray poValues As Object())
        Dim lsNames As String = String.Join(", ", Enumerable.Range(0, poValues.Length).Select(Function(i) "@p" & i))
        Using loConnection As NpgsqlConnection = Open()
            Using loCommand As New NpgsqlCommand("INSERT INTO dbo." & psTable & " (" & psColumns & ") VALUES (" & lsNames & ")", loConnection)
                For i As Integer = 0 To poValues.Length - 1
                    loCommand.Parameters.AddWithValue("p" & i, If(poValues(i), DBNull.Value))
                Next
                loCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' The rows of a report's first table, or a failure when the report returned Nothing.
    Public Function Rows(ByVal poData As DataSet) As DataRow()
        Assert.NotNull(poData)
        Return poData.Tables(0).Rows.Cast(Of DataRow)().ToArray()
    End Function

    ' One column of the rows as text; a NULL reads as "".
    Public Function Col(ByVal poRows As DataRow(), ByVal psName As String) As String()
        Return poRows.Select(Function(r) Convert.ToString(r(psName))).ToArray()
    End Function

    Public Function Col(ByVal poData As DataSet, ByVal psName As String) As String()
        Return Col(Rows(poData), psName)
    End Function

End Module
