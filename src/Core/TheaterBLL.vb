Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class TheaterBLL

        ''' <summary>Existing patients with the same first and last name (case ignored) and the same date of birth.</summary>
        Public Function ValidateDuplicatePatient(ByVal dto As PatientDto) As DataTable
            ' Names compare trimmed and upper-cased, and a NULL last name counts as '', so it
            ' matches an empty PtLastName; the date cast drops any time in PtDOB, and an unset
            ' PtDOB is NULL and matches nothing. PTC_LOPHONE falls back to the mobile when the
            ' phone is blank.
            Return DataAccess.GetTable(
                "SELECT pt_no AS ""PT_NO"", ptc_ptname AS ""PTC_PTNAME"", ptd_dob AS ""PTD_DOB"", " &
                "CASE ptc_sex WHEN 'M' THEN 'Male' WHEN 'F' THEN 'Female' WHEN 'T' THEN 'Transgender' WHEN 'O' THEN 'Others' ELSE '' END AS ""GENDER"", " &
                "CONCAT_WS(', ', NULLIF(ptc_loadd3, ''), NULLIF(ptc_loadd2, '')) AS ""PtAddress"", " &
                "COALESCE(NULLIF(ptc_lophone, ''), ptc_mobile) AS ""PTC_LOPHONE"", ptc_civilcardno AS ""PTC_CIVILCARDNO"" " &
                "FROM patient WHERE UPPER(TRIM(ptc_firstname)) = UPPER(TRIM(@p0)) " &
                "AND UPPER(TRIM(COALESCE(ptc_lastname, ''))) = UPPER(TRIM(@p1)) AND ptd_dob = CAST(@p2 AS date) ORDER BY pt_no",
                dto.PtFirstName, dto.PtLastName, dto.PtDOB)
        End Function

    End Class

End Namespace
