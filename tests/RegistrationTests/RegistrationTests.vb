Imports System.Net
Imports System.Threading.Tasks

Public Class RegistrationTests

    ''' <summary>
    ''' Predicts the number the page should show: the last issued number plus one, left-padded with
    ''' zeros to the configured length. For example, 41 with length 6 gives "000042".
    ''' </summary>
    Private Shared Function NextNumber() As String
        Dim settings = Database.Row("SELECT opn_lastptno + 1 AS n, opn_ptnolength AS len FROM regsettings")
        Return settings("n").PadLeft(CInt(settings("len")), "0"c)
    End Function

    <Fact>
    Public Sub OpensForANewPatientOnlyAfterSignIn()
        ' Without a sign-in the site answers 302 with a Location that sends the user to the login
        ' page and carries the return URL.
        Dim unsigned = New Browser(signIn:=False).Open()
        Assert.Equal(HttpStatusCode.Found, unsigned.StatusCode)
        Assert.StartsWith("/Login.aspx?ReturnUrl=", unsigned.Headers.Location.OriginalString)

        Dim page As New Browser()
        Assert.Equal(HttpStatusCode.OK, page.Open().StatusCode)
        ' The trailing "<" checks that the whole padded number is shown, not just a prefix of a
        ' longer one.
        Assert.Contains("Patient ID: " & NextNumber() & "<", page.Html)
        Assert.Contains("<option value=""MRS"">Mrs.</option>", page.Html)
        Assert.Contains("<option value=""INS"">INSURANCE</option>", page.Html)
        Assert.Contains("<option selected=""selected"" value=""EN"">ENGLISH</option>", page.Html)
        Assert.Contains("<option value=""GB"">UNITED KINGDOM</option>", page.Html)
        ' The hidden field carries the national ID mask that the page's scripts check against.
        Assert.Equal("999-9999-9999999-9", page.Form("hdnemiratesidformat"))
        ' 'OP NEW REGISTRATION' makes the last name and mobile mandatory in the seed data
        Assert.Equal("Mandatoryinpage", Browser.Attribute(page.Element("PttxtLastName"), "class"))
        ' National ID is not in the mandatory list, so it keeps the plain class, trailing space
        ' included.
        Assert.Equal("NewText ", Browser.Attribute(page.Element("PttxtEmiratesID"), "class"))
    End Sub

    <Fact>
    Public Sub SalutationSetsTheGender()
        Dim page As New Browser()
        page.Open()
        page.Form("Ptcmbtitle") = "MRS"
        ' Changing the salutation posts back partially, and the returned delta must select Female
        ' for MRS.
        Dim delta = page.PartialPostBack("Ptcmbtitle")
        Assert.Contains("<option selected=""selected"" value=""F"">Female</option>", delta)
    End Sub

    <Fact>
    Public Sub RegistersAForeignPatientWithEveryField()
        Dim page As New Browser()
        page.Open()
        ' Unique names and IDs let the test run again against the same database without clashing
        ' with earlier rows.
        Dim first = Browser.UniqueName("REG"), passport = Browser.UniqueName("P")
        Dim nationalId = Browser.UniqueNationalId("1990")
        page.FillPatient(first, "MARTIN", nationalId:=nationalId)
        page.FillPassport(passport)
        page.Form("PttxtMiddleName") = "LEE"
        page.Form("PtcmbPatientType") = "INS"
        page.Form("PtcmbLang") = "AR"
        Dim number = page.Register()

        ' After a save the form is cleared, and the foreigner box is unchecked, so it is absent
        ' from the posted fields.
        Assert.Equal("", page.Form("PttxtFirstName"))
        Assert.False(page.Form.ContainsKey("chkforeigner"))
        Dim saved = Database.Row("SELECT * FROM patient WHERE pt_no = @p0", number)
        Assert.Equal(first, saved("ptc_firstname"))
        ' The full name is first, middle and last joined by single spaces.
        Assert.Equal(first & " LEE MARTIN", saved("ptc_ptname"))
        Assert.Equal("M", saved("ptc_sex"))
        Assert.Equal("1990-06-15", saved("ptd_dob"))
        Assert.Equal("36", saved("ptn_yearage"))
        Assert.Equal("AL NAHDA 2", saved("ptc_loadd3"))
        Assert.Equal("501112233", saved("ptc_mobile"))
        Assert.Equal(nationalId, saved("ptc_civilcardno"))
        Assert.Equal("BRITISH", saved("ptc_nationality"))
        Assert.Equal("GB", saved("nc_code"))
        Assert.Equal("AE", saved("ptc_cncode"))
        Assert.Equal("AR", saved("lg_code"))
        Assert.Equal("INS", saved("pt_code"))
        Assert.Equal("REFMARTIN", saved("ptc_refclinicptno"))
        Assert.Equal("Y", saved("ptc_foreigner"))
        ' Passport details live in a separate table, keyed by the same patient number.
        Dim pass = Database.Row("SELECT * FROM patientpassport WHERE pt_no = @p0", number)
        Assert.Equal(passport, pass("cfc_passportno"))
        Assert.Equal("GB", pass("nc_code"))
        Assert.Equal("2031-01-01", pass("cfd_passportexpiry"))
    End Sub

    <Fact>
    Public Sub ShownNumberIsTakenAndTwoSavesNeverShareOne()
        Dim page As New Browser()
        page.Open()
        ' Captures the digits after "Patient ID: " as the page showed them on open, and the first
        ' save must use exactly that number.
        Dim shown = Text.RegularExpressions.Regex.Match(page.Html, "Patient ID: (\d+)").Groups(1).Value
        page.FillPatient(Browser.UniqueName("NUM"), "ONE")
        Assert.Equal(shown, page.Register())

        ' Both pages are opened and filled before either one saves, so both show the same pending
        ' number.
        Dim pages = {New Browser(), New Browser()}
        For Each p In pages
            p.Open()
            p.FillPatient(Browser.UniqueName("NUM"), "TWO")
        Next
        ' The two registrations run at the same time on the thread pool. WhenAll keeps the results
        ' in page order, and Result blocks until both are done.
        Dim numbers = Task.WhenAll(pages.Select(Function(p) Task.Run(Function() p.Register()))).Result
        Assert.NotEqual(numbers(0), numbers(1))
    End Sub

    <Fact>
    Public Sub EachRefusalShowsItsMessageAndSavesNothing()
        ' Registers a patient whose national ID, passport and number are kept, so the duplicate
        ' cases below can reuse them.
        Dim owner = New Browser().RegisterHolder(), takenId = owner.NationalId, takenPassport = owner.Passport

        ' Each case changes one field of an otherwise valid form and expects exactly one message
        ' back.
        Dim cases As New List(Of (Change As Action(Of Dictionary(Of String, String)), Message As String)) From {
            (Sub(f) f("PttxtFirstName") = " ", "First name cannot be blank."),
            (Sub(f) f("PtcmbGender") = "Select", "Please select gender"),
            (Sub(f) f("PttxtDOB") = "", "DOB cannot be blank"),
            (Sub(f) f("PttxtAgeYears") = "", "Age cannot be blank"),
            (Sub(f)
                 ' With a total length of 12 and the three-digit code 971, the mobile must have 12
                 ' - 3 = 9 digits, so "5011" is refused.
                 f("PthidMobTotalLength") = "12"
                 f("PthidMobCntryCode") = "971"
                 f("PttxtMobile") = "5011"
             End Sub, "Mobile number should be 9 digit ."),
            (Sub(f) f("PttxtEmiratesID") = "784199012345671", "National id is not a valid format."),
            (Sub(f) f("PttxtEmiratesID") = takenId, "National ID already exists for patient no - " & owner.Number),
            (Sub(f) f("txtPassportNo") = "", "Please enter Passport No."),
            (Sub(f) f("txtExpDate") = "", "Please enter Passport Expiry Date."),
            (Sub(f) f("txtExpDate") = "31/02/2031", "Invalid expiry date"),
            (Sub(f) f("txtExpDate") = "01/01/2020", "Passport expiry date cannot be less than system date"),
            (Sub(f) f("txtPassportNo") = takenPassport, "Passport number already exists for patient no - " & owner.Number)}
        ' Each case uses a new browser, so state left by one refusal cannot affect the next.
        For Each refusal In cases
            Dim page As New Browser()
            page.Open()
            Dim first = Browser.UniqueName("NO")
            page.FillPatient(first, "SAVE")
            page.FillPassport(Browser.UniqueName("P"))
            refusal.Change(page.Form)
            page.Click("btnRegistration")
            ' Comparing arrays checks that exactly this one message is shown, with no others.
            Assert.Equal({refusal.Message}, page.Messages())
            ' The unique first name proves that the refused form wrote no patient row.
            Assert.Equal(0, Database.PatientCount(first))
        Next
    End Sub

    <Fact>
    Public Sub MandatorySettingRefusesABlankFieldOnRegisterAndUpdate()
        ' Adds the reference clinic number as mandatory for this screen key, spelled as it stands.
        ' Row is used only to run the statement.
        Database.Row("INSERT INTO mandatoryfield VALUES ('NEW REGISTATION (BILLING)', 'PTC_REFCLINICPTNO') RETURNING 1")
        Try
            Dim page As New Browser()
            page.Open()
            Dim first = Browser.UniqueName("MAN")
            page.FillPatient(first, "DATORY")
            page.Form("PttxtRefMrnNo") = ""
            page.Click("btnRegistration")
            Assert.Equal({"Ref Clinic MRN Number cannot be blank."}, page.Messages())
            Assert.Equal(0, Database.PatientCount(first))
            page.Form("PttxtRefMrnNo") = "R1"
            Dim number = page.Register()

            ' Opening with ptno loads the saved patient, so the same rule is tested on the update
            ' path.
            page.Open("?ptno=" & number)
            page.FillAge()
            page.Form("PttxtRefMrnNo") = ""
            page.Click("btnUpdatePatient")
            Assert.Equal({"Ref Clinic MRN Number cannot be blank."}, page.Messages())
            ' The stored value stays R1, which shows the refused update wrote nothing.
            Assert.Equal("R1", Database.Scalar("SELECT ptc_refclinicptno FROM patient WHERE pt_no = @p0", number))
        Finally
            ' Removing the row in Finally stops the setting from reaching other tests, even when
            ' an assertion fails.
            Database.Row("DELETE FROM mandatoryfield WHERE mdc_field = 'PTC_REFCLINICPTNO' RETURNING 1")
        End Try
    End Sub

    <Fact>
    Public Sub NationalIdYearMismatchAsksAndYesSaves()
        Dim page As New Browser()
        page.Open()
        Dim first = Browser.UniqueName("YEAR")
        ' An ID built for 1988 against the filled 1990 birth date causes the year mismatch.
        page.FillPatient(first, "MISMATCH", nationalId:=Browser.UniqueNationalId("1988"))
        page.Click("btnRegistration")
        ' Instead of a message, the page answers with a script that opens a confirmation, and no
        ' row is saved yet.
        Assert.Contains("$('#divconfirmation').text('Year of Birth not matching with National ID.Do You want to continue?'); ShowEmiratedIdMismatch();", page.Html)
        Assert.Equal(0, Database.PatientCount(first))
        ' Setting the hidden flag to Y stands for answering Yes, so the next register saves.
        page.Form("hidregwithemiratedid") = "Y"
        page.Register()
        Assert.Equal(1, Database.PatientCount(first))
    End Sub

    <Fact>
    Public Sub PossibleDuplicatesAreListedAndRegisterNowSaves()
        Dim page As New Browser()
        page.Open()
        Dim first = Browser.UniqueName("TWIN")
        page.FillPatient(first, "DOUBLE")
        Dim original = page.Register()

        ' The same name in lowercase is treated as a possible duplicate of the first patient.
        page.FillPatient(first.ToLower(), "double")
        page.Click("btnRegistration")
        ' A possible duplicate gives no message. Instead the page lists the original number, shows
        ' the load button and leaves Register enabled.
        Assert.Empty(page.Messages())
        Assert.Contains("value=""" & original & """", page.Html)
        Assert.Contains("display:block", page.Element("btnloadpatient"))
        Assert.Null(Browser.Attribute(page.Element("btnRegistration"), "disabled"))
        Assert.Equal(1, Database.PatientCount(first))

        ' The load button saves the second patient anyway, after which the count is 2 and the
        ' button is hidden again.
        page.Click("btnloadpatient")
        Assert.Contains("Patient Registered Successfully", page.Messages())
        Assert.Equal(2, Database.PatientCount(first))
        Assert.Contains("display:none", page.Element("btnloadpatient"))
    End Sub

    <Fact>
    Public Sub OpensAnExistingForeignPatientWithEveryField()
        Dim page As New Browser()
        page.Open()
        Dim first = Browser.UniqueName("OPEN"), passport = Browser.UniqueName("P"), nationalId = Browser.UniqueNationalId("1990")
        page.FillPatient(first, "AGAIN", nationalId:=nationalId)
        page.FillPassport(passport, "05/09/2032")
        Dim number = page.Register()

        ' CInt drops the leading zeros, e.g. "000042" becomes 42, so the page must accept the
        ' unpadded number while still showing the padded one.
        page.Open("?ptno=" & CInt(number))
        Assert.Contains("Patient ID: " & number & "<", page.Html)
        Assert.Equal(first, page.Form("PttxtFirstName"))
        Assert.Equal("AGAIN", page.Form("PttxtLastName"))
        ' The date is stored as yyyy-MM-dd but shown on the form as dd/MM/yyyy.
        Assert.Equal("15/06/1990", page.Form("PttxtDOB"))
        Assert.Equal("M", page.Form("PtcmbGender"))
        Assert.Equal("AL NAHDA 2", page.Form("PttxtAdd1"))
        Assert.Equal("501112233", page.Form("PttxtMobile"))
        Assert.Equal(nationalId, page.Form("PttxtEmiratesID"))
        Assert.Equal("BRITISH", page.Form("PttxtNationality"))
        Assert.Equal("GB", page.Form("PthidNationality"))
        Assert.Equal("AE", page.Form("PtcmbCOR"))
        ' A checked checkbox posts the browser default "on".
        Assert.Equal("on", page.Form("chkforeigner"))
        Assert.Equal(passport, Browser.Attribute(page.Element("txtPassportNo"), "value"))
        Assert.Equal("05/09/2032", Browser.Attribute(page.Element("txtExpDate"), "value"))
        Assert.Contains("display:block", page.Element("btnUpdatePatient"))
    End Sub

    <Fact>
    Public Sub UpdateSavesTheChangesWithAnEditLogRowPerField()
        ' The other patient's ID, passport and number are copied out first, to be reused as
        ' duplicates in the refused updates.
        Dim other = New Browser().RegisterHolder(), otherId = other.NationalId, otherPassport = other.Passport, otherNumber = other.Number

        Dim page As New Browser()
        page.Open()
        Dim first = Browser.UniqueName("EDIT"), passport = Browser.UniqueName("P")
        page.FillPatient(first, "BEFORE")
        page.FillPassport(passport)
        Dim number = page.Register()
        page.Open("?ptno=" & number)
        page.FillAge()
        page.Form("txtPassportNo") = passport
        page.Form("txtExpDate") = "01/01/2031"

        ' Both refused updates must leave the edit log empty; this is checked after the second
        ' one.
        page.Form("PttxtEmiratesID") = otherId
        page.Click("btnUpdatePatient")
        Assert.Equal({"National ID already exists for patient no - " & otherNumber}, page.Messages())
        ' The ID is cleared so the national ID check no longer fires, letting the passport
        ' duplicate check be reached.
        page.Form("PttxtEmiratesID") = ""
        page.Form("txtPassportNo") = otherPassport
        page.Click("btnUpdatePatient")
        Assert.Equal({"Passport number already exists for patient no - " & otherNumber}, page.Messages())
        Assert.Equal("0", (Database.Scalar("SELECT COUNT(*) FROM patienteditlog WHERE pt_no = @p0", number)))

        ' Three fields change, so three detail rows are expected under one log row.
        page.Form("txtPassportNo") = passport & "X"
        page.Form("PttxtLastName") = "AFTER"
        page.Form("PttxtAdd1") = "JUMEIRAH 1"
        page.Click("btnUpdatePatient")
        Assert.Contains("Patient Updated Successfully", page.Messages())
        Dim saved = Database.Row("SELECT * FROM patient WHERE pt_no = @p0", number)
        Assert.Equal("AFTER", saved("ptc_lastname"))
        Assert.Equal("JUMEIRAH 1", saved("ptc_loadd3"))
        Assert.Equal(passport & "X", Database.Scalar("SELECT cfc_passportno FROM patientpassport WHERE pt_no = @p0", number))
        Dim log = Database.Row("SELECT * FROM patienteditlog WHERE pt_no = @p0", number)
        Assert.Equal("tester", log("us_code"))
        ' The old name has two spaces because the empty middle name still sits between first and
        ' last.
        Assert.Equal(first & "  BEFORE", log("ptc_oldptname"))
        ' Joins the detail rows into "COLUMN:old>new" pairs sorted by column. COALESCE turns a
        ' null old value into an empty string.
        Dim details = Database.Row("SELECT string_agg(edc_column || ':' || COALESCE(edc_valueold, '') || '>' || edc_valuenew, ',' ORDER BY edc_column) AS d " &
                                   "FROM patienteditdetllog WHERE edl_id = @p0", CInt(log("edl_id")))("d")
        Assert.Equal("CFC_PASSPORTNO:" & passport & ">" & passport & "X,LASTNAME:BEFORE>AFTER,PTC_LOADD3:AL NAHDA 2>JUMEIRAH 1", details)
    End Sub

    <Fact>
    Public Sub AFailedSaveSaysSoAndIsLogged()
        ' Climbs five folders from the test output folder (bin, configuration, framework) to reach
        ' the site's error log.
        Dim logFile = IO.Path.Combine(AppContext.BaseDirectory, "../../../../../src/App_Data/ErrorLog.txt")
        ' Records the current length, or 0 when there is no file yet, so only text added by this
        ' test is searched.
        Dim before = If(IO.File.Exists(logFile), IO.File.ReadAllText(logFile).Length, 0)
        Dim page As New Browser()
        page.Open()
        Dim first = Browser.UniqueName("FAIL")
        page.FillPatient(first, "LONGREF")
        page.Form("PttxtRefMrnNo") = New String("R"c, 30) ' longer than the column holds
        page.Click("btnRegistration")
        Assert.Equal({"Failed to save Registration"}, page.Messages())
        Assert.Equal(0, Database.PatientCount(first))
        ' Substring(before) looks only at what was appended during this save attempt.
        Assert.Contains("Method : SaveERPatient", IO.File.ReadAllText(logFile).Substring(before))
    End Sub

End Class
