Imports Npgsql
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Patient registration: lookups, settings, patient numbers, saving and updating patients.</summary>
    Public Class RegistrationBLL

        ''' <summary>The columns of a patient that GetPatientById gives, under the names the page reads.</summary>
        Private Const PatientColumns As String =
            "SELECT p.pt_no AS ""PT_NO"", p.ptc_ptname AS ""PTC_PTNAME"", p.ptc_firstname AS ""FIRSTNAME"", " &
            "p.ptc_middlename AS ""PtMiddleName"", p.ptc_lastname AS ""PtLastName"", p.sa_code AS ""SalutationCode"", " &
            "p.ptc_sex AS ""PTC_SEX"", p.ptd_dob AS ""PTD_DOB"", p.ptn_yearage AS ""PTN_YEARAGE"", " &
            "p.ptn_monthage AS ""PTN_MONTHAGE"", p.ptn_dayage AS ""PTN_DAYAGE"", p.ptc_loadd1 AS ""PTC_LOADD1"", " &
            "p.ptc_loadd2 AS ""PTC_LOADD2"", p.ptc_loadd3 AS ""PTC_LOADD3"", p.ptc_loadd4 AS ""PTC_LOADD4"", " &
            "p.ptc_lopin AS ""PTC_LOPIN"", p.ptc_lophone AS ""PTC_LOPHONE"", p.ptc_mobile AS ""PTC_MOBILE"", " &
            "p.ptc_ptmobilenccode AS ""ptc_ptmobilenccode"", m.ncc_mobcode AS ""ptMobcountrycode"", " &
            "m.ncn_mobtotallength AS ""ptMobTotalLength"", p.ptc_nationality AS ""PTC_NATIONALITY"", " &
            "p.nc_code AS ""NATIONALCODE"", p.ptc_dtcode AS ""PTC_DTCODE"", ms.msc_desc AS ""MARRITALSTATUS"", " &
            "p.ms_code AS ""MaritalCode"", rl.rlc_desc AS ""RELIGION"", p.rl_code AS ""RELIGIONCODE"", " &
            "p.sc_code AS ""SC_CODE"", p.bg_code AS ""BLOODGROUPCODE"", p.ptc_cncode AS ""PTC_CNCODE"", " &
            "p.ptc_language AS ""PTC_LANGUAGE"", p.lg_code AS ""LG_CODE"", p.ptc_civilcardno AS ""PTC_CIVILCARDNO"", " &
            "p.pt_code AS ""PT_CODE"", p.ptc_pttype AS ""PTC_PTTYPE"", p.ptc_refclinicptno AS ""PTC_REFCLINICPTNO"", " &
            "p.ptc_foreigner AS ""FOREIGNER"" " &
            "FROM patient p LEFT JOIN nationality m ON m.nc_code = p.ptc_ptmobilenccode " &
            "LEFT JOIN maritalstatus ms ON ms.ms_code = p.ms_code LEFT JOIN religion rl ON rl.rl_code = p.rl_code "

        ''' <summary>The patient's columns that a save or an update writes: @p0 the number, @p1.. the DTO's values in PatientValues's order.</summary>
        Private Const SavedColumns As String =
            "ptc_ptname, ptc_firstname, ptc_middlename, ptc_lastname, sa_code, ptc_sex, ptd_dob, ptn_yearage, ptn_monthage, " &
            "ptn_dayage, ptc_loadd3, ptc_loadd2, ptc_dtcode, ptc_nationality, nc_code, ptc_mobile, ms_code, rl_code, " &
            "ptc_cncode, ptc_language, lg_code, ptc_civilcardno, mh_code, ptc_ent, pt_code, ptc_refclinicptno, ptc_foreigner, us_code"

        ''' <summary>The nationality code given, else the code of the nationality's name.</summary>
        Private Const NationCode As String = "COALESCE(NULLIF(@p{0}, ''), (SELECT nc_code FROM nationality WHERE UPPER(ncc_nation) = UPPER(@p{1}) LIMIT 1))"

        Private Shared Function PatientValues(ByVal dto As PatientDto, ByVal address As String) As Object()
            ' address is @p11 (ptc_loadd3) and the only value passed in, so a save stores
            ' PtAddress3 and an update stores PrAdd1 in the same column; an unset PtDOB is
            ' Date.MinValue and goes in as NULL.
            Return {dto.PtNo, dto.PtFullName, dto.PtFirstName, dto.PtMiddleName, dto.PtLastName, dto.SalutationCode, dto.PtGender,
                    dto.PtDOB, dto.YearAge, dto.MonthAge, dto.DayAge, address, dto.PtAddress2, dto.DistEmiratesCode,
                    dto.PtNationality, dto.PtNationalityCode, dto.PtMobile, dto.MartalStatus, dto.PtReligionCode, dto.ptc_cncode,
                    dto.PtLanguage, dto.ptc_lgcode, dto.PtCivilCardNo, dto.mhcode, dto.Ptc_Ent, dto.PatientType,
                    dto.RefClinicMRNNo, dto.Foreigner, dto.UserCode}
        End Function

        ''' <summary>The values of SavedColumns: @p1 to @p28, where nc_code (@p15) falls back to the code of the nationality's name (@p14).</summary>
        Private Shared ReadOnly SavedValues As String =
            String.Join(", ", Enumerable.Range(1, 28).Select(Function(i) If(i = 15, String.Format(NationCode, 15, 14), "@p" & i)))

        Public Function GetMandatoryFieldList(ByVal screen As String) As DataTable
            ' An unknown screen gives an empty table, not Nothing.
            Return DataAccess.GetTable("SELECT mdc_screen AS ""MDC_SCREEN"", mdc_field AS ""MDC_FIELD"" FROM mandatoryfield WHERE mdc_screen = @p0", screen)
        End Function

        ''' <summary>PT_NO of the patients that match the page's WHERE fragment (it starts with AND).</summary>
        Public Function GetPatientDuplication(ByVal condition As String) As DataTable
            ' condition is joined into the SQL text, not bound, so any values in it are written
            ' inline; with an empty condition, 1 = 1 returns every patient number.
            Return DataAccess.GetTable("SELECT pt_no AS ""PT_NO"" FROM patient WHERE 1 = 1 " & condition)
        End Function

        ''' <summary>PT_NO of the passports (alias C) that match the page's WHERE fragment.</summary>
        Public Function GetPatientPassportNumDuplication(ByVal condition As String) As DataTable
            ' The fragment must name columns through alias C; an empty one lists the patient of
            ' every passport row.
            Return DataAccess.GetTable("SELECT C.pt_no AS ""PT_NO"" FROM patientpassport C WHERE 1 = 1 " & condition)
        End Function

        Public Function GetPatientRegistrationDetails() As DataTable
            ' No filter: every regsettings row comes back, while GeneratePatientNo and
            ' PatientBLL.PatientNumberConvert read only row 0 of the same table.
            Return DataAccess.GetTable("SELECT opc_nation AS ""OPC_NATION"", opc_nationalidformat AS ""OPC_NATIONALIDFORMAT"" FROM regsettings")
        End Function

        ''' <summary>With no transaction, the number that the next save will take; within one, takes that number for good.</summary>
        Public Function GeneratePatientNo(ByVal tran As NpgsqlTransaction, ByVal prefix As String) As String
            Dim dt As DataTable
            ' Without a transaction it only reads the counter plus one, so nothing is reserved and
            ' two previews can show the same number.
            If tran Is Nothing Then
                dt = DataAccess.GetTable("SELECT opn_lastptno + 1, opn_ptnolength FROM regsettings")
            Else
                ' One statement raises and returns the counter and keeps the row locked until the
                ' transaction ends, so concurrent saves wait and take distinct numbers, and a
                ' rollback gives the number back; {} passes no parameters.
                dt = DataAccess.GetTable(tran.Connection, tran, "UPDATE regsettings SET opn_lastptno = opn_lastptno + 1 RETURNING opn_lastptno, opn_ptnolength", {})
            End If
            ' Both branches give the new number in column 0: a counter of 41 with length 6 and
            ' prefix "" gives "000042"; the prefix is added after padding and does not count
            ' toward the length.
            Return prefix & dt.Rows(0)(0).ToString().PadLeft(CInt(dt.Rows(0)(1)), "0"c)
        End Function

        ''' <summary>Inserts the patient (and a foreigner's passport) under the next number; returns that number, or False.</summary>
        Public Function SaveERPatient(ByVal dto As PatientDto) As Object
            Try
                ' If Commit is not reached, disposing the transaction rolls it back, so a failed
                ' passport write also undoes the patient row and the counter.
                Using con As NpgsqlConnection = DataAccess.Open(), tran As NpgsqlTransaction = con.BeginTransaction()
                    ' Overwrites any number the caller set; after a failure the DTO still holds
                    ' the rolled-back number.
                    dto.PtNo = GeneratePatientNo(tran, "")
                    ' nc_code takes @p15 unless it is blank, then the code whose ncc_nation equals
                    ' @p14 ignoring case, so "" with "british" takes the code of a row named
                    ' BRITISH; no match stores NULL.
                    DataAccess.Execute(tran, "INSERT INTO patient (pt_no, " & SavedColumns & ") VALUES (@p0, " & SavedValues & ")", PatientValues(dto, dto.PtAddress3))
                    ' Only the exact value "Y" writes a passport; the default "N" and "y" skip it.
                    If dto.Foreigner = "Y" Then SavePassport(tran, dto)
                    tran.Commit()
                    ' Returned only after Commit, so a number returned here is stored.
                    Return dto.PtNo
                End Using
            Catch ex As Exception
                Dim genfun As New GenFunction
                ' Any failure, such as a duplicate key or no regsettings row, is logged and comes
                ' back as Boolean False, hence the Object result; callers must test for False
                ' before using it as a number.
                genfun.AddToLogFile("Method : SaveERPatient , Exception: " & ex.Message, ex, "", "")
                Return False
            End Try
        End Function

        ''' <summary>Updates the patient and a foreigner's passport, and writes the edit log with its detail rows; returns the number, or False.</summary>
        Public Function UpdateERPatient(ByVal dto As PatientDto, ByVal editLog As patienteditlog, ByVal slno As String) As Object
            Try
                Using con As NpgsqlConnection = DataAccess.Open(), tran As NpgsqlTransaction = con.BeginTransaction()
                    ' pt_no is only the key @p0 and is never changed. RETURNING pt_no makes
                    ' ExecuteScalar give Nothing when no patient has that number.
                    Dim updated As Object = DataAccess.Execute(tran, "UPDATE patient SET (" & SavedColumns & ") = (" & SavedValues & ") WHERE pt_no = @p0 RETURNING pt_no", PatientValues(dto, dto.PrAdd1))
                    ' Throwing sends the no-match case through the same rollback, log and False as
                    ' a database error.
                    If updated Is Nothing Then Throw New ApplicationException("No patient " & dto.PtNo)
                    If dto.Foreigner = "Y" Then SavePassport(tran, dto)
                    ' Columns are pt_no and bmc_slno, then each writable property of editLog
                    ' lower-cased, which leaves out the ReadOnly pateditdetlist; the returned
                    ' edl_id keys the detail rows.
                    Dim logId As Object = DataAccess.InsertRow(tran, "patienteditlog", "edl_id", editLog, "pt_no", dto.PtNo, "bmc_slno", slno)
                    For Each detail As patienteditdetllog In editLog.pateditdetlist
                        ' Each detail gets the parent's edl_id as a leading pair and the value it
                        ' returns is dropped; an empty list writes the log row alone.
                        DataAccess.InsertRow(tran, "patienteditdetllog", "edl_id", detail, "edl_id", logId)
                    Next
                    ' Patient, passport, log and details commit together or, on any throw, not at
                    ' all.
                    tran.Commit()
                    Return dto.PtNo
                End Using
            Catch ex As Exception
                Dim genfun As New GenFunction
                genfun.AddToLogFile("Method : UpdateERPatient , Exception: " & ex.Message, ex, "", "")
                Return False
            End Try
        End Function

        Private Shared Sub SavePassport(ByVal tran As NpgsqlTransaction, ByVal dto As PatientDto)
            ' @p3 is FNationalityCode, else PtNationalityCode; if both are blank the code is
            ' looked up by the name in FNationality (@p4). ON CONFLICT (pt_no) needs a unique
            ' constraint on pt_no and turns a second save into an update of number, expiry and
            ' code.
            DataAccess.Execute(tran, "INSERT INTO patientpassport (pt_no, cfc_passportno, cfd_passportexpiry, nc_code) " &
                               "VALUES (@p0, @p1, @p2, " & String.Format(NationCode, 3, 4) & ") ON CONFLICT (pt_no) DO UPDATE SET " &
                               "cfc_passportno = EXCLUDED.cfc_passportno, cfd_passportexpiry = EXCLUDED.cfd_passportexpiry, nc_code = EXCLUDED.nc_code",
                               dto.PtNo, dto.PassportNo.Trim(), dto.PassExpiryDate, If(dto.FNationalityCode <> "", dto.FNationalityCode, dto.PtNationalityCode), dto.FNationality)
        End Sub

        ''' <summary>One row with every column of the patient; the other arguments narrow the search when given.</summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal civilCardNo As String, ByVal mobile As String, ByVal name As String) As DataTable
            ' pt_no must always match; each other filter is skipped for '', while Nothing binds as
            ' NULL and excludes every row. The name is a case-insensitive substring, so "ali"
            ' finds "MOHAMMED ALI", and % or _ in it act as wildcards.
            Return DataAccess.GetTable(PatientColumns & "WHERE p.pt_no = @p0 AND (@p1 = '' OR p.ptc_civilcardno = @p1) " &
                                       "AND (@p2 = '' OR p.ptc_mobile = @p2) AND (@p3 = '' OR UPPER(p.ptc_ptname) LIKE '%' || UPPER(@p3) || '%')",
                                       ptNo, civilCardNo, mobile, name)
        End Function

        ''' <summary>Salutations (all when code is blank) with the sex that each implies.</summary>
        Public Function GetSalutationForRegistration(ByVal code As String) As DataTable
            ' sa_code breaks ties in sa_order, so the order is stable.
            Return DataAccess.GetTable("SELECT sa_alias AS ""SaAlias"", sa_code AS ""SaCode"", sac_sex AS ""SAC_SEX"" FROM salutation " &
                                       "WHERE @p0 = '' OR sa_code = @p0 ORDER BY sa_order, sa_code", code)
        End Function

        Public Function GetLanguage() As DataTable
            ' LGC_DEFAULT is only returned; the query does not pick the default.
            Return DataAccess.GetTable("SELECT lg_code AS ""LG_CODE"", lgc_desc AS ""LGC_DESC"", lgc_default AS ""LGC_DEFAULT"" FROM language ORDER BY lgc_desc")
        End Function

    End Class

End Namespace
