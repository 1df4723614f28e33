Imports Npgsql

''' <summary>Reads what the site stored, in the database that run.sh started.</summary>
Public Module Database
    ''' <summary>
    ''' Points at the local billing database; DB_PORT overrides the port, and 5433 is used when it
    ''' is unset.
    ''' </summary>
    Private ReadOnly ConnectionString As String = "Host=127.0.0.1;Port=" & If(Environment.GetEnvironmentVariable("DB_PORT"), "5433") & ";Database=billing;Username=billing"

    ''' <summary>Runs the SQL with values as @p0, @p1, ...; returns the first row as text (dates as yyyy-MM-dd), or Nothing.</summary>
    Public Function Row(ByVal sql As String, ParamArray values() As Object) As Dictionary(Of String, String)
        Using con As New NpgsqlConnection(ConnectionString)
            con.Open()
            Using cmd As New NpgsqlCommand(sql, con)
                ' Parameters are named p0, p1, ... by position, so the first value fills @p0 in
                ' the SQL.
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Using reader = cmd.ExecuteReader()
                    ' A query with no rows gives Nothing, and Scalar passes that on.
                    If Not reader.Read() Then Return Nothing
                    ' Maps each column name of the first row to its text, with DateOnly values
                    ' written as yyyy-MM-dd, e.g. 1990-06-15.
                    Return Enumerable.Range(0, reader.FieldCount).ToDictionary(Function(i) reader.GetName(i), Function(i) If(TypeOf reader.GetValue(i) Is DateOnly, CType(reader.GetValue(i), DateOnly).ToString("yyyy-MM-dd"), reader.GetValue(i).ToString()))
                End Using
            End Using
        End Using
    End Function

    Public Function Scalar(ByVal sql As String, ParamArray values() As Object) As String
        Dim found = Row(sql, values)
        ' Meant for one-column queries: gives that column's text from the first row, or Nothing
        ' when there is no row.
        Return If(found Is Nothing, Nothing, found.Values.First())
    End Function

    Public Function PatientCount(ByVal firstName As String) As Long
        ' UPPER on both sides makes the match ignore case, so a lowercased copy of the name is
        ' counted too.
        Return CLng(Scalar("SELECT COUNT(*) FROM patient WHERE UPPER(ptc_firstname) = UPPER(@p0)", firstName))
    End Function
End Module
