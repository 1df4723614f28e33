Namespace Cylaza.Mediware.CAS.Core

    Public Class OPBillBLL

        ''' <summary>Countries of residence (all when code is blank).</summary>
        Public Function GetCOR(ByVal code As String) As DataTable
            ' @p0 binds one value for both tests, so a blank code makes the first test true for
            ' every row; a Nothing code goes as NULL and matches no row.
            Return DataAccess.GetTable("SELECT ncc_country AS ""NCC_COUNTRY"", nc_code AS ""nc_code"" FROM nationality " &
                                       "WHERE @p0 = '' OR nc_code = @p0 ORDER BY ncc_country", code)
        End Function

    End Class

End Namespace
