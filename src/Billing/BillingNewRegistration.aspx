<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="BillingNewRegistration.aspx.vb"
    Inherits="Billing_BillingNewRegistration" %>

<!DOCTYPE html>
<html>
<head runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>Ellíder :: Registration - Easy Billing Hosptial Management System</title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.min.css" rel="stylesheet"
        type="text/css" />
    <script type="text/javascript" src="../jqueryui/js/jquery.min.js"></script>
    <script type="text/javascript" src="../jqueryui/js/jquery-ui.min.js"></script>
    <script type="text/javascript" src="../jqueryui/js/jquery.datetimepicker.js" charset="utf-8"></script>
    <script type="text/javascript" src="BillingNewRegistration.js"></script>
    <link href="../css/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <link href="../css/jquery-DT-pagination.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        var splitcount = -1;
        var tempIDTextboxName = 'hdnPT_testText';
        var newWin;
        var TabPaddingWidth = 0;
        function pageLoad() {
            FitToPage();
            RegistoerSearchAutoComplete("../Handlers/Search.ashx", "hdnPT_testText");
            $('#CPHMain_ScriptManager1').hide();
            newWin = 'No';
            if (newWin == "Y") {
                try {
                }
                catch (e) {
                }
                setTimeout(function () { try { window.close(); } catch (e) { } }, 10000);
            }
            if ('<%=HttpUtility.JavaScriptStringEncode(Request("popup"))%>' == "Y") {
                $(".TitleDisplay").hide();
                $("#SummaryDiv").css({ 'margin-top': '2px' });
            }
            if ('<%=HttpUtility.JavaScriptStringEncode(Request("ptno"))%>' == '') { }
            else {
                $("#CPHMain_PttxtPtNo").focus();

            }

            SetSearchBrowseCancel();
            document.getElementById("lblServerTime").innerHTML = "<%=System.DateTime.Now.ToString("MM/dd/yyyy hh:mm:ss tt") %>";
        }
        
    </script>
</head>
<body>
    <div id="divconfirmation" style="display: none">
    </div>
    <form id="form1" runat="server">
    <asp:ScriptManager runat="server" ID="ScriptManager1">
    </asp:ScriptManager>
    <asp:UpdateProgress ID="updateProgress2" runat="server">
        <ProgressTemplate>
            <div class="divLoadStatus" style="top: 40px">
                Working...Please Wait...
            </div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <div id="SummaryDiv" style="box-sizing: border-box; width: 100%; height: 88vh">
        <div id="divMessage" class="divNormalMessage" style="display: none">
        </div>
        <div class="TitleDisplay" style="height: 20px; line-height: 18px; width: 100%;" id="Title">
            <img src="Information.png" style="float: left; margin-top: 1px;" />
            <span id="lblServerTime" style="float: right;"></span>
        </div>
        <asp:UpdatePanel runat="server" ID="UpdatePanel1">
            <ContentTemplate>
                <div id="PatientSearch" style="box-sizing: border-box; width: 37.5%; float: left;">
                    <div class="LBBorderGrid" style="margin: 0px 1.5% 0px 1.5%; float: left; height: 95%;
                        width: 91%; box-sizing: border-box;">
                        <div style="width: 100%; float: left; text-align: left; height: 95%; margin: 0px 0px 0px 5px;
                            overflow: auto">
                            <h1 runat="server" id="lblPatientID" class="AppStatus EnableSelection" style="font-size: 15px;
                                        margin-top: 10px;">
                                    </h1>
                            <br />
                            <table style="width: 100%; margin-top: 2px">
                                <tr>
                                    <td>
                                        Name*
                                    </td>
                                    <td style="padding-left: 30px;">
                                        <asp:DropDownList runat="server" ID="Ptcmbtitle" AutoPostBack="True" name="Ptcmbtitle"
                                            data-manname="Sa_Code" size="1" Style="width: 75px;" TabIndex="1">
                                        </asp:DropDownList>
                                        <input type="text" id="PttxtFirstName" name="PttxtFirstName" placeholder="First Name"
                                            style="width: 28%; text-transform: uppercase;" autocomplete="off" maxlength="35"
                                            pasteable="true" class="NewText AlphabetsOnly Mandatory" tabindex="2" runat="server" />
                                        <input type="text" id="PttxtMiddleName" name="PttxtFirstName" placeholder="Middle Name"
                                            data-manname="Middlename" style="width: 25%; text-transform: uppercase;" autocomplete="off"
                                            maxlength="35" pasteable="true" class="NewText AlphabetsOnly " tabindex="2" runat="server" />
                                        <input type="text" id="PttxtLastName" name="PttxtLastName" placeholder="Last Name"
                                            data-manname="Lastname" style="width: 26%; text-transform: uppercase;" autocomplete="off"
                                            maxlength="35" pasteable="true" class="NewText AlphabetsOnly " tabindex="2" runat="server" />
                                    </td>
                                    <td>
                                        Gender*
                                    </td>
                                    <td>
                                        <asp:DropDownList name="PtcmbGender" size="1" runat="server" ID="PtcmbGender" CssClass="Mandatory"
                                            Style="width: 75px; float: left;" TabIndex="3">
                                            <asp:ListItem Text="Select"></asp:ListItem>
                                            <asp:ListItem Value="M" Text="Male"></asp:ListItem>
                                            <asp:ListItem Value="F" Text="Female"></asp:ListItem>
                                            <asp:ListItem Value="T" Text="Transgender"></asp:ListItem>
                                            <asp:ListItem Value="O" Text="Others"></asp:ListItem>
                                        </asp:DropDownList>
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        <span id="NATIONALITY">DATE OF BIRTH*</span>
                                    </td>
                                    <td colspan="3">
                                        <input type="text" id="PttxtDOB" placeholder="DD/MM/YYYY" maxlength="10" autocomplete="off"
                                            class="NewText Mandatoryinpage datefortxt" tabindex="4" style="width: 70px;" onfocus="javascript:NewCal2('PttxtDOB','ddmmyyyy')"
                                            runat="server" />
                                        <input type="text" id="PttxtAgeYears" onkeypress="return NumbersOnly(event);"
                                            autocomplete="off" placeholder="YY" maxlength="3" class="AppSearchText Mandatory"
                                            style="width: 25px; padding-left: 3px;" tabindex="4" runat="server" />
                                        Y
                                        <input type="text" id="PttxtAgeMonths" onkeypress="return NumbersOnly(event);"
                                            autocomplete="off" placeholder="MM" maxlength="2" class="AppSearchText Mandatory"
                                            style="width: 25px; padding-left: 3px;" tabindex="4" runat="server" />
                                        M
                                        <input type="text" id="PttxtAgeDays" onkeypress="return NumbersOnly(event);"
                                            autocomplete="off" placeholder="DD" maxlength="2" class="AppSearchText Mandatory"
                                            style="width: 25px; padding-left: 3px;" tabindex="4" runat="server" />
                                        D
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        Patient Type*
                                    </td>
                                    <td>
                                        <asp:DropDownList runat="server" ID="PtcmbPatientType" name="PtcmbPatientType" size="1"
                                            Style="width: 97%;">
                                        </asp:DropDownList>
                                    </td>
                                    <td>
                                        MOB*
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtMobCountryCode" name="PttxtMobCountryCode" tabindex="6"
                                            placeholder="" style="width: 11%; text-transform: uppercase;display:none;" autocomplete="off"
                                            class="NewText " pasteable="" runat="server" />
                                        <input type="hidden" id="PthidMobCntryCode" value="0" runat="server" />
                                        <input type="hidden" id="PthidMobTotalLength" runat="server" />
                                        <input type="hidden" id="PthidMobNatiolaityCode" runat="server" />
                                        <input type="hidden" id="PthidHospMobTotalLength" runat="server" />
                                        <input type="hidden" id="PthidMandMobile" runat="server" />
                                        <input type="hidden" id="PthidMandCountryCode" runat="server" />
                                        <input type="text" id="PttxtMobile" name="PttxtMobile" placeholder="Mobile" data-manname="ptc_mobile"
                                            pasteable="true" style="width: 70%;" autocomplete="off" maxlength="30" class="clsDictList NewText"
                                            tabindex="6" onkeypress="return numPlusOnly(event);" runat="server" />
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        Address
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtAdd1" name="PttxtAdd1" placeholder="Address" pasteable="true"
                                            class="NewText " style="width: 95%; text-transform: uppercase;" autocomplete="off"
                                            maxlength="40" tabindex="5" runat="server" />
                                    </td>
                                    <td>
                                        ID Number
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtEmiratesID" tabindex="5" name="PttxtEmiratesID" data-manname="Ptc_Loadd2"
                                            placeholder="999-9999-9999999-9" style="width: 70%" autocomplete="off" maxlength="50"
                                            class="NewText " onfocus="javascript:Ptmaskedit(hdnemiratesidformat.value);" pasteable="true"
                                            runat="server" />
                                        <input type="hidden" id="hdnemiratesidformat" runat="server" />
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        Nationality
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtNationality" name="PttxtNationality" placeholder="Nationality"
                                            style="width: 95%;" autocomplete="off" maxlength="40" class="NewText " tabindex="7"
                                            runat="server" />
                                        <input id="PthidNationality" type="hidden" runat="server" />
                                    </td>
                                    <td>
                                        Emirates
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtDistEmirates" name="PttxtDistEmirates" placeholder="Emirates"
                                            style="width: 70%;" autocomplete="off" maxlength="40" class="NewText " tabindex="7"
                                            runat="server" />
                                        <input id="PthidDistEmirates" type="hidden" runat="server" />
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        LANGUAGE
                                    </td>
                                    <td style="clear: both">
                                        <select id="PtcmbLang" class="CommunicationLng" tabindex="7" style="width: 97%;"
                                            cssclass="" runat="server">
                                        </select>
                                    </td>
                                    <td>
                                        Religion
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtReligion" name="PttxtReligion" placeholder="Religion"
                                            style="width: 70%;" autocomplete="off" maxlength="40" class="NewText " tabindex="7"
                                            runat="server" />
                                        <input id="PthidReligion" type="hidden" runat="server" />
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        COR
                                    </td>
                                    <td>
                                        <select id="PtcmbCOR" class="cmbCOR " tabindex="7" style="width: 97%;" cssclass="Mandatory"
                                            runat="server">
                                        </select>
                                    </td>
                                    <td>
                                        Marital Status
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtMaritalStatus" name="PttxtMaritalStatus" placeholder="Marital Status"
                                            style="width: 70%;" autocomplete="off" maxlength="30" class="NewText " tabindex="7"
                                            runat="server" />
                                        <input id="PthidMaritalStatus" type="hidden" runat="server" />
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        Referral Mrn
                                    </td>
                                    <td>
                                        <input type="text" id="PttxtRefMrnNo" name="PttxtRefMrnNo" tabindex="17" placeholder="Referral Clinic MRN Number"
                                            pasteable="true" style="width: 95%;
                                        text-transform: uppercase;" autocomplete="off" maxlength="20" onkeypress="return ValidAlphabet(event);"
                                            class="NewText" runat="server" />
                                    </td>
                                </tr>
                                <tr>
                                    <td>
                                        7 MR No
                                    </td>
                                    <td style="display: inline-block">
                                        <div id="lblSevenMrNo" style="width: 50%" class="EnableSelection">
                                            <br />
                                        </div>
                                        <input type="hidden" id="lblSevenMrNo1" style="width: 50%" class="EnableSelection">
                                        <br />
                                    </td>
                                    <td>
                                        RISK
                                        <asp:CheckBox runat="server" ID="chkforeigner" Style="margin-bottom: 7px !important;"
                                            TabIndex="91" Checked="false" />
                                    </td>
                                    <td>
                                        Passport No:
                                        <input type="text" id="txtPassportNo" tabindex="92" name="txtPassportNo" placeholder="PassportNo"
                                            onkeypress="return alpha(event)" pasteable="true" style="width: 80%;" maxlength="40"
                                            autocomplete="off" class="NewText" runat="server" disabled="disabled" />
                                    </td>
                                </tr>
                                <tr>
                                    <td style="width: 80px">
                                        Emirates ID
                                    </td>
                                    <td>
                                        <div id="lblEmiratesID" style="width: 50%" class="EnableSelection">
                                            <br />
                                        </div>
                                    </td>
                                    <td colspan="2">
                                        Exp Date
                                        <input type="text" id="txtExpDate" tabindex="95" name="txtExpDate" placeholder="DD/MM/YYYY"
                                            style="width: 80px;" autocomplete="off" maxlength="10" class="NewText datefortxt"
                                            runat="server" disabled="disabled" onfocus="javascript:NewCalexp('txtExpDate','ddmmyyyy')" />
                                    </td>
                                </tr>
                                <tr>
                                    <td colspan="4">
                                        <div style="width: 98%; margin: 10px; height: 180px; overflow-y: auto; padding-right: 5px;">
                                            <asp:Repeater ID="RptPatientData" runat="server">
                                                <HeaderTemplate>
                                                    <table id="tblQRCode" class="GridDetails" style="width: 97%; border-collapse: collapse">
                                                        <thead>
                                                            <tr class="lg">
                                                                <th style="width: 10px">
                                                                </th>
                                                                <th style="width: 20px">
                                                                </th>
                                                                <th style="width: 120px">
                                                                    UID
                                                                </th>
                                                                <th style="width: 230px">
                                                                    NAME
                                                                </th>
                                                                <th style="width: 60px">
                                                                    DOB
                                                                </th>
                                                                <th style="width: 40px">
                                                                    G
                                                                </th>
                                                                <th>
                                                                    ADDRESS
                                                                </th>
                                                                <th style="width: 100px">
                                                                    PHONE
                                                                </th>
                                                                <th style="width: 110px">
                                                                    ID
                                                                </th>
                                                            </tr>
                                                        </thead>
                                                </HeaderTemplate>
                                                <ItemTemplate>
                                    <tr>
                                        <td>
                                            <%# DirectCast(Container, RepeaterItem).ItemIndex + 1%>
                                        </td>
                                        <td>
                                            <%# Container.DataItem("PT_NO")%>
                                            <input type="hidden" id="hidPtNo" runat="server" value='<%# Container.DataItem("PT_NO") %>' />
                                        </td>
                                        <td>
                                            <%# Container.DataItem("PTC_PTNAME")%>
                                        </td>
                                        <td>
                                            <%# New GenFunction().GetDateString(CDate(Container.DataItem("PTD_DOB")), "dd/MM/yyyy")%>
                                        </td>
                                        <td>
                                            <%# Container.DataItem("GENDER")%>
                                        </td>
                                        <td>
                                            <%# Container.DataItem("PtAddress")%>
                                        </td>
                                        <td>
                                            <%# Container.DataItem("PTC_LOPHONE")%>
                                        </td>
                                        <td>
                                            <%# Container.DataItem("PTC_CIVILCARDNO")%>
                                        </td>
                                        <td>
                                            <input type="checkbox" id="chkSelect" class="chksel" onclick="CheckUncheckAll(this);" runat="server" />
                                        </td>
                                    </tr>
                                </ItemTemplate>
                                                <FooterTemplate>
                                    </table>
                                </FooterTemplate>
                                            </asp:Repeater>
                        </div>
                                    </td>
                                </tr>
                            </table>
                    </div>
                </div>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </div>
    <div id="divFooterTools" class="LGBorder" style="position: fixed; bottom: 0px; background-color: #f1f1f1;
        width: 100%; height: 48px; padding: 10px; text-align: right; box-sizing: border-box;">
        <input id="btnRegistration" type="submit" value="Save [Alt+S]" class="NewButton nd"
            accesskey="s" style="height: 30px; width: 100px; float: right;" tabindex="7" runat="server" />
        <input id="hidcontinuereg" type="hidden" runat="server" />
        <input id="hdnNewPatientID" type="hidden" runat="server" />
        <input id="hidregwithemiratedid" type="hidden" runat="server" />
        <input id="btSex" type="button" value="button" style="display: none;" runat="server" />
        <input id="btnUpdatePatient" type="submit" value="Save [Alt+S]" class="NewButton nd"
            style="height: 30px; width: 100px; float: right; display: none;" accesskey="s"
            tabindex="7" runat="server" />
        <input id="btnloadpatient" type="submit" value="Register Now" class="NewButton nd"
            style="height: 28px; width: 150px; float: right; margin-right: 1.5%; display: none;"
            tabindex="7" runat="server" />
    </div>
    </form>
</body>
</html>
