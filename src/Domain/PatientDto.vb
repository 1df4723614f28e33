Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>A patient as the registration page saves it.</summary>
    <Serializable()>
    Public Class PatientDto
        ''' <summary>
        ''' SaveERPatient overwrites this with the generated number; UpdateERPatient uses it only as
        ''' the key.
        ''' </summary>
        Public Property PtNo As String = ""
        Public Property PtFullName As String = ""
        Public Property PtFirstName As String = ""
        Public Property PtMiddleName As String = ""
        ''' <summary>
        ''' The "" default matters to TheaterBLL's duplicate check: "" matches a stored NULL last
        ''' name, while Nothing binds as NULL and matches none.
        ''' </summary>
        Public Property PtLastName As String = ""
        Public Property SalutationCode As String = ""
        Public Property PtGender As String = ""
        ''' <summary>
        ''' Unset it is Date.MinValue, which DataAccess sends as NULL.
        ''' </summary>
        Public Property PtDOB As Date
        Public Property YearAge As Integer
        Public Property MonthAge As Integer
        Public Property DayAge As Integer
        ''' <summary>The address on registration.</summary>
        Public Property PtAddress3 As String = ""
        ''' <summary>The address on update; stored where PtAddress3 is.</summary>
        Public Property PrAdd1 As String = ""
        ''' <summary>The district (Emirates) as typed.</summary>
        Public Property PtAddress2 As String = ""
        Public Property DistEmiratesCode As String = ""
        Public Property PtNationality As String = ""
        ''' <summary>
        ''' When blank, nc_code is looked up from PtNationality by name.
        ''' </summary>
        Public Property PtNationalityCode As String = ""
        Public Property PtMobile As String = ""
        Public Property MartalStatus As String = ""
        Public Property PtReligionCode As String = ""
        Public Property ptc_cncode As String = ""
        Public Property PtLanguage As String = ""
        Public Property ptc_lgcode As String = ""
        Public Property PtCivilCardNo As String = ""
        Public Property mhcode As String = ""
        Public Property Ptc_Ent As String = ""
        Public Property PatientType As String = ""
        Public Property RefClinicMRNNo As String = ""
        ''' <summary>
        ''' Only "Y" writes a passport row; the value itself goes to ptc_foreigner.
        ''' </summary>
        Public Property Foreigner As String = "N"
        Public Property PassportNo As String = ""
        ''' <summary>
        ''' Unset, it is stored as a NULL expiry.
        ''' </summary>
        Public Property PassExpiryDate As Date
        Public Property FNationality As String = ""
        ''' <summary>
        ''' Passport only: used ahead of PtNationalityCode, with FNationality looked up by name when
        ''' both are blank.
        ''' </summary>
        Public Property FNationalityCode As String = ""
        Public Property UserCode As String = ""
    End Class

End Namespace
