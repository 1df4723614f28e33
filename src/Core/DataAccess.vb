Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>PostgreSQL access for the BLL classes: the connection string "Billing" of web.config; values go as @p0, @p1, ...</summary>
    Friend Module DataAccess

        Function Open() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Billing").ConnectionString)
            con.Open()
            Return con
        End Function

        Private Function Command(ByVal con As NpgsqlConnection, ByVal tran As NpgsqlTransaction, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con, tran)
            For i As Integer = 0 To values.Length - 1
                Dim value As Object = values(i)
                If value Is Nothing OrElse (TypeOf value Is Date AndAlso CDate(value) = Date.MinValue) Then value = DBNull.Value
                cmd.Parameters.AddWithValue("p" & i, value)
            Next
            Return cmd
        End Function

        ''' <summary>The rows of a query, in a table named "Table" (a DataTable needs a name to be kept in ViewState).</summary>
        Function GetTable(ByVal sql As String, ParamArray values() As Object) As DataTable
            Using con As NpgsqlConnection = Open()
                Return GetTable(con, Nothing, sql, values)
            End Using
        End Function

        Function GetTable(ByVal con As NpgsqlConnection, ByVal tran As NpgsqlTransaction, ByVal sql As String, ByVal values() As Object) As DataTable
            Dim dt As New DataTable("Table")
            Using cmd As NpgsqlCommand = Command(con, tran, sql, values), reader As NpgsqlDataReader = cmd.ExecuteReader()
                dt.Load(reader)
            End Using
            Return dt
        End Function

        Function Execute(ByVal tran As NpgsqlTransaction, ByVal sql As String, ParamArray values() As Object) As Object
            Using cmd As NpgsqlCommand = Command(tran.Connection, tran, sql, values)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Inserts one row: the leading name/value pairs, then a column for each writable property of item (its name in lower case); returns the column named by returning.</summary>
        Function InsertRow(ByVal tran As NpgsqlTransaction, ByVal table As String, ByVal returning As String, ByVal item As Object, ParamArray pairs() As Object) As Object
            Dim names As New List(Of String)
            Dim values As New List(Of Object)
            For i As Integer = 0 To pairs.Length - 1 Step 2
                names.Add(CStr(pairs(i)))
                values.Add(pairs(i + 1))
            Next
            For Each prop As System.Reflection.PropertyInfo In item.GetType().GetProperties()
                If prop.CanWrite Then
                    names.Add(prop.Name.ToLowerInvariant())
                    values.Add(prop.GetValue(item, Nothing))
                End If
            Next
            Dim marks As New List(Of String)
            For i As Integer = 0 To names.Count - 1
                marks.Add("@p" & i)
            Next
            Return Execute(tran, "INSERT INTO " & table & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", marks) & ") RETURNING " & returning, values.ToArray())
        End Function

    End Module

End Namespace
