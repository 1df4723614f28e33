Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' The tests change shared settings and patient numbers: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser on the registration page of the site that run.sh started: it signs in, keeps the page's
''' form fields as the page renders them, and posts them back with a button, as a browser does.</summary>
Public Class Browser
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("WEB_URL"), "http://127.0.0.1:8080")
    Public Const PagePath As String = "/Billing/BillingNewRegistration.aspx"

    Private ReadOnly _client As HttpClient
    Private _query As String = ""
    Public Property Html As String = ""
    Public Property Form As New Dictionary(Of String, String)

    Public Sub New(Optional ByVal signIn As Boolean = True)
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False}) With {.BaseAddress = New Uri(BaseUrl)}
        If signIn Then
            Dim response = _client.GetAsync("/Login.aspx?UserCode=tester&HoCode=H1&ReturnUrl=" & PagePath).Result
            Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        End If
    End Sub

    Public Function Open(Optional ByVal query As String = "") As HttpResponseMessage
        _query = query
        Return Load(_client.GetAsync(PagePath & query).Result)
    End Function

    ''' <summary>Posts the form with that submit button (a full postback).</summary>
    Public Sub Click(ByVal button As String)
        Dim fields As New Dictionary(Of String, String)(Form)
        fields(button) = "clicked"
        Load(_client.PostAsync(PagePath & _query, New FormUrlEncodedContent(fields)).Result)
    End Sub

    ''' <summary>Posts the form as the update panel's partial postback for a control that posts back; returns the delta.</summary>
    Public Function PartialPostBack(ByVal control As String) As String
        Dim fields As New Dictionary(Of String, String)(Form)
        fields("ScriptManager1") = "UpdatePanel1|" & control
        fields("__EVENTTARGET") = control
        fields("__ASYNCPOST") = "true"
        Dim request As New HttpRequestMessage(HttpMethod.Post, PagePath & _query) With {.Content = New FormUrlEncodedContent(fields)}
        request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Return _client.SendAsync(request).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Function Load(ByVal response As HttpResponseMessage) As HttpResponseMessage
        Html = response.Content.ReadAsStringAsync().Result
        Form.Clear()
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim name = Attribute(input.Value, "name"), type = Attribute(input.Value, "type")
            If name Is Nothing OrElse type = "submit" OrElse type = "button" OrElse Attribute(input.Value, "disabled") IsNot Nothing Then Continue For
            If type = "checkbox" AndAlso Attribute(input.Value, "checked") Is Nothing Then Continue For
            Form(name) = If(Attribute(input.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each sel As Match In Regex.Matches(Html, "<select\b[^>]*\sname=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim options = Regex.Matches(sel.Groups(2).Value, "<option\b[^>]*>")
            Dim chosen = options.Cast(Of Match)().FirstOrDefault(Function(o) o.Value.Contains("selected="))
            If chosen Is Nothing Then chosen = options.Cast(Of Match)().FirstOrDefault()
            If chosen IsNot Nothing Then Form(sel.Groups(1).Value) = Attribute(chosen.Value, "value")
        Next
        Return response
    End Function

    Public Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim found = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The rendered tag of the element with that id.</summary>
    Public Function Element(ByVal id As String) As String
        Return Regex.Match(Html, "<[a-z0-9]+\b[^>]*\sid=""" & id & """[^>]*>").Value
    End Function

    ''' <summary>The texts of the ShowError calls that the server registered on the page.</summary>
    Public Function Messages() As List(Of String)
        Return Regex.Matches(Html, "ShowError\('\w+','([^']*)'\)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''' <summary>Fills a valid new patient; the national ID, when given, has the DOB's year.</summary>
    Public Sub FillPatient(ByVal first As String, ByVal last As String, Optional ByVal dob As String = "15/06/1990", Optional ByVal nationalId As String = "")
        Form("PttxtFirstName") = first
        Form("PttxtLastName") = last
        Form("PtcmbGender") = "M"
        Form("PttxtDOB") = dob
        FillAge()
        Form("PttxtAdd1") = "AL NAHDA 2"
        Form("PttxtMobile") = "501112233"
        Form("PttxtEmiratesID") = nationalId
        Form("PtcmbCOR") = "AE"
        Form("PttxtRefMrnNo") = "REF" & last
    End Sub

    ''' <summary>The age parts, which the page's script fills from the date of birth.</summary>
    Public Sub FillAge()
        Form("PttxtAgeYears") = "36"
        Form("PttxtAgeMonths") = "5"
        Form("PttxtAgeDays") = "30"
    End Sub

    ''' <summary>Ticks RISK and fills the passport, as the page's script enables it.</summary>
    Public Sub FillPassport(ByVal passportNo As String, Optional ByVal expiry As String = "01/01/2031")
        Form("PttxtNationality") = "BRITISH"
        Form("chkforeigner") = "on"
        Form("txtPassportNo") = passportNo
        Form("txtExpDate") = expiry
    End Sub

    ''' <summary>Registers the filled patient and returns the number the page gives back.</summary>
    Public Function Register() As String
        Click("btnRegistration")
        Assert.Contains("Patient Registered Successfully", Messages())
        Return Form("hdnNewPatientID")
    End Function

    ''' <summary>Registers a foreign patient with a national ID and a passport that no other patient has.</summary>
    Public Function RegisterHolder() As (Number As String, NationalId As String, Passport As String)
        Open()
        Dim nationalId = UniqueNationalId("1990"), passport = UniqueName("P")
        FillPatient(UniqueName("HAS"), "IDS", nationalId:=nationalId)
        FillPassport(passport)
        Return (Register(), nationalId, passport)
    End Function

    ''' <summary>A name of letters only that no other test run uses.</summary>
    Public Shared Function UniqueName(ByVal prefix As String) As String
        Return prefix & New String(Guid.NewGuid().ToString("N").Where(AddressOf Char.IsDigit).Take(8).Select(Function(c) ChrW(AscW("A"c) + AscW(c) - AscW("0"c))).ToArray())
    End Function

    ''' <summary>A national ID in the configured format, with that year, that no other test run uses.</summary>
    Public Shared Function UniqueNationalId(ByVal year As String) As String
        Return "784-" & year & "-" & Random.Shared.Next(0, 10000000).ToString("D7") & "-1"
    End Function
End Class
