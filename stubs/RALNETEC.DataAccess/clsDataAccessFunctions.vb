' Stand-in for the maker's RALNETEC.DataAccess.clsDataAccessFunctions: runs each statement on the
' PostgreSQL database that the calling program's .config names (sections DataSource and TCDataSource),
' after TSqlRewriter has rewritten the T-SQL that no PostgreSQL definition can bridge.
Imports System.Configuration
Imports System.Data.SqlClient
Imports Npgsql

Namespace RALNETEC.DataAccess

    Public Class clsDataAccessFunctions

        Public Shared ReadOnly Property DBUser() As String
            Get
                Return "dbo."
            End Get
        End Property

        Friend Shared Function GetSetting(ByVal psDataSource As String, ByVal psKey As String) As String
            Dim loSection As Object = ConfigurationSettings.GetConfig(psDataSource)
            If loSection Is Nothing Then Throw New ConfigurationErrorsException("Section " & psDataSource & " is missing.")
            Return CStr(loSection(psKey))
        End Function

        Public Shared Function GetDataSourceType() As String
            Return GetSetting("DataSource", "DataSourceType")
        End Function

        Private Shared Function OpenCommand(ByVal psSQL As String, ByVal psDataSource As String) As NpgsqlCommand
            Dim loConnection As New NpgsqlConnection(GetSetting(psDataSource, "ConnectionString"))
            loConnection.Open()
            Return New NpgsqlCommand(TSqlRewriter.Rewrite(psSQL), loConnection)
        End Function

        Private Shared Function Fill(ByVal poCommand As NpgsqlCommand, ByVal psTable As String) As DataSet
            Dim loDataSet As New DataSet
            Using poCommand.Connection
                Dim loAdapter As New NpgsqlDataAdapter(poCommand)
                If String.IsNullOrEmpty(psTable) Then loAdapter.Fill(loDataSet) Else loAdapter.Fill(loDataSet, psTable)
            End Using
            Return loDataSet
        End Function

        Public Shared Function GetData(ByVal psSQL As String, Optional ByVal psTable As String = "", Optional ByVal poParams As SqlParameter() = Nothing, Optional ByVal psDataSource As String = "DataSource") As DataSet
            Dim loCommand As NpgsqlCommand = OpenCommand(psSQL, psDataSource)
            If poParams IsNot Nothing Then
                For Each loParam As SqlParameter In poParams
                    loCommand.Parameters.AddWithValue(loParam.ParameterName.TrimStart("@"c), If(loParam.Value, DBNull.Value))
                Next
            End If
            Return Fill(loCommand, psTable)
        End Function

        Public Shared Function GetValue(ByVal psSQL As String, Optional ByVal psDataSource As String = "DataSource") As Object
            Using loCommand As NpgsqlCommand = OpenCommand(psSQL, psDataSource)
                Using loCommand.Connection
                    Return loCommand.ExecuteScalar()
                End Using
            End Using
        End Function

        Public Shared Function UpdateData(ByVal psSQL As String, Optional ByVal psDataSource As String = "DataSource") As Integer
            Using loCommand As NpgsqlCommand = OpenCommand(psSQL, psDataSource)
                Using loCommand.Connection
                    Return loCommand.ExecuteNonQuery()
                End Using
            End Using
        End Function

        ' A procedure is a set-returning function: its parameters are passed in their given order.
        Public Function GetProcedureResult(ByVal psProcedure As String, ByVal poParams As SqlParameter(), Optional ByVal psDataSource As String = "DataSource") As DataSet
            Dim lsArgs As New List(Of String)
            For liIndex As Integer = 0 To If(poParams Is Nothing, 0, poParams.Length) - 1
                lsArgs.Add("@p" & liIndex)
            Next
            Dim loCommand As NpgsqlCommand = OpenCommand("SELECT * FROM dbo." & psProcedure & "(" & String.Join(",", lsArgs) & ")", psDataSource)
            For liIndex As Integer = 0 To lsArgs.Count - 1
                loCommand.Parameters.AddWithValue("p" & liIndex, If(poParams(liIndex).Value, DBNull.Value))
            Next
            Return Fill(loCommand, "")
        End Function

    End Class

End Namespace
