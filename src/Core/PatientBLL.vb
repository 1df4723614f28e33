Namespace Cylaza.Mediware.CAS.Core

    Public Class PatientBLL

        ''' <summary>A typed patient number in its stored form: digits are padded to the configured length.</summary>
        Public Function PatientNumberConvert(ByVal ptNo As String) As String
            ' Upper-casing comes before the digit test, so " ab12 " comes back as "AB12",
            ' unpadded; a blank number returns without a query.
            ptNo = ptNo.Trim().ToUpperInvariant()
            If ptNo = "" OrElse Not ptNo.All(AddressOf Char.IsDigit) Then Return ptNo
            Dim dt As DataTable = DataAccess.GetTable("SELECT opn_ptnolength FROM regsettings")
            ' Takes the length from the first regsettings row: with 8, "123" becomes "00000123";
            ' PadLeft never cuts, so a longer number stays whole.
            Return ptNo.PadLeft(CInt(dt.Rows(0)(0)), "0"c)
        End Function

        Public Function LoadPassportDetails(ByVal ptNo As String) As DataTable
            ' Exact match on pt_no, so the number must be in its stored form.
            Return DataAccess.GetTable("SELECT cfc_passportno AS ""PASSNO"", cfd_passportexpiry AS ""PASSPORTEXPIRY"", nc_code AS ""NC_CODE"" " &
                                       "FROM patientpassport WHERE pt_no = @p0", ptNo)
        End Function

    End Class

End Namespace
