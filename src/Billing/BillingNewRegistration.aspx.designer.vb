Option Strict On
Option Explicit On


Partial Public Class Billing_BillingNewRegistration

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''updateProgress2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updateProgress2 As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''Title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Title As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPatientID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPatientID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Ptcmbtitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Ptcmbtitle As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PttxtFirstName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtFirstName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtMiddleName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtMiddleName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtLastName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtLastName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PtcmbGender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PtcmbGender As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PttxtDOB control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtDOB As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtAgeYears control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtAgeYears As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtAgeMonths control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtAgeMonths As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtAgeDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtAgeDays As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PtcmbPatientType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PtcmbPatientType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PttxtMobCountryCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtMobCountryCode As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PthidMobCntryCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidMobCntryCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PthidMobTotalLength control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidMobTotalLength As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PthidMobNatiolaityCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidMobNatiolaityCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PthidHospMobTotalLength control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidHospMobTotalLength As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PthidMandMobile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidMandMobile As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PthidMandCountryCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidMandCountryCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PttxtMobile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtMobile As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtAdd1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtAdd1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PttxtEmiratesID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtEmiratesID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnemiratesidformat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnemiratesidformat As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PttxtNationality control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtNationality As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PthidNationality control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidNationality As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PttxtDistEmirates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtDistEmirates As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PthidDistEmirates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidDistEmirates As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PtcmbLang control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PtcmbLang As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''PttxtReligion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtReligion As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PthidReligion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidReligion As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PtcmbCOR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PtcmbCOR As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''PttxtMaritalStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtMaritalStatus As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''PthidMaritalStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PthidMaritalStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PttxtRefMrnNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PttxtRefMrnNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''chkforeigner control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkforeigner As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtPassportNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPassportNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtExpDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtExpDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''RptPatientData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RptPatientData As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''btnRegistration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnRegistration As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    '''<summary>
    '''hidcontinuereg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidcontinuereg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnNewPatientID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnNewPatientID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidregwithemiratedid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidregwithemiratedid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btSex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btSex As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnUpdatePatient control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdatePatient As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    '''<summary>
    '''btnloadpatient control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnloadpatient As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
