Namespace Cylaza.Mediware.CAS.Core

    Public Class SettingsBLL

        ''' <summary>The nationality of that code when a code is given, else of that name (case ignored); type "T" or "" alike.</summary>
        Public Function GetNationality(ByVal nation As String, ByVal type As String, ByVal code As String) As DataTable
            If code.Trim() <> "" Then
                Return DataAccess.GetTable("SELECT ncc_nation AS ""NCC_NATION"", nc_code AS ""Nc_Code"" FROM nationality WHERE nc_code = @p0", code.Trim())
            End If
            Return DataAccess.GetTable("SELECT ncc_nation AS ""NCC_NATION"", nc_code AS ""Nc_Code"" FROM nationality WHERE UPPER(ncc_nation) = UPPER(@p0)", nation.Trim())
        End Function

        ''' <summary>Patient types (all when code and description are blank).</summary>
        Public Function Getpatienttype(ByVal code As String, ByVal description As String) As DataTable
            Return DataAccess.GetTable("SELECT pt_code AS ""PT_CODE"", ptc_desc AS ""PTC_DESC"" FROM patienttype " &
                                       "WHERE (@p0 = '' OR pt_code = @p0) AND (@p1 = '' OR ptc_desc = @p1) ORDER BY pt_code", code, description)
        End Function

    End Class

End Namespace
