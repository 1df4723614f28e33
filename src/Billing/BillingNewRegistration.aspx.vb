Imports System.Data
Imports System.Reflection.MethodBase
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI.ScriptManager
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Globalization


Partial Class Billing_BillingNewRegistration
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Single GenFunction instance that every handler here uses for client messages, log entries,
    ''' session checks and date parsing and formatting.
    ''' </summary>
    Dim _genfun As New GenFunction

    ''' <summary>
    ''' Registers a new patient in a fixed order. Field checks come first and stop at the first
    ''' problem with a warning and focus. Then come the mobile-length and national-ID-format checks,
    ''' the year-of-birth check against the ID, and the passport rules for foreigners. After that
    ''' the DTO is built and duplicates are searched by national ID, by passport and by patient
    ''' data. Only then does SaveERPatient run. Every early exit leaves the posted form intact for
    ''' correction. Only a successful save clears the form and passes the new number to the parent
    ''' page. Exceptions are logged and reported as a failed save.
    ''' </summary>
    Protected Sub btnRegistration_ServerClick(sender As Object, e As EventArgs) Handles btnRegistration.ServerClick

        Try

            ' First name is the only name checked unconditionally, and it is trimmed, so an entry
            ' of only spaces counts as blank. The later checks compare the raw value with "", so a
            ' field holding only spaces passes them.
            If PttxtFirstName.Value.Trim() = "" Then
                _genfun.RunScript(Me, "ShowError('Warning','First name cannot be blank.');", True)
                PttxtFirstName.Focus()
                Exit Sub
            End If

            ' Each block of this form warns only when three things hold: the field is blank, the
            ' mandatory-field table stored in ViewState on the first load is present, and that
            ' table has a row for this screen name with this field code in MDC_FIELD. If ViewState
            ' holds no table, none of these checks run. Only the fixed checks (first name, gender,
            ' DOB and the three age parts) then apply.
            If PttxtMiddleName.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='MIDDLENAME'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Middle name cannot be blank.');", True)
                    PttxtMiddleName.Focus()
                    Exit Sub
                End If
            End If

            ' Last name follows the same rule under LASTNAME. The full name built below is
            ' trimmed, so a blank last name leaves no trailing space in it.
            If PttxtLastName.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='LASTNAME'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Last name cannot be blank.');", True)
                    PttxtLastName.Focus()
                    Exit Sub
                End If
            End If

            ' "Select" is the placeholder value of the gender list. ClearPatientDetails puts it
            ' back, and it is never copied to the DTO.
            If PtcmbGender.SelectedValue = "Select" Then
                _genfun.RunScript(Me, "ShowError('Warning','Please select gender');", False)
                PtcmbGender.Focus()
                Exit Sub
            End If


            ' DOB and the three age parts are required here whatever the mandatory table says. The
            ' age parts must also be numeric, because they go through CInt when the DTO is filled
            ' and non-numeric text throws into the catch below.
            If PttxtDOB.Value = "" Then
                _genfun.RunScript(Me, "ShowError('Warning','DOB cannot be blank');", False)
                PttxtDOB.Focus()
                Exit Sub
            End If

            If PttxtAgeYears.Value = "" Then
                _genfun.RunScript(Me, "ShowError('Warning','Age cannot be blank');", False)
                PttxtAgeYears.Focus()
                Exit Sub
            End If

            If PttxtAgeMonths.Value = "" Then
                _genfun.RunScript(Me, "ShowError('Warning','Month cannot be blank');", False)
                PttxtAgeMonths.Focus()
                Exit Sub
            End If

            If PttxtAgeDays.Value = "" Then
                _genfun.RunScript(Me, "ShowError('Warning','Days cannot be blank');", False)
                PttxtAgeDays.Focus()
                Exit Sub
            End If

            ' The address field is keyed to the ptc_loadd3 entry and is saved as PtAddress3 on
            ' this path.
            If PttxtAdd1.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ptc_loadd3'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Address cannot be blank');", False)
                    PttxtAdd1.Focus()
                    Exit Sub
                End If
            End If

            ' The identity rule is met by either a national ID or a passport number. The warning
            ' fires only when both are blank and PTC_CIVILCARDNO is marked mandatory.
            If PttxtEmiratesID.Value = "" AndAlso txtPassportNo.Value.Trim() = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_CIVILCARDNO'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Both National ID and Passport number can not be blank.');", True)
                    PttxtEmiratesID.Focus()
                    Exit Sub
                End If
            End If

            ' Mobile country code and mobile number have separate entries (PTC_PTMOBILENCCODE and
            ' ptc_mobile), so either can be made mandatory on its own.
            If PttxtMobCountryCode.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_PTMOBILENCCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Mobile country code cannot be blank.');", True)
                    PttxtMobCountryCode.Focus()
                    Exit Sub
                End If
            End If

            If PttxtMobile.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ptc_mobile'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Mobile number cannot be blank.');", True)
                    PttxtMobile.Focus()
                    Exit Sub
                End If
            End If

            If PttxtNationality.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='NC_CODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Nationality cannot be blank.');", True)
                    PttxtNationality.Focus()
                    Exit Sub
                End If
            End If


            ' Emirates is checked twice under the same PTC_DTCODE entry. The first check tests the
            ' visible text; the second tests the code held in PthidDistEmirates. Text entered
            ' while the hidden code is empty is rejected with the second message.
            If PttxtDistEmirates.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_DTCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Emirates cannot be blank.');", True)
                    PttxtDistEmirates.Focus()
                    Exit Sub
                End If
            End If

            If PthidDistEmirates.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_DTCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Please Enter Valid Emirates.');", True)
                    PttxtDistEmirates.Focus()
                    Exit Sub
                End If
            End If

            If PttxtMaritalStatus.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ms_code'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Marital Status cannot be blank.');", True)
                    PttxtMaritalStatus.Focus()
                    Exit Sub
                End If
            End If

            If PttxtReligion.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='rl_code'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Religion cannot be blank.');", True)
                    PttxtReligion.Focus()
                    Exit Sub
                End If
            End If

            ' The country and language values are trimmed before the length test, so
            ' whitespace-only values count as blank. getSalutation appends and selects an empty
            ' country item, so this check fires on an untouched form whenever PTC_CNCODE is
            ' mandatory.
            If PtcmbCOR.Value.Trim.Length <= 0 AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_CNCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Country of residence cannot be blank.');", True)
                    PtcmbCOR.Focus()
                    Exit Sub
                End If
            End If


            If PtcmbLang.Value.Trim.Length <= 0 AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='LG_CODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Communication language cannot be blank.');", True)
                    PtcmbLang.Focus()
                    Exit Sub
                End If
            End If

            ' The reference clinic number is copied unchanged to RefClinicMRNNo further down.
            If PttxtRefMrnNo.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_REFCLINICPTNO'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Ref Clinic MRN Number cannot be blank.');", True)
                    PttxtRefMrnNo.Focus()
                    Exit Sub
                End If
            End If

            ' This RegistrationBLL instance performs the final save. The lookups below create
            ' their own instances.
            Dim RegistrationBLL As New RegistrationBLL
            Dim PatientDto As New PatientDto


            ' PthidMobTotalLength holds the full length including the country code, and
            ' PthidMobCntryCode holds the code, so the local number must be their difference.
            ' Example: total "12" and a two-character code require a 10-character number. An
            ' 8-character entry then shows "Mobile number should be 10 digit" and resets maxlength
            ' to 10. The check is skipped when the total is blank or not above zero, or when no
            ' mobile was entered. A non-numeric total makes CInt throw.
            If PthidMobTotalLength.Value.Trim() <> "" And PttxtMobile.Value.Trim.Length > 0 Then
                If CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length <> PttxtMobile.Value.Trim.Length And CInt(PthidMobTotalLength.Value.Trim()) > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Mobile number should be " & CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length & " digit .'); $('#PttxtMobile').focus();", False)
                    PttxtMobile.Focus()
                    PttxtMobile.Attributes.Add("maxlength", CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length)
                    Exit Sub
                End If
            End If

            ' validateEmiratesID compares the entry with the format that getSalutation loaded. A
            ' failure stops here, so the cleared PtCivilCardNo is never saved.
            If validateEmiratesID() Then
                PatientDto.PtCivilCardNo = PttxtEmiratesID.Value
            Else
                _genfun.RunScript(Me, "ShowError('Warning','National id is not a valid format.');", False)
                PatientDto.PtCivilCardNo = ""
                PttxtEmiratesID.Focus()
                Exit Sub
            End If

            ' The year check compares the second dash-separated segment of the ID with the DOB
            ' year. An ID with segments "123" and "1990" passes against DOB "05/03/1990". Against
            ' "05/03/1991" it shows the continue prompt through ShowEmiratedIdMismatch and stops.
            ' The check is skipped when hidregwithemiratedid holds "Y", when the ID is blank or
            ' one of five fixed repeated-digit values, when it has no dash, or when DOB is blank.
            If hidregwithemiratedid.Value <> "Y" Then
                If PttxtEmiratesID.Value.Trim() <> "" AndAlso PttxtEmiratesID.Value.Trim() <> "000-0000-0000000-0" AndAlso PttxtEmiratesID.Value.Trim() <> "111-1111-1111111-1" AndAlso PttxtEmiratesID.Value.Trim() <> "999-9999-9999999-9" AndAlso PttxtEmiratesID.Value.Trim() <> "222-2222-2222222-2" AndAlso PttxtEmiratesID.Value.Trim() <> "333-3333-3333333-3" Then
                    Dim arrIdlist() As String = PttxtEmiratesID.Value.Trim().Split("-")
                    If arrIdlist.Length > 0 Then
                        If arrIdlist.Length > 1 Then
                            Dim strIdYear As String = arrIdlist(1)
                            If PttxtDOB.Value <> "" Then
                                Dim DateValue As Date
                                _genfun.ConvertToDate(PttxtDOB.Value, DateValue, "dd/MM/yyyy")
                                Dim YearValue As Integer
                                YearValue = DateValue.Year
                                ' strIdYear is a String and YearValue an Integer, so VB converts
                                ' the segment to compare them. A segment that is not numeric makes
                                ' the conversion throw into the catch, which reports a failed
                                ' save.
                                If strIdYear <> YearValue Then
                                    _genfun.RunScript(Me, "$('#divconfirmation').text('Year of Birth not matching with National ID.Do You want to continue?'); ShowEmiratedIdMismatch();", False)
                                    PttxtEmiratesID.Focus()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' For foreigners, passport number and expiry are both required. The expiry must parse
            ' as dd/MM/yyyy through ConvertToDate and must not be before today. PassExpiryDate is
            ' set only on this path, so non-foreigners carry no expiry on the DTO.
            If chkforeigner.Checked Then
                If txtPassportNo.Value.Trim() = "" Then
                    RunScript("ShowError('Warning','Please enter Passport No.');", False)
                    txtPassportNo.Focus()
                    Exit Sub
                End If

                If txtExpDate.Value.Trim() = "" Then
                    RunScript("ShowError('Warning','Please enter Passport Expiry Date.');", False)
                    txtExpDate.Focus()
                    Exit Sub
                End If

                ' PassExptdt starts as the default Date and gets its value only through
                ' ConvertToDate's by-reference argument.
                Dim PassExptdt As Date = Nothing
                If txtExpDate.Value <> "" Then
                    If _genfun.ConvertToDate(txtExpDate.Value, PassExptdt, "dd/MM/yyyy") Then
                        PatientDto.PassExpiryDate = PassExptdt
                    Else
                        RunScript("ShowError('Warning','Invalid expiry date');", False)
                        txtExpDate.Focus()
                        Exit Sub
                    End If

                End If

                If txtExpDate.Value <> "" Then
                    ' ParseExact repeats the parse with the invariant culture so the expiry can be
                    ' compared with today's date. It is reached only after ConvertToDate accepted
                    ' the same text. Both sides are midnight dates, so an expiry equal to today
                    ' passes; only strictly earlier dates fail.
                    Dim expdate = DateTime.ParseExact(txtExpDate.Value, "dd/MM/yyyy", CultureInfo.InvariantCulture)
                    Dim currentdate = DateTime.Now.Date
                    If expdate < currentdate Then
                        RunScript("ShowError('Warning','Passport expiry date cannot be less than system date');", False)
                        txtExpDate.Focus()
                        Exit Sub
                    End If
                End If


            End If

            ' The button is disabled before the save steps. Each later failure path turns it back
            ' on: duplicate ID, duplicate passport, duplicate-patient list, a False result, or an
            ' exception.
            btnRegistration.Disabled = True

            ' The full name joins first, middle and last with single spaces and then trims the
            ' ends. A blank middle name still leaves two inner spaces: "A" + "" + "B" gives "A
            ' B".
            PatientDto.PtFullName = PttxtFirstName.Value & " " & PttxtMiddleName.Value & " " & PttxtLastName.Value
            PatientDto.PtFullName = PatientDto.PtFullName.Trim()
            PatientDto.PtFirstName = PttxtFirstName.Value
            PatientDto.PtMiddleName = PttxtMiddleName.Value
            PatientDto.PtLastName = PttxtLastName.Value

            PatientDto.SalutationCode = Ptcmbtitle.SelectedValue
            If PtcmbGender.SelectedValue <> "Select" Then
                PatientDto.PtGender = PtcmbGender.SelectedValue
            End If
            ' PtDOB is filled through ConvertToDate's by-reference argument from the trimmed DOB
            ' text.
            _genfun.ConvertToDate(Me.PttxtDOB.Value.Trim(), PatientDto.PtDOB, "dd/MM/yyyy")
            PatientDto.DayAge = CInt(PttxtAgeDays.Value)
            PatientDto.MonthAge = CInt(PttxtAgeMonths.Value)
            PatientDto.YearAge = CInt(PttxtAgeYears.Value)

            PatientDto.PtAddress3 = PttxtAdd1.Value
            PatientDto.PtNationality = PttxtNationality.Value

            ' The stored mobile is the country code followed by the number with no separator: "12"
            ' and "3456789" give "123456789". LoadPatient later splits it by checking for that
            ' prefix.
            PatientDto.PtMobile = PttxtMobCountryCode.Value.Trim() & PttxtMobile.Value.Trim()
            PatientDto.PtNationalityCode = PthidNationality.Value
            ' With text and a hidden code, the nationality name comes from NCC_NATION for that
            ' code, falling back to the typed text when no row is found. With no text at all, the
            ' default OPC_NATION from the registration settings is used. That read takes Rows(0),
            ' so it needs the settings table to return a row.
            If PttxtNationality.Value <> "" Then
                Dim dt As DataTable = New DataTable
                Dim SettBLL As New SettingsBLL
                If PthidNationality.Value.Trim() <> "" Then
                    dt = SettBLL.GetNationality("", "", PthidNationality.Value)
                End If
                If dt.Rows.Count > 0 Then
                    PatientDto.PtNationality = dt.Rows(0)("NCC_NATION").ToString()
                Else
                    PatientDto.PtNationality = PttxtNationality.Value
                End If
            Else
                Dim dtnation As DataTable
                dtnation = New RegistrationBLL().GetPatientRegistrationDetails()
                PatientDto.PtNationality = dtnation.Rows(0)("OPC_NATION").ToString()
            End If


            ' When no code is held, the code is looked up by the resolved name with "T" as the
            ' second argument and written into PthidNationality. PtNationalityCode was already
            ' copied from the empty field above. The looked-up code therefore reaches only the
            ' hidden field and the passport duplicate filter on NC_CODE below.
            If PthidNationality.Value = "" Then
                Dim dt2 As DataTable
                Dim SettBLL1 As New SettingsBLL
                dt2 = SettBLL1.GetNationality(PatientDto.PtNationality, "T", "")
                If dt2.Rows.Count > 0 Then
                    PthidNationality.Value = dt2.Rows(0)("Nc_Code").ToString()
                End If
            End If
            PatientDto.PtAddress2 = PttxtDistEmirates.Value
            PatientDto.DistEmiratesCode = PthidDistEmirates.Value

            PatientDto.MartalStatus = PthidMaritalStatus.Value
            PatientDto.PtReligionCode = PthidReligion.Value
            ' Country of residence and language are copied from the select values as they stand,
            ' which may be the empty item.
            PatientDto.ptc_cncode = PtcmbCOR.Value

            PatientDto.PtLanguage = PtcmbLang.Value
            PatientDto.ptc_lgcode = PtcmbLang.Value
            PatientDto.PtCivilCardNo = PttxtEmiratesID.Value
            ' The HoCode session value becomes mhcode through CType. Ptc_Ent is always "N" from
            ' this page, and the patient type is the selected list value.
            PatientDto.mhcode = CType(Session("HoCode"), String)
            PatientDto.Ptc_Ent = "N"
            PatientDto.PatientType = PtcmbPatientType.SelectedValue
            PatientDto.RefClinicMRNNo = PttxtRefMrnNo.Value
            PatientDto.PassportNo = txtPassportNo.Value
            PatientDto.FNationality = PatientDto.PtNationality
            If chkforeigner.Checked = True Then
                PatientDto.Foreigner = "Y"
            Else
                PatientDto.Foreigner = "N"
            End If

            ' The duplicate search skips blank IDs and the same five fixed values used by the year
            ' check. The ID is upper-cased to match UPPER(PTC_CIVILCARDNO). Single quotes are
            ' doubled because the text is spliced into a condition fragment handed to
            ' GetPatientDuplication. The PT_NO of the first matching row is shown in the warning.
            If PttxtEmiratesID.Value.Trim() <> "" AndAlso PttxtEmiratesID.Value.Trim() <> "000-0000-0000000-0" AndAlso PttxtEmiratesID.Value.Trim() <> "111-1111-1111111-1" AndAlso PttxtEmiratesID.Value.Trim() <> "999-9999-9999999-9" AndAlso PttxtEmiratesID.Value.Trim() <> "222-2222-2222222-2" AndAlso PttxtEmiratesID.Value.Trim() <> "333-3333-3333333-3" Then
                Dim strsql As String = "    AND    UPPER(PTC_CIVILCARDNO) = '" & (PttxtEmiratesID.Value.ToUpper).Trim.Replace("'", "''") & "' "
                Dim dtpatval As DataTable = New RegistrationBLL().GetPatientDuplication(strsql)
                If dtpatval.Rows.Count > 0 Then
                    RunScript("ShowError('Warning','National ID already exists for patient no - " & dtpatval.Rows(0)("PT_NO").ToString() & "');$('#PttxtEmiratesID').focus();", False)
                    btnRegistration.Disabled = False
                    Exit Sub
                End If
            End If

            ' A passport counts as a duplicate only when both the number and the nationality code
            ' match. The same number under another nationality code passes. The code comes from
            ' PthidNationality, which the lookup above may have filled.
            If chkforeigner.Checked = True Then
                Dim passnumvaltabl As DataTable
                Dim strquery As String = ""
                strquery = "    AND  CFC_PASSPORTNO =  '" & txtPassportNo.Value.Trim().Replace("'", "''") & "' "
                strquery += "  AND    NC_CODE =  '" & PthidNationality.Value.Trim().Replace("'", "''") & "' "
                passnumvaltabl = New RegistrationBLL().GetPatientPassportNumDuplication(strquery)
                If passnumvaltabl.Rows.Count > 0 Then
                    RunScript("ShowError('Warning','Passport number already exists for patient no - " & passnumvaltabl.Rows(0)("PT_NO").ToString() & "');$('#txtPassportNo').focus();", False)
                    btnRegistration.Disabled = False
                    Exit Sub
                End If
            End If


            ' Possible duplicate patients from ValidateDuplicatePatient are bound to
            ' RptPatientData, and btnloadpatient is shown. The save then waits for that button,
            ' which sets hidcontinuereg to "Y" and reruns this handler with this step skipped. A
            ' Nothing result or an empty table lets the save go ahead.
            If hidcontinuereg.Value <> "Y" Then
                Dim TheaterBLL As New TheaterBLL
                Dim dtList As DataTable
                dtList = TheaterBLL.ValidateDuplicatePatient(PatientDto)
                If Not IsNothing(dtList) Then
                    If dtList.Rows.Count > 0 Then
                        RptPatientData.DataSource = dtList
                        RptPatientData.DataBind()
                        btnloadpatient.Style.Add("display", "block")
                        btnRegistration.Disabled = False
                        Exit Sub
                    End If
                End If
            End If


            ' SaveERPatient returns an Object: a non-empty String is the new patient number, and a
            ' Boolean False is a failure. On success the number goes to hdnNewPatientID and the
            ' form is cleared. The scripts then copy the number into txtPatientID inside
            ' CallingPageDiv two frames up and click btSearch there. Finally they reset the
            ' iFrameSearch source and close its dialog, running in the order they are registered.
            Dim RetResult As Object = RegistrationBLL.SaveERPatient(PatientDto)
            If TypeOf RetResult Is String Then
                If RetResult.ToString.Trim.Length > 0 Then
                    hdnNewPatientID.Value = RetResult.ToString.Trim
                    btnRegistration.Disabled = False
                    ClearPatientDetails()
                    _genfun.RunScript(Me, "ShowError('Info','Patient Registered Successfully');$('#hdnNewPatientID').val('" & RetResult.ToString.Trim & "');", False)
                    _genfun.RunScript(Me, "window.parent.parent.$('#CallingPageDiv').contents().find('#txtPatientID').val('" & RetResult.ToString.Trim & "');", False)
                    _genfun.RunScript(Me, "window.parent.parent.$('#CallingPageDiv').contents().find('#btSearch').click();", False)
                    _genfun.RunScript(Me, "window.parent.$('#iFrameSearch').attr('src', '../html/PageLoad.html');", False)
                    _genfun.RunScript(Me, "window.parent.$('#iFrameSearch').dialog('close');", False)
                End If
            ElseIf TypeOf RetResult Is Boolean Then
                If Not RetResult Then
                    _genfun.RunScript(Me, "ShowError('Error','Failed to save Registration')", False)
                    btnRegistration.Disabled = False
                End If
            End If

        Catch ex As Exception
            ' Every exception is logged with the method name and raw URL, including CInt on
            ' non-numeric text and the Rows(0) settings read. The user sees the failed-save
            ' message, and the button is re-enabled.
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            _genfun.RunScript(Me, "ShowError('Error','Failed to save Registration')", False)
            btnRegistration.Disabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Continue path after the duplicate-patient list. hidcontinuereg becomes "Y" and the
    ''' registration handler runs again with the same arguments. It repeats every validation but
    ''' skips ValidateDuplicatePatient. The flag keeps "Y" across postbacks until
    ''' ClearPatientDetails empties it after a successful save.
    ''' </summary>
    Protected Sub btnloadpatient_ServerClick(sender As Object, e As EventArgs) Handles btnloadpatient.ServerClick
        hidcontinuereg.Value = "Y"
        btnRegistration_ServerClick(sender, e)
    End Sub

    ''' <summary>
    ''' Registers a script block on this page through ScriptManager, so it also reaches the page on
    ''' UpdatePanel partial postbacks. With addScriptTag True the script is wrapped in a jQuery
    ''' document-ready callback. The final True argument makes ScriptManager add the script tags
    ''' itself.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        Try
            If addScriptTag = True Then
                Script = "$(document).ready(function() {   " & Script & "});"
            End If
            ' ScriptManager keeps only one block per type and key. The key therefore joins the
            ' time to the second with a Rnd value, so two calls within the same second still get
            ' different keys and neither script is dropped. Rnd with a positive argument returns
            ' the next value of the random sequence.
            ScriptManager.RegisterClientScriptBlock(Me, Me.[GetType](), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the form to a blank new-registration state after a save. It empties the inputs and
    ''' hidden codes, resets gender to "Select" and the patient type to its first item, and rebinds
    ''' the lists through getSalutation. It also clears hidcontinuereg and hidregwithemiratedid, so
    ''' the next registration runs the duplicate and year checks again. hdnNewPatientID and
    ''' PthidMobTotalLength are left as they are.
    ''' </summary>
    Private Sub ClearPatientDetails()
        Try
            PtcmbGender.SelectedValue = "Select"
            ' getSalutation rebinds the title, patient type, language and country lists and
            ' reloads the national ID format, so defaults such as the default language and the
            ' empty country come back.
            getSalutation()
            Ptcmbtitle.Focus()
            PttxtFirstName.Value = String.Empty
            PttxtLastName.Value = String.Empty
            PttxtDOB.Value = String.Empty
            PttxtAgeYears.Value = String.Empty
            PttxtAgeMonths.Value = String.Empty
            PttxtAgeDays.Value = String.Empty
            PttxtAdd1.Value = String.Empty
            PttxtMobile.Value = String.Empty
            PttxtNationality.Value = String.Empty
            PthidNationality.Value = ""
            PttxtDistEmirates.Value = String.Empty
            PthidDistEmirates.Value = ""
            PttxtMaritalStatus.Value = String.Empty
            PthidMaritalStatus.Value = ""
            PttxtReligion.Value = String.Empty
            PthidReligion.Value = ""
            PtcmbCOR.Value = String.Empty
            PtcmbLang.Value = String.Empty
            PthidMobCntryCode.Value = ""
            PthidMobNatiolaityCode.Value = ""
            PttxtEmiratesID.Value = String.Empty
            PttxtMobCountryCode.Value = String.Empty
            PtcmbPatientType.SelectedIndex = 0
            PttxtMiddleName.Value = ""
            PttxtRefMrnNo.Value = ""
            chkforeigner.Checked = False
            txtPassportNo.Value = ""
            txtExpDate.Value = ""
            hidcontinuereg.Value = ""
            hidregwithemiratedid.Value = ""
            lblPatientID.InnerText = ""

            ' PthidMobCntryCode was emptied above, so the subtraction removes nothing and
            ' maxlength equals the whole total. A total of "12" gives maxlength 12, while a blank
            ' or non-positive total gives 20.
            If PthidMobTotalLength.Value.Trim() <> "" Then
                If CInt(PthidMobTotalLength.Value.Trim()) > 0 Then
                    Dim lenpatmob As Integer = CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length
                    PttxtMobile.Attributes.Add("maxlength", lenpatmob)
                Else
                    PttxtMobile.Attributes.Add("maxlength", "20")
                End If
            Else
                PttxtMobile.Attributes.Add("maxlength", "20")
            End If
            ' After a save only the registration button is shown; update and continue are hidden.
            btnRegistration.Style.Add("display", "block")
            ' Remove first: Mono's style collection keeps the markup's display after ViewState restores another one.
            btnUpdatePatient.Style.Remove("display")
            btnUpdatePatient.Style.Add("display", "none")
            btnloadpatient.Style.Remove("display")
            btnloadpatient.Style.Add("display", "none")
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Checks PttxtEmiratesID against the sample format in hdnemiratesidformat. Only dashes are
    ''' compared: the lengths must match, and each position with a dash in the format must hold a
    ''' dash in the ID. A blank ID or blank format returns True; different lengths or an exception
    ''' return False. Example: format "000-0000" accepts "123-4567" on reaching the last index, and
    ''' rejects "1234-567" at index 3.
    ''' </summary>
    Private Function validateEmiratesID() As Boolean
        Try
            Dim falg As Integer = 0
            Dim numId As String = PttxtEmiratesID.Value.Trim()
            Dim numIdFmt As String = hdnemiratesidformat.Value.Trim()
            If numIdFmt.Length > 0 And numId.Length > 0 Then
                If numIdFmt.Length = numId.Length Then
                    ' The lengths are already equal here, so Math.Min is just that length. The
                    ' loop returns True at the last index when no dash position has failed.
                    For i As Integer = 0 To Math.Min(numId.Length, numIdFmt.Length) - 1
                        If numIdFmt(i) = "-" Then
                            falg = 1
                            If numId(i) = "-" And numIdFmt(i) = "-" Then
                            Else
                                Return False
                            End If
                        End If
                        If i = numIdFmt.Length - 1 Then
                            Return True
                        End If
                    Next
                    If falg = 0 Then
                        Return True
                    End If
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds the page's lookup lists: salutations, patient types, communication languages and
    ''' countries of residence. It also stores the national ID format in hdnemiratesidformat for
    ''' validateEmiratesID. It must run before LoadPatient, which selects stored values in these
    ''' lists.
    ''' </summary>
    Public Sub getSalutation()
        Try
            Dim dt As Data.DataTable
            Dim _HmsSvc = New RegistrationBLL
            ' An empty code is passed here. Ptcmbtitle_SelectedIndexChanged passes the selected
            ' code to the same call and reads SAC_SEX from the first row.
            dt = _HmsSvc.GetSalutationForRegistration("")
            Ptcmbtitle.DataSource = dt
            Ptcmbtitle.DataTextField = "SaAlias"
            Ptcmbtitle.DataValueField = "SaCode"
            Ptcmbtitle.DataBind()

            Dim OpBillBLL As New OPBillBLL
            Dim dtNationalidformat As Data.DataTable
            dtNationalidformat = New RegistrationBLL().GetPatientRegistrationDetails()
            ' With no settings row the hidden format keeps its previous value. If that value is
            ' empty, validateEmiratesID accepts any ID.
            If dtNationalidformat.Rows.Count > 0 Then
                hdnemiratesidformat.Value = dtNationalidformat.Rows(0)("opc_nationalidformat").ToString.Trim()

            End If

            ' Clearing the table after DataBind leaves the title list intact, because the list has
            ' already built its own items. The variable is then pointed at a new table.
            dt.Clear()
            dt = New SettingsBLL().Getpatienttype("", "")
            PtcmbPatientType.DataSource = dt
            PtcmbPatientType.DataTextField = "PTC_DESC"
            PtcmbPatientType.DataValueField = "PT_CODE"
            PtcmbPatientType.DataBind()

            Dim dtpatlang As DataTable
            Dim dtpatlangrefine As DataTable
            dtpatlang = New RegistrationBLL().GetLanguage
            PtcmbLang.DataSource = dtpatlang
            PtcmbLang.DataTextField = "LGC_DESC"
            PtcmbLang.DataValueField = "LG_CODE"
            PtcmbLang.DataBind()

            ' The language flagged LGC_DEFAULT='Y' is preselected, using the first such row if
            ' several carry the flag. With no languages at all, an empty item is added and
            ' selected so the control still has a value.
            If dtpatlang.Rows.Count > 0 Then
                If dtpatlang.Select("LGC_DEFAULT='Y'", "").Length > 0 Then
                    dtpatlangrefine = dtpatlang.Select("LGC_DEFAULT='Y'", "").CopyToDataTable()
                    PtcmbLang.Value = dtpatlangrefine.Rows(0)("LG_CODE").ToString()
                End If
            Else
                PtcmbLang.Items.Add("")
                PtcmbLang.Value = ""
            End If

            dt.Clear()
            dt = OpBillBLL.GetCOR("")
            PtcmbCOR.DataSource = dt
            PtcmbCOR.DataTextField = dt.Columns("NCC_COUNTRY").ToString
            PtcmbCOR.DataValueField = dt.Columns("nc_code").ToString
            PtcmbCOR.DataBind()
            ' An empty item is appended after the countries and selected, so the form starts with
            ' no country. The PTC_CNCODE mandatory check treats this as blank.
            PtcmbCOR.Items.Add("")
            PtcmbCOR.Value = ""
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a title sets the gender from the salutation row's SAC_SEX. The value must exist in
    ''' the gender list, or the assignment throws and is only logged.
    ''' </summary>
    Protected Sub Ptcmbtitle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Ptcmbtitle.SelectedIndexChanged
        Try
            Dim dt As Data.DataTable
            Dim _HmsSvc = New RegistrationBLL
            dt = _HmsSvc.GetSalutationForRegistration(Ptcmbtitle.SelectedValue)
            If dt.Rows.Count > 0 Then
                PtcmbGender.SelectedValue = dt.Rows(0)("SAC_SEX").ToString()
            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Saves edits to the existing patient named by the ptno query value. It runs the same kind of
    ''' field checks as registration, but every check here, including first name, gender, DOB and
    ''' ages, depends on the mandatory table. It then builds a patienteditlog holding the stored old
    ''' values, with one patienteditdetllog per changed field. Next it fills the DTO and runs the
    ''' passport rules and duplicate searches, which exclude this patient. Finally it passes DTO,
    ''' log and the optional BmcSlno to UpdateERPatient.
    ''' </summary>
    Protected Sub btnUpdatePatient_ServerClick(sender As Object, e As EventArgs) Handles btnUpdatePatient.ServerClick
        Try
            Dim NewPatientEditLog As New patienteditlog

            If PttxtFirstName.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='FIRSTNAME'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','First name cannot be blank.');", True)
                    PttxtFirstName.Focus()
                    Exit Sub
                End If
            End If

            If PttxtMiddleName.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='MIDDLENAME'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Middle name cannot be blank.');", True)
                    PttxtMiddleName.Focus()
                    Exit Sub
                End If
            End If

            If PttxtLastName.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='LASTNAME'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Last name cannot be blank.');", True)
                    PttxtLastName.Focus()
                    Exit Sub
                End If
            End If

            If PtcmbGender.SelectedValue = "Select" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ptc_sex'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Please select gender');", False)
                    PtcmbGender.Focus()
                    Exit Sub
                End If
            End If

            ' DOB and all three age parts are keyed to the single PTD_DOB entry, so marking DOB
            ' mandatory also makes years, months and days mandatory.
            If PttxtDOB.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTD_DOB'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','DOB cannot be blank');", False)
                    PttxtDOB.Focus()
                    Exit Sub
                End If
            End If

            If PttxtAgeYears.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTD_DOB'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Age cannot be blank');", False)
                    PttxtAgeYears.Focus()
                    Exit Sub
                End If
            End If


            If PttxtAgeMonths.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTD_DOB'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Month cannot be blank');", False)
                    PttxtAgeMonths.Focus()
                    Exit Sub
                End If
            End If

            If PttxtAgeDays.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTD_DOB'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Days cannot be blank');", False)
                    PttxtAgeDays.Focus()
                    Exit Sub
                End If
            End If

            If PttxtAdd1.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ptc_loadd3'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Address cannot be blank');", False)
                    PttxtAdd1.Focus()
                    Exit Sub
                End If
            End If

            If PttxtEmiratesID.Value = "" AndAlso txtPassportNo.Value.Trim() = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_CIVILCARDNO'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Both National ID and Passport number can not be blank.');", True)
                    PttxtEmiratesID.Focus()
                    Exit Sub
                End If
            End If

            If PttxtMobCountryCode.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_PTMOBILENCCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Mobile country code cannot be blank.');", True)
                    PttxtMobCountryCode.Focus()
                    Exit Sub
                End If
            End If

            If PttxtMobile.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then

                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ptc_mobile'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Mobile number cannot be blank.');", True)
                    PttxtMobile.Focus()
                    Exit Sub
                End If
            End If

            ' When NC_CODE is mandatory, the update needs both the nationality text and the code
            ' in PthidNationality. Registration checks only the text. A typed name with no code
            ' gets its own message.
            If Not IsNothing(ViewState("Mandatory")) Then


                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='NC_CODE'")
                If drr.Count > 0 Then
                    If PttxtNationality.Value = "" Then
                        _genfun.RunScript(Me, "ShowError('Warning','Nationality cannot be blank.');", True)
                        PttxtNationality.Focus()
                        Exit Sub
                    ElseIf PthidNationality.Value.Trim() = "" Then
                        _genfun.RunScript(Me, "ShowError('Warning','Please Select valid Nationality');", True)
                        PttxtNationality.Focus()
                        Exit Sub
                    End If
                End If

            End If


            If PttxtDistEmirates.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_DTCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Emirates cannot be blank.');", True)
                    PttxtDistEmirates.Focus()
                    Exit Sub
                End If
            End If

            If PthidDistEmirates.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_DTCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Please Enter Valid Emirates.');", True)
                    PttxtDistEmirates.Focus()
                    Exit Sub
                End If
            End If

            If PttxtMaritalStatus.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='ms_code'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Marital Status cannot be blank.');", True)
                    PttxtMaritalStatus.Focus()
                    Exit Sub
                End If
            End If

            If PttxtReligion.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='rl_code'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Religion cannot be blank.');", True)
                    PttxtReligion.Focus()
                    Exit Sub
                End If
            End If

            If PtcmbCOR.Value.Trim.Length <= 0 AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_CNCODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Country of residence cannot be blank.');", True)
                    PtcmbCOR.Focus()
                    Exit Sub
                End If
            End If

            If PtcmbLang.Value.Trim.Length <= 0 AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='LG_CODE'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Communication language cannot be blank.');", True)
                    PtcmbLang.Focus()
                    Exit Sub
                End If
            End If

            If PttxtRefMrnNo.Value = "" AndAlso Not IsNothing(ViewState("Mandatory")) Then
                Dim dt As DataTable
                dt = ViewState("Mandatory")
                Dim drr() As DataRow
                drr = dt.Select("[MDC_SCREEN]='NEW REGISTATION (BILLING)' AND [MDC_FIELD]='PTC_REFCLINICPTNO'")
                If drr.Count > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Ref Clinic MRN Number cannot be blank.');", True)
                    PttxtRefMrnNo.Focus()
                    Exit Sub
                End If
            End If
            Dim bll As New RegistrationBLL
            Dim PatientDto As New PatientDto

            ' Same mobile length rule as registration: the total length minus the country code
            ' length must equal the length of the entered number.
            If PthidMobTotalLength.Value.Trim() <> "" And PttxtMobile.Value.Trim.Length > 0 Then
                If CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length <> PttxtMobile.Value.Trim.Length And CInt(PthidMobTotalLength.Value.Trim()) > 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning','Mobile number should be " & CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length & " digit .'); $('#PttxtMobile').focus();", False)
                    PttxtMobile.Focus()
                    PttxtMobile.Attributes.Add("maxlength", CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length)
                    Exit Sub
                End If
            End If

            If validateEmiratesID() Then
                PatientDto.PtCivilCardNo = PttxtEmiratesID.Value
            Else
                _genfun.RunScript(Me, "ShowError('Warning','National id is not a valid format.');", False)
                PatientDto.PtCivilCardNo = ""
                PttxtEmiratesID.Focus()
                Exit Sub
            End If

            ' Same year-of-birth check as in registration, with the same skip list and the same
            ' hidden flag to bypass it.
            If hidregwithemiratedid.Value <> "Y" Then
                If PttxtEmiratesID.Value.Trim() <> "" AndAlso PttxtEmiratesID.Value.Trim() <> "000-0000-0000000-0" AndAlso PttxtEmiratesID.Value.Trim() <> "111-1111-1111111-1" AndAlso PttxtEmiratesID.Value.Trim() <> "999-9999-9999999-9" AndAlso PttxtEmiratesID.Value.Trim() <> "222-2222-2222222-2" AndAlso PttxtEmiratesID.Value.Trim() <> "333-3333-3333333-3" Then
                    Dim arrIdlist() As String = PttxtEmiratesID.Value.Trim().Split("-")
                    If arrIdlist.Length > 0 Then
                        If arrIdlist.Length > 1 Then
                            Dim strIdYear As String = arrIdlist(1)
                            If PttxtDOB.Value <> "" Then
                                Dim DateValue As Date
                                _genfun.ConvertToDate(PttxtDOB.Value, DateValue, "dd/MM/yyyy")
                                Dim YearValue As Integer
                                YearValue = DateValue.Year
                                If strIdYear <> YearValue Then
                                    _genfun.RunScript(Me, "$('#divconfirmation').text('Year of Birth not matching with National ID.Do You want to continue?'); ShowEmiratedIdMismatch();", False)
                                    PttxtEmiratesID.Focus()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Dim dtPatDetails As DataTable
            ' The current row is read with the raw ptno value. If no row comes back, no old values
            ' or change entries are recorded, and the update still proceeds.
            dtPatDetails = bll.GetPatientById(Request("ptno"), "", "", "")
            If dtPatDetails.Rows.Count > 0 Then
                ' Old header values turn DBNull into "". PTD_OLDDOB is set only when a DOB is
                ' stored; otherwise it keeps the log object's default.
                NewPatientEditLog.PTC_OLDLOADD1 = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LOADD1")), "", dtPatDetails.Rows(0)("PTC_LOADD1").ToString.Trim())
                NewPatientEditLog.PTC_OLDLOADD2 = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LOADD2")), "", dtPatDetails.Rows(0)("PTC_LOADD2").ToString())
                NewPatientEditLog.PTC_OLDLOADD3 = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LOADD3")), "", dtPatDetails.Rows(0)("PTC_LOADD3").ToString())
                NewPatientEditLog.PTC_OLDLOADD4 = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LOADD4")), "", dtPatDetails.Rows(0)("PTC_LOADD4").ToString())
                NewPatientEditLog.PTC_OLDPTNAME = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_PTNAME")), "", dtPatDetails.Rows(0)("PTC_PTNAME").ToString())
                NewPatientEditLog.PTC_OLDSACODE = IIf(IsDBNull(dtPatDetails.Rows(0)("SalutationCode")), "", dtPatDetails.Rows(0)("SalutationCode").ToString())
                NewPatientEditLog.PTC_OLDSEX = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_SEX")), "", dtPatDetails.Rows(0)("PTC_SEX").ToString())
                If Not IsDBNull(dtPatDetails.Rows(0)("PTD_DOB")) Then
                    NewPatientEditLog.PTD_OLDDOB = IIf(IsDBNull(dtPatDetails.Rows(0)("PTD_DOB")), "", dtPatDetails.Rows(0)("PTD_DOB").ToString())
                End If
                NewPatientEditLog.PTC_OLDPTCODE = IIf(IsDBNull(dtPatDetails.Rows(0)("PT_CODE")), "", dtPatDetails.Rows(0)("PT_CODE").ToString())
                NewPatientEditLog.PTC_OLDMSCODE = IIf(IsDBNull(dtPatDetails.Rows(0)("MaritalCode")), "", dtPatDetails.Rows(0)("MaritalCode").ToString())
                NewPatientEditLog.PTC_OLDSCCODE = IIf(IsDBNull(dtPatDetails.Rows(0)("SC_CODE")), "", dtPatDetails.Rows(0)("SC_CODE").ToString())
                NewPatientEditLog.PTC_OLDLANGUAGE = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LANGUAGE")), "", dtPatDetails.Rows(0)("PTC_LANGUAGE").ToString())
                NewPatientEditLog.PTC_OLDPTTYPE = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_PTTYPE")), "", dtPatDetails.Rows(0)("PTC_PTTYPE").ToString())
                NewPatientEditLog.PTC_OLDLOPIN = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LOPIN")), "", dtPatDetails.Rows(0)("PTC_LOPIN").ToString())
                NewPatientEditLog.PTC_OLDLOPHONE = IIf(IsDBNull(dtPatDetails.Rows(0)("PTC_LOPHONE")), "", dtPatDetails.Rows(0)("PTC_LOPHONE").ToString())
                NewPatientEditLog.PTN_OLDYEARAGE = IIf(IsDBNull(dtPatDetails.Rows(0)("PTN_YEARAGE")), "", dtPatDetails.Rows(0)("PTN_YEARAGE").ToString())
                NewPatientEditLog.PTN_OLDMONTHAGE = IIf(IsDBNull(dtPatDetails.Rows(0)("PTN_MONTHAGE")), "", dtPatDetails.Rows(0)("PTN_MONTHAGE").ToString())
                NewPatientEditLog.PTN_OLDDAYAGE = IIf(IsDBNull(dtPatDetails.Rows(0)("PTN_DAYAGE")), "", dtPatDetails.Rows(0)("PTN_DAYAGE").ToString())
                NewPatientEditLog.PTC_OLDBGCODE = IIf(IsDBNull(dtPatDetails.Rows(0)("BLOODGROUPCODE")), "", dtPatDetails.Rows(0)("BLOODGROUPCODE").ToString())

                ' Each comparison below adds one detail entry, holding column name, old value, new
                ' value and a description, only when the stored value differs from the form.
                ' Salutation is compared only when a code is stored, so setting a title for a
                ' patient who had none adds no entry.
                If IsDBNull(dtPatDetails.Rows(0)("SalutationCode")) Then
                ElseIf Ptcmbtitle.SelectedValue <> dtPatDetails.Rows(0)("SalutationCode").ToString.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "SA_CODE"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("SalutationCode").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = Ptcmbtitle.SelectedValue
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Salutation"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If


                ' Names are compared with both sides trimmed, so whitespace-only edits add no
                ' entry. The old value is logged untrimmed.
                If dtPatDetails.Rows(0)("FIRSTNAME").ToString.Trim <> PttxtFirstName.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "FIRSTNAME"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("FIRSTNAME").ToString
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtFirstName.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Patient first name"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PtMiddleName").ToString.Trim <> PttxtMiddleName.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "MIDDLENAME"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PtMiddleName").ToString
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtMiddleName.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Patient middle name"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PtLastName").ToString.Trim <> PttxtLastName.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "LASTNAME"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PtLastName").ToString
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtLastName.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Patient last name"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                ' The stored DOB is formatted as dd/MM/yyyy before comparing with the text box, so
                ' any time part is ignored. A patient with no stored DOB gets no DOB entry.
                If IsDBNull(dtPatDetails.Rows(0)("PTD_DOB")) Then
                ElseIf PttxtDOB.Value.Trim <> _genfun.GetDateString(CType(dtPatDetails.Rows(0)("PTD_DOB"), Date), "dd/MM/yyyy") Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTD_DOB"
                    NewPatientEditDetllog.EDC_VALUEOLD = _genfun.GetDateString(CType(dtPatDetails.Rows(0)("PTD_DOB"), Date), "dd/MM/yyyy")
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtDOB.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Patient DOB"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                ' Gender is compared with the raw selected value, so "Select" against a stored
                ' code is logged as a change.
                If dtPatDetails.Rows(0)("PTC_SEX").ToString.Trim <> PtcmbGender.SelectedValue Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTC_SEX"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTC_SEX")
                    NewPatientEditDetllog.EDC_VALUENEW = PtcmbGender.SelectedValue.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Gender"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PTN_YEARAGE").ToString.Trim <> PttxtAgeYears.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTN_YEARAGE"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTN_YEARAGE").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtAgeYears.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Year age"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PTN_MONTHAGE").ToString.Trim <> PttxtAgeMonths.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTN_MONTHAGE"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTN_MONTHAGE").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtAgeMonths.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Month age"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PTN_DAYAGE").ToString.Trim <> PttxtAgeDays.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTN_DAYAGE"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTN_DAYAGE").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtAgeDays.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Day age"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                ' Patient type, national ID, address and nationality text are compared the same
                ' way. The old values are trimmed and taken from the row read above.
                If dtPatDetails.Rows(0)("PT_CODE").ToString.Trim <> PtcmbPatientType.SelectedValue Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PT_CODE"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PT_CODE").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PtcmbPatientType.SelectedValue
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Patient type"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PTC_CIVILCARDNO").ToString.Trim <> PttxtEmiratesID.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTC_CIVILCARDNO"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTC_CIVILCARDNO").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtEmiratesID.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "National ID"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PTC_LOADD3").ToString.Trim <> PttxtAdd1.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTC_LOADD3"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTC_LOADD3").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtAdd1.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Address3"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                If dtPatDetails.Rows(0)("PTC_NATIONALITY").ToString.Trim <> PttxtNationality.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTC_NATIONALITY"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTC_NATIONALITY").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtNationality.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Nationality"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                ' The mobile is compared in its saved form, country code followed by number. A
                ' stored "123456789" matches code "12" plus number "3456789".
                If dtPatDetails.Rows(0)("PTC_MOBILE").ToString.Trim <> PttxtMobCountryCode.Value.Trim & PttxtMobile.Value.Trim Then
                    Dim NewPatientEditDetllog As New patienteditdetllog
                    NewPatientEditDetllog.EDC_COLUMN = "PTC_MOBILE"
                    NewPatientEditDetllog.EDC_VALUEOLD = dtPatDetails.Rows(0)("PTC_MOBILE").ToString.Trim
                    NewPatientEditDetllog.EDC_VALUENEW = PttxtMobCountryCode.Value.Trim & PttxtMobile.Value.Trim
                    NewPatientEditDetllog.EDC_COLUMNDESC = "Mobile no"
                    NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                End If

                ' When a passport row exists, number and expiry are compared with the form whether
                ' or not the foreigner box is ticked. When none exists and the box is ticked, both
                ' are logged as new, with "" and Nothing as old values.
                Dim dtpassnum As DataTable = New DataTable
                If Request("ptno") <> "" Then
                    dtpassnum = New PatientBLL().LoadPassportDetails(Request("ptno"))
                End If
                If dtpassnum.Rows.Count > 0 Then
                    ' DBNull becomes "" before the comparison with the trimmed input. The logged
                    ' old value is trimmed.
                    If IIf(IsDBNull(dtpassnum.Rows(0)("PASSNO")), "", dtpassnum.Rows(0)("PASSNO")) <> txtPassportNo.Value.Trim() Then
                        Dim NewPatientEditDetllog As New patienteditdetllog
                        NewPatientEditDetllog.EDC_COLUMN = "CFC_PASSPORTNO"
                        NewPatientEditDetllog.EDC_VALUEOLD = dtpassnum.Rows(0)("PASSNO").ToString.Trim
                        NewPatientEditDetllog.EDC_VALUENEW = txtPassportNo.Value.Trim
                        NewPatientEditDetllog.EDC_COLUMNDESC = "Passport No"
                        NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                    End If
                    ' A stored expiry is compared in dd/MM/yyyy form. A null stored expiry adds no
                    ' entry, even when an expiry is entered now.
                    If IsDBNull(dtpassnum.Rows(0)("PASSPORTEXPIRY")) Then
                    ElseIf txtExpDate.Value.Trim <> _genfun.GetDateString(CType(dtpassnum.Rows(0)("PASSPORTEXPIRY"), Date), "dd/MM/yyyy") Then
                        Dim NewPatientEditDetllog As New patienteditdetllog
                        NewPatientEditDetllog.EDC_COLUMN = "CFD_PASSPORTEXPIRY"
                        NewPatientEditDetllog.EDC_VALUEOLD = _genfun.GetDateString(CType(dtpassnum.Rows(0)("PASSPORTEXPIRY"), Date), "dd/MM/yyyy")
                        NewPatientEditDetllog.EDC_VALUENEW = txtExpDate.Value.Trim
                        NewPatientEditDetllog.EDC_COLUMNDESC = "Passport Exp Date"
                        NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)
                    End If

                Else
                    If chkforeigner.Checked = True Then
                        Dim NewPatientEditDetllog As New patienteditdetllog
                        NewPatientEditDetllog.EDC_COLUMN = "CFC_PASSPORTNO"
                        NewPatientEditDetllog.EDC_VALUEOLD = ""
                        NewPatientEditDetllog.EDC_VALUENEW = txtPassportNo.Value.Trim
                        NewPatientEditDetllog.EDC_COLUMNDESC = "Passport No"
                        NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog)

                        Dim NewPatientEditDetllog1 As New patienteditdetllog
                        NewPatientEditDetllog1.EDC_COLUMN = "CFD_PASSPORTEXPIRY"
                        NewPatientEditDetllog1.EDC_VALUEOLD = Nothing
                        NewPatientEditDetllog1.EDC_VALUENEW = txtExpDate.Value.Trim
                        NewPatientEditDetllog1.EDC_COLUMNDESC = "Passport Exp Date"
                        NewPatientEditLog.pateditdetlist.Add(NewPatientEditDetllog1)
                    End If
                End If

            End If

            ' The log header takes the new values straight from the form. The full name here keeps
            ' its raw spacing.
            NewPatientEditLog.PTC_NEWLOADD3 = PttxtAdd1.Value

            NewPatientEditLog.PTC_NEWPTNAME = PttxtFirstName.Value & " " & PttxtMiddleName.Value & " " & PttxtLastName.Value
            NewPatientEditLog.PTC_NEWSACODE = Ptcmbtitle.SelectedValue
            NewPatientEditLog.PTC_NEWSEX = PtcmbGender.SelectedValue
            ' PTD_NEWDOB is filled by reference. PTD_TRANSDATE is the server time when this
            ' handler runs.
            _genfun.ConvertToDate(Me.PttxtDOB.Value, NewPatientEditLog.PTD_NEWDOB, "dd/MM/yyyy")
            NewPatientEditLog.PTD_TRANSDATE = DateTime.Now
            ' UserCode must be in the session; a missing value throws, and the catch shows the
            ' error message.
            NewPatientEditLog.US_CODE = Session("UserCode").ToString
            NewPatientEditLog.PTC_SCREEN = "Billing"
            NewPatientEditLog.PTC_MODULE = "WO"
            NewPatientEditLog.PTC_NEWPTCODE = PtcmbPatientType.SelectedValue
            NewPatientEditLog.PTN_NEWYEARAGE = PttxtAgeYears.Value
            NewPatientEditLog.PTN_NEWMONTHAGE = PttxtAgeMonths.Value
            NewPatientEditLog.PTN_NEWDAYAGE = PttxtAgeDays.Value
            NewPatientEditLog.PTC_NEWLANGUAGE = PtcmbLang.Value
            btnRegistration.Disabled = True

            PatientDto.PtFullName = PttxtFirstName.Value & " " & PttxtMiddleName.Value & " " & PttxtLastName.Value
            PatientDto.PtFirstName = PttxtFirstName.Value
            PatientDto.PtMiddleName = PttxtMiddleName.Value
            PatientDto.PtLastName = PttxtLastName.Value

            PatientDto.SalutationCode = Ptcmbtitle.SelectedValue
            If PtcmbGender.SelectedValue <> "Select" Then
                PatientDto.PtGender = PtcmbGender.SelectedValue
            End If
            _genfun.ConvertToDate(Me.PttxtDOB.Value.Trim(), PatientDto.PtDOB, "dd/MM/yyyy")
            PatientDto.DayAge = CInt(PttxtAgeDays.Value)
            PatientDto.MonthAge = CInt(PttxtAgeMonths.Value)
            PatientDto.YearAge = CInt(PttxtAgeYears.Value)

            ' For updates the address goes into PrAdd1, and the nationality code is also copied to
            ' FNationalityCode, before the lookup below can fill the hidden field.
            PatientDto.PrAdd1 = PttxtAdd1.Value
            PatientDto.FNationalityCode = PthidNationality.Value

            PatientDto.PtMobile = PttxtMobCountryCode.Value.Trim() & PttxtMobile.Value.Trim()
            PatientDto.PtNationalityCode = PthidNationality.Value
            PatientDto.ptc_lgcode = PtcmbLang.Value

            ' Same nationality name resolution as in registration, including the Rows(0) read of
            ' the settings when the text is blank.
            If PttxtNationality.Value <> "" Then
                Dim dt As DataTable = New DataTable
                Dim SettBLL As New SettingsBLL
                If PthidNationality.Value.Trim() <> "" Then
                    dt = SettBLL.GetNationality("", "", PthidNationality.Value)
                End If
                If dt.Rows.Count > 0 Then
                    PatientDto.PtNationality = dt.Rows(0)("NCC_NATION").ToString()
                Else
                    PatientDto.PtNationality = PttxtNationality.Value
                End If
            Else
                Dim dtnation As DataTable
                dtnation = New RegistrationBLL().GetPatientRegistrationDetails()
                PatientDto.PtNationality = dtnation.Rows(0)("OPC_NATION").ToString()
            End If


            If PthidNationality.Value = "" Then
                Dim dt2 As DataTable
                Dim SettBLL1 As New SettingsBLL
                dt2 = SettBLL1.GetNationality(PatientDto.PtNationality, "T", "")
                If dt2.Rows.Count > 0 Then
                    PthidNationality.Value = dt2.Rows(0)("Nc_Code").ToString()
                End If
            End If
            PatientDto.PtAddress2 = PttxtDistEmirates.Value
            PatientDto.DistEmiratesCode = PthidDistEmirates.Value
            PatientDto.MartalStatus = PthidMaritalStatus.Value
            PatientDto.PtReligionCode = PthidReligion.Value
            PatientDto.ptc_cncode = PtcmbCOR.Value
            PatientDto.PtLanguage = PtcmbLang.Value
            PatientDto.PtCivilCardNo = PttxtEmiratesID.Value
            PatientDto.mhcode = CType(Session("HoCode"), String)
            PatientDto.Ptc_Ent = "N"
            PatientDto.PatientType = PtcmbPatientType.SelectedValue
            PatientDto.RefClinicMRNNo = PttxtRefMrnNo.Value

            ' Passport rules for foreigners run after the DTO and log are built but before any
            ' save. A failure here discards both.
            If chkforeigner.Checked = True Then
                If txtPassportNo.Value.Trim() = "" Then
                    RunScript("ShowError('Warning','Please enter Passport No.');", False)
                    txtPassportNo.Focus()
                    Exit Sub
                End If

                If txtExpDate.Value.Trim() = "" Then
                    RunScript("ShowError('Warning','Please enter Passport Expiry Date.');", False)
                    txtExpDate.Focus()
                    Exit Sub
                End If

                Dim PassExptdt As Date = Nothing
                If txtExpDate.Value <> "" Then
                    If _genfun.ConvertToDate(txtExpDate.Value, PassExptdt, "dd/MM/yyyy") Then
                        PatientDto.PassExpiryDate = PassExptdt
                    Else
                        RunScript("ShowError('Warning','Invalid expiry date');", False)
                        txtExpDate.Focus()
                        Exit Sub
                    End If

                End If

                If txtExpDate.Value <> "" Then
                    Dim expdate = DateTime.ParseExact(txtExpDate.Value, "dd/MM/yyyy", CultureInfo.InvariantCulture)
                    Dim currentdate = DateTime.Now.Date
                    If expdate < currentdate Then
                        RunScript("ShowError('Warning','Passport expiry date cannot be less than system date');", False)
                        txtExpDate.Focus()
                        Exit Sub
                    End If
                End If
            End If
            ' The passport number goes to the DTO even when the foreigner box is unticked.
            ' PassExpiryDate is set only on the foreigner path above.
            PatientDto.PassportNo = txtPassportNo.Value
            PatientDto.FNationality = PatientDto.PtNationality
            If chkforeigner.Checked = True Then
                PatientDto.Foreigner = "Y"
            Else
                PatientDto.Foreigner = "N"
            End If

            ' The duplicate national-ID search adds pt_no <> ptno, so the patient may keep their
            ' own ID.
            If PttxtEmiratesID.Value.Trim() <> "" AndAlso PttxtEmiratesID.Value.Trim() <> "000-0000-0000000-0" AndAlso PttxtEmiratesID.Value.Trim() <> "111-1111-1111111-1" AndAlso PttxtEmiratesID.Value.Trim() <> "999-9999-9999999-9" AndAlso PttxtEmiratesID.Value.Trim() <> "222-2222-2222222-2" AndAlso PttxtEmiratesID.Value.Trim() <> "333-3333-3333333-3" Then
                Dim strsql1 As String = "    AND    UPPER(PTC_CIVILCARDNO) = '" & (PttxtEmiratesID.Value.ToUpper).Trim.Replace("'", "''") & "' "
                strsql1 = strsql1 + "  AND    pt_no <>  '" & (Request("ptno")).Trim.Replace("'", "''") & "' "
                Dim dtpatvalidate As DataTable = New RegistrationBLL().GetPatientDuplication(strsql1)
                If dtpatvalidate.Rows.Count > 0 Then
                    RunScript("ShowError('Warning','National ID already exists for patient no - " & dtpatvalidate.Rows(0)("PT_NO").ToString() & "');$('#PttxtEmiratesID').focus();", False)
                    btnRegistration.Disabled = False
                    Exit Sub
                End If
            End If

            ' Passport duplicates are matched on number and nationality code and exclude this
            ' patient through C.pt_no.
            If chkforeigner.Checked = True Then
                Dim dtpassnumval As DataTable
                Dim strvalquery As String = ""
                strvalquery = "    AND  CFC_PASSPORTNO =  '" & txtPassportNo.Value.Trim().Replace("'", "''") & "' "
                strvalquery += "  AND    NC_CODE =  '" & PthidNationality.Value.Trim().Replace("'", "''") & "' "
                strvalquery += "  AND    C.pt_no <>  '" & (Request("ptno")).Trim.Replace("'", "''") & "' "

                dtpassnumval = New RegistrationBLL().GetPatientPassportNumDuplication(strvalquery)
                If dtpassnumval.Rows.Count > 0 Then
                    RunScript("ShowError('Warning','Passport number already exists for patient no - " & dtpassnumval.Rows(0)("PT_NO").ToString() & "');$('#txtPassportNo').focus();", False)
                    btnRegistration.Disabled = False
                    Exit Sub
                End If
            End If
            ' PtNo and UserCode identify the record and the editor. BmcSlno is optional and
            ' defaults to "".
            PatientDto.PtNo = Request("ptno")
            PatientDto.UserCode = Session("UserCode").ToString
            Dim RetResult As Object
            Dim slno As String = ""
            If Len(Request("BmcSlno")) > 0 Then
                slno = Request("BmcSlno")
            End If
            RetResult = bll.UpdateERPatient(PatientDto, NewPatientEditLog, slno)

            ' Any String result counts as success here. The parent page's search is rerun and the
            ' dialog closed before the form is cleared. A Boolean False gives the error message
            ' and re-enables the button.
            If TypeOf RetResult Is String Then
                _genfun.RunScript(Me, "ShowError('Info','Patient Updated Successfully');", False)
                _genfun.RunScript(Me, "window.parent.parent.$('#CallingPageDiv').contents().find('#btSearch').click();", False)
                _genfun.RunScript(Me, "window.parent.$('#iFrameSearch').attr('src', '../html/PageLoad.html');", False)
                _genfun.RunScript(Me, "window.parent.$('#iFrameSearch').dialog('close');", False)
                btnRegistration.Disabled = False
                ClearPatientDetails()
            ElseIf TypeOf RetResult Is Boolean Then
                If Not RetResult Then
                    _genfun.RunScript(Me, "ShowError('Error','There is an Error')", False)
                    btnRegistration.Disabled = False
                End If
            End If

        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            _genfun.RunScript(Me, "ShowError('Error','There is an Error')", False)
            btnRegistration.Disabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the form for the patient in the ptno query value or, without one, shows the next
    ''' patient number. The value first goes through PatientNumberConvert, and the converted number
    ''' is used for the lookup, the label and txtPatientID. A found patient switches the page to
    ''' update mode by hiding the registration button and showing the update button. No row, or no
    ''' ptno, gives a cleared form.
    ''' </summary>
    Public Sub LoadPatient()

        Try
            If Request("ptno") <> "" Then
                Dim dtReg As DataTable
                Dim rbll As New PatientBLL
                Dim strPatientNo As String = rbll.PatientNumberConvert(Request("ptno"))
                ' The number is JavaScript-string encoded before being placed inside the quoted
                ' script text.
                RunScript("$('#txtPatientID').val('" & HttpUtility.JavaScriptStringEncode(strPatientNo) & "');", False)
                lblPatientID.InnerText = " Patient ID: " & strPatientNo
                dtReg = New RegistrationBLL().GetPatientById(strPatientNo.Trim(), "", "", "")
                If dtReg.Rows.Count > 0 Then
                    ' An empty FIRSTNAME falls back to the full stored name in PTC_PTNAME.
                    If dtReg.Rows(0)("FIRSTNAME").ToString() = "" Then
                        PttxtFirstName.Value = dtReg.Rows(0)("PTC_PTNAME").ToString()
                    Else
                        PttxtFirstName.Value = dtReg.Rows(0)("FIRSTNAME").ToString()
                    End If

                    PttxtLastName.Value = IIf(IsDBNull(dtReg.Rows(0)("PtLastName")), "", dtReg.Rows(0)("PtLastName"))
                    ' Without a stored DOB, the stored age parts (or "00" for nulls) are shown and
                    ' the client function SetDOB is called once the document is ready. With a DOB,
                    ' it is shown as dd/MM/yyyy and the same text is passed to PtSetAge.
                    If IsDBNull(dtReg.Rows(0)("PTD_DOB")) Then
                        PttxtAgeYears.Value = IIf(IsDBNull(dtReg.Rows(0)("PTN_YEARAGE")), "00", dtReg.Rows(0)("PTN_YEARAGE"))
                        PttxtAgeMonths.Value = IIf(IsDBNull(dtReg.Rows(0)("PTN_MONTHAGE")), "00", dtReg.Rows(0)("PTN_MONTHAGE"))
                        PttxtAgeDays.Value = IIf(IsDBNull(dtReg.Rows(0)("PTN_DAYAGE")), "00", dtReg.Rows(0)("PTN_DAYAGE"))
                        RunScript("SetDOB();", True)
                    Else
                        PttxtDOB.Value = _genfun.GetDateString(CType(dtReg.Rows(0)("PTD_DOB"), Date), "dd/MM/yyyy")
                        RunScript("PtSetAge('" & PttxtDOB.Value.Trim() & "');", True)

                    End If
                    PttxtAdd1.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_LOADD3")), "", dtReg.Rows(0)("PTC_LOADD3"))
                    If IsDBNull(dtReg.Rows(0)("PTC_SEX")) Then
                    Else
                        PtcmbGender.SelectedValue = CType(dtReg.Rows(0)("PTC_SEX"), String)
                    End If
                    If IsDBNull(dtReg.Rows(0)("SalutationCode")) Then
                    Else
                        Ptcmbtitle.SelectedValue = CType(dtReg.Rows(0)("SalutationCode"), String)
                    End If
                    ' When a country code is stored, dashes and spaces are removed from the stored
                    ' mobile, and the code is cut off if the mobile starts with it. Example: code
                    ' "12" and stored "12-345 678" become "12345678", then number "345678" with
                    ' code "12". If the mobile lacks that prefix, none of the mobile fields or
                    ' hidden length values are set. Without a stored code, the stored mobile is
                    ' shown unchanged.
                    If IIf(IsDBNull(dtReg.Rows(0)("ptMobcountrycode")), "", dtReg.Rows(0)("ptMobcountrycode")).ToString.Trim <> "" Then
                        Dim ptMobile As Object
                        ptMobile = IIf(IsDBNull(dtReg.Rows(0)("PTC_MOBILE")), "", dtReg.Rows(0)("PTC_MOBILE"))
                        ptMobile = Replace(ptMobile, "-", "")
                        ptMobile = Replace(ptMobile, " ", "")
                        If Left(ptMobile, Len(dtReg.Rows(0)("ptMobcountrycode").Trim())) = Trim(dtReg.Rows(0)("ptMobcountrycode").Trim()) Then
                            PttxtMobile.Value = ptMobile.remove(0, Len(dtReg.Rows(0)("ptMobcountrycode").Trim()))
                            PttxtMobCountryCode.Value = dtReg.Rows(0)("ptMobcountrycode").Trim()
                            PthidMobCntryCode.Value = IIf(IsDBNull(dtReg.Rows(0)("ptMobcountrycode")), "", dtReg.Rows(0)("ptMobcountrycode"))
                            PthidMobTotalLength.Value = IIf(IsDBNull(dtReg.Rows(0)("ptMobTotalLength")), "", dtReg.Rows(0)("ptMobTotalLength"))
                            PthidMobNatiolaityCode.Value = IIf(IsDBNull(dtReg.Rows(0)("ptc_ptmobilenccode")), "", dtReg.Rows(0)("ptc_ptmobilenccode"))
                        End If
                    Else
                        PttxtMobile.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_MOBILE")), "", dtReg.Rows(0)("PTC_MOBILE"))
                    End If

                    ' maxlength is the total length minus the code length, so total 12 with code
                    ' "12" gives 10. A blank or non-positive total gives 20.
                    If PthidMobTotalLength.Value.Trim() <> "" Then
                        If CInt(PthidMobTotalLength.Value.Trim()) > 0 Then
                            Dim lenpatmob As Integer = CInt(PthidMobTotalLength.Value.Trim()) - PthidMobCntryCode.Value.Trim.Length
                            PttxtMobile.Attributes.Add("maxlength", lenpatmob)
                        Else
                            PttxtMobile.Attributes.Add("maxlength", "20")
                        End If
                    Else
                        PttxtMobile.Attributes.Add("maxlength", "20")
                    End If

                    PttxtNationality.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_NATIONALITY")), "", dtReg.Rows(0)("PTC_NATIONALITY"))
                    PthidNationality.Value = IIf(IsDBNull(dtReg.Rows(0)("NATIONALCODE")), "", dtReg.Rows(0)("NATIONALCODE"))
                    PttxtDistEmirates.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_LOADD2")), "", dtReg.Rows(0)("PTC_LOADD2"))
                    PthidDistEmirates.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_DTCODE")), "", dtReg.Rows(0)("PTC_DTCODE"))
                    PttxtMaritalStatus.Value = IIf(IsDBNull(dtReg.Rows(0)("MARRITALSTATUS")), "", dtReg.Rows(0)("MARRITALSTATUS"))
                    PthidMaritalStatus.Value = IIf(IsDBNull(dtReg.Rows(0)("MaritalCode")), "", dtReg.Rows(0)("MaritalCode"))
                    PttxtReligion.Value = IIf(IsDBNull(dtReg.Rows(0)("RELIGION")), "", dtReg.Rows(0)("RELIGION"))
                    PthidReligion.Value = IIf(IsDBNull(dtReg.Rows(0)("RELIGIONCODE")), "", dtReg.Rows(0)("RELIGIONCODE"))
                    PtcmbCOR.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_CNCODE")), "", dtReg.Rows(0)("PTC_CNCODE").ToString())
                    PtcmbLang.Value = IIf(IsDBNull(dtReg.Rows(0)("LG_CODE")), "", dtReg.Rows(0)("LG_CODE").ToString())
                    PttxtEmiratesID.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_CIVILCARDNO")), "", dtReg.Rows(0)("PTC_CIVILCARDNO"))
                    ' PtcmbPatientType takes its value through SelectedValue, so a stored code not
                    ' in the bound list throws. The rest of the form then stays partly filled, and
                    ' the error is only logged.
                    PtcmbPatientType.SelectedValue = IIf(IsDBNull(dtReg.Rows(0)("PT_CODE")), "", dtReg.Rows(0)("PT_CODE"))
                    PttxtMiddleName.Value = IIf(IsDBNull(dtReg.Rows(0)("PtMiddleName")), "", dtReg.Rows(0)("PtMiddleName"))
                    PttxtRefMrnNo.Value = IIf(IsDBNull(dtReg.Rows(0)("PTC_REFCLINICPTNO")), "", dtReg.Rows(0)("PTC_REFCLINICPTNO"))


                    ' Foreigner status comes from FOREIGNER = "Y". A foreigner with a passport row
                    ' gets the passport fields filled and enabled on the client; others get them
                    ' disabled. Both branches add the Mandatoryinpage class.
                    chkforeigner.Checked = dtReg.Rows(0)("FOREIGNER").ToString() = "Y"
                    If chkforeigner.Checked = True Then
                        Dim dtpassport As DataTable
                        dtpassport = rbll.LoadPassportDetails(strPatientNo.Trim())
                        If dtpassport.Rows.Count > 0 Then
                            txtPassportNo.Value = IIf(IsDBNull(dtpassport.Rows(0)("PASSNO")), "", dtpassport.Rows(0)("PASSNO"))
                            If IsDBNull(dtpassport.Rows(0)("PASSPORTEXPIRY")) Then
                                txtExpDate.Value = ""
                            Else
                                txtExpDate.Value = _genfun.GetDateString(CType(dtpassport.Rows(0)("PASSPORTEXPIRY"), Date), "dd/MM/yyyy")
                            End If


                            _genfun.RunScript(Me, " $('#txtPassportNo').removeAttr('disabled');$('#txtExpDate').removeAttr('disabled'); $('#txtPassportNo').addClass('Mandatoryinpage'); $('#txtExpDate').addClass('Mandatoryinpage');", True)
                        End If


                    Else
                        _genfun.RunScript(Me, " $('#txtPassportNo').attr('disabled', 'disabled');$('#txtExpDate').attr('disabled', 'disabled'); $('#txtPassportNo').addClass('Mandatoryinpage'); $('#txtExpDate').addClass('Mandatoryinpage');", True)

                    End If

                    btnRegistration.Style.Add("display", "none")
                    btnUpdatePatient.Style.Add("display", "block")
                Else

                    ClearPatientDetails()

                End If
            Else
                ClearPatientDetails()
                ' The generated number is only shown in the label here. Registration gets the
                ' actual number back from SaveERPatient.
                lblPatientID.InnerText = " Patient ID: " & New RegistrationBLL().GeneratePatientNo(Nothing, "")

            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the control tree under the given control. Each HtmlInputText, HtmlSelect or
    ''' DropDownList with a data-manname attribute gets the class Mandatoryinpage when that name
    ''' appears in MDC_FIELD of the "OP NEW REGISTRATION" mandatory list. The attribute is then
    ''' replaced by the Base64 of its ASCII bytes. Children are visited after all siblings, and each
    ''' recursive call fetches the mandatory list again.
    ''' </summary>
    Private Sub Reset_Control(ByVal control As System.Web.UI.Control)
        Try
            Dim dtMandatory As DataTable
            Dim regnBll As New RegistrationBLL
            dtMandatory = regnBll.GetMandatoryFieldList("OP NEW REGISTRATION")
            For Each ctrl As System.Web.UI.Control In control.Controls
                If TypeOf ctrl Is HtmlInputText Then
                    Dim txt As HtmlInputText = CType(ctrl, HtmlInputText)
                    Dim strmandatory As String = txt.Attributes("data-manname")
                    If strmandatory <> "" Then
                        ' The attribute text is spliced into the Select filter as is, so the match
                        ' is on the exact MDC_FIELD value.
                        If dtMandatory.Select("MDC_FIELD='" & strmandatory & "'").Count > 0 Then
                            ' Adding the class attribute replaces any class value set in the
                            ' markup with the single Mandatoryinpage class.
                            txt.Attributes.Add("class", "Mandatoryinpage")
                        End If
                        ' The attribute is overwritten with its encoded form, so a second pass
                        ' would look up the encoded text. Page_Load calls this only on the first
                        ' request.
                        Dim myByteArray() As Byte
                        myByteArray = System.Text.Encoding.ASCII.GetBytes(strmandatory)
                        Dim str As String = System.Convert.ToBase64String(myByteArray)
                        txt.Attributes("data-manname") = str
                    End If

                ElseIf TypeOf ctrl Is HtmlSelect Then
                    Dim ddl As HtmlSelect = CType(ctrl, HtmlSelect)
                    Dim strmandatory As String = ddl.Attributes("data-manname")

                    If strmandatory <> "" Then
                        If dtMandatory.Select("MDC_FIELD='" & strmandatory & "'").Count > 0 Then
                            ddl.Attributes.Add("class", "Mandatoryinpage")
                        End If
                        Dim myByteArray() As Byte
                        myByteArray = System.Text.Encoding.ASCII.GetBytes(strmandatory)
                        Dim str As String = System.Convert.ToBase64String(myByteArray)
                        ddl.Attributes("data-manname") = str
                    End If

                ElseIf TypeOf ctrl Is DropDownList Then
                    Dim ddl As DropDownList = CType(ctrl, DropDownList)
                    Dim strmandatory As String = ddl.Attributes("data-manname")

                    If strmandatory <> "" Then
                        If dtMandatory.Select("MDC_FIELD='" & strmandatory & "'").Count > 0 Then
                            ddl.Attributes.Add("class", "Mandatoryinpage")
                        End If
                        Dim myByteArray() As Byte
                        myByteArray = System.Text.Encoding.ASCII.GetBytes(strmandatory)
                        Dim str As String = System.Convert.ToBase64String(myByteArray)
                        ddl.Attributes("data-manname") = str
                    End If
                End If
            Next
            For Each ctrl As System.Web.UI.Control In control.Controls
                Reset_Control(ctrl)
            Next
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Each request first runs the session check. The first request then loads, in this order: the
    ''' mandatory list for "NEW REGISTATION (BILLING)" into ViewState for both save handlers, the
    ''' lookup lists and ID format, the patient or a blank form, and the mandatory styling.
    ''' LoadPatient needs the lists bound before it selects stored values. Postbacks rely on
    ''' ViewState for all of this, including the mandatory table.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            _genfun.CheckSession()
            If Not IsPostBack Then
                ViewState("Mandatory") = New RegistrationBLL().GetMandatoryFieldList("NEW REGISTATION (BILLING)")
                getSalutation()
                LoadPatient()
                Reset_Control(UpdatePanel1)
            End If

        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
