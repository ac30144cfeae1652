Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Configuration
Imports Cylaza.Mediware.CAS.SqlDataLayer

Partial Class OP_ConsolidateAdvanceEntry
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Business-layer helpers used by the instance handlers; calls written as OPAdvanceBLL.X go
    ''' through the OPAdvanceBLL field declared here. _HospSettingDto is filled from the settings
    ''' service only on the first, non-postback load, so on later postbacks it is an empty settings
    ''' object. LoadAdvance, which reads its image path, runs only during that first load.
    ''' </summary>
    Dim _SettingsBLL As New SettingsBLL
    Dim _HospSettingDto As New HospitalSettingsDto
    Dim OPAdvanceBLL As New OPAdvanceBLL
    Dim _genFun As New GenFunction
    ''' <summary>
    ''' Declared Shared, so one value is held for the whole application, not one per page or user.
    ''' The save, update and postback handlers reload it from hidDecimal before using it.
    ''' LoadAdvance uses the value set earlier in the same first-load pass.
    ''' </summary>
    Public Shared decimalCount As Decimal
    ''' <summary>
    ''' Output targets for GenFunction.ConvertToDate. Each request gets a new page instance, so
    ''' chqdate and carddate keep the default Date value when the matching text box is empty, and
    ''' that default is what the DTO receives.
    ''' </summary>
    Dim chqdate As Date
    Dim carddate As Date
    Dim advndate As Date
    ''' <summary>
    ''' Scratch table reused in turn for payment types, swipe machines and the bank list. Each use
    ''' replaces the reference with a fresh table from the business layer, so the Clear before it
    ''' only empties the previous table.
    ''' </summary>
    Dim dtBank As New DataTable
    ''' <summary>
    ''' Mandatory-field rows (column MDC_FIELD), loaded on the first request only. Reset_Control
    ''' filters this table by field name, so it must be filled before that call.
    ''' </summary>
    Public dtMandatory As New DataTable

    ''' <summary>
    ''' Handles every request. The first load fills the lookups, the advance date and number, and
    ''' the discount authorities. It also loads an existing advance named by the arslno query value,
    ''' or a patient passed from patient search, and marks mandatory fields. Every request then
    ''' redraws the patient header from hidden fields and reapplies button rights.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim objGen As New GenFunction
            objGen.CheckSession()
            ' Recomputed on every request from the current advance date, so a save uses the
            ' financial year of that date rather than one cached at first load.
            hdnFinYear.Value = GetFinYear()
            If Not IsPostBack Then
                _HospSettingDto = _SettingsBLL.GetHospitalSettings()
                Dim DTOhospital As New HospitalDto
                Dim BLLHospital As New HospitalBLL
                Dim objCri As New Criteria
                Dim BillBll As New BillingBLL
                Dim dtResult As New DataTable
                ' Two per-hospital flags drive the save path. MHC_USERCASHSHIFT = "Y" turns on the
                ' user-shift check, and MHC_DIGITALBILL = "Y" switches the dialog shown after
                ' saving. Concatenating with "" turns a null column into an empty string.
                dtResult = BillBll.GetAssameBillType(Session("HoCode"))
                If dtResult.Rows.Count > 0 Then
                    hdnUserShift.Value = dtResult.Rows(0)("MHC_USERCASHSHIFT") & ""
                    hdnDigitalBill.Value = dtResult.Rows(0)("MHC_DIGITALBILL") & ""
                End If

                dtBank.Clear()
                dtBank = OPAdvanceBLL.GetBankPaymentDetails()
                ' Bound only when rows exist. The placeholder below is added either way, so an
                ' empty lookup still yields a list holding just "--Select--".
                If dtBank.Rows.Count > 0 Then
                    ddlBankpymt.DataSource = dtBank
                    ddlBankpymt.DataTextField = "Bpc_Paytypes"
                    ddlBankpymt.DataValueField = "Bp_Code"
                    ddlBankpymt.DataBind()
                End If
                ' Inserted after DataBind so the binding does not remove it. It sits at index 0
                ' with value "0", which the save and change handlers read as no payment type
                ' chosen.
                ddlBankpymt.Items.Insert(0, New ListItem("--Select--", "0"))

                dtBank.Clear()
                dtBank = OPAdvanceBLL.GetSwipemachines()
                If dtBank.Rows.Count > 0 Then
                    ddlSwipe.DataSource = dtBank
                    ddlSwipe.DataTextField = "Swc_Desc"
                    ddlSwipe.DataValueField = "Bkc_Code"
                    ddlSwipe.DataBind()
                End If
                ' The configured default machine code only goes to the client in a hidden field;
                ' the list itself still starts on the placeholder.
                If ConfigurationManager.AppSettings("DefaultSwipingMachine") IsNot Nothing Then
                    hfswaipeMachineCode.Value = ConfigurationManager.AppSettings("DefaultSwipingMachine")
                End If
                ddlSwipe.Items.Insert(0, New ListItem("--Select--", "0"))
                ' The first hospital record supplies the number of decimal places. hidDecimal
                ' carries it to later postbacks, where handlers reload the Shared decimalCount
                ' from it. It is also the digit count for the zero amounts that FormatNumber
                ' writes on the page.
                DTOhospital = BLLHospital.Retrieve(objCri)(0)
                decimalCount = Convert.ToDecimal(DTOhospital.HospitalDecimal)
                hidDecimal.Value = decimalCount
                ' Print and delete start disabled; LoadAdvance registers its own script that
                ' enables them again when an existing advance is opened.
                objGen.RunScript(Me, "$('#btnPrint,#btnPrintDummy').attr('disabled', 'disabled'); $('#btDelete').attr('disabled', 'disabled');", True)
                lblCancel.Visible = False
                ' The business-layer advance date is formatted, parsed back into advndate and
                ' shown with the invariant culture, so the label reads day/month/year whatever the
                ' server culture.
                Dim structdate As String = OPAdvanceBLL.GetAdvDate().ToString("dd/MM/yyyy")
                _genFun.ConvertToDate(structdate, advndate, "dd/MM/yyyy")
                advdate.InnerText = advndate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                ' SaveAdvanceEntry reads this label back, so the number shown here is the one the
                ' new advance is saved under.
                advno.InnerText = OPAdvanceBLL.GetAdvNo(Session("HoCode").ToString())
                ' An arslno value in the query opens that advance for edit or cancel instead of a
                ' blank entry.
                If Request("arslno") <> "" Then
                    LoadAdvance(Request("arslno").ToString())
                End If
                LoadAuthority(Session("UserCode").ToString())
                ' And does not short-circuit, so both request values are read. Arriving from
                ' patient search puts the ID into the box and hidden field and runs the
                ' client-side Patientinfo function.
                If (Request("from") = "Patientsearch" And Request("ptno") <> "") Then
                    txtPatientID.Text = Request("ptno")
                    hidPtno.Value = Request("ptno")
                    _genFun.RunScript(Me, "Patientinfo();")
                End If
                ' code to get mandatory list saved in db
                dtMandatory = OPAdvanceBLL.GetMandatoryFieldList("OP ADVANCE")
                ' Walks the controls inside UpdatePanel1 once dtMandatory is loaded; run before
                ' that, no field name would match.
                Reset_Control(UpdatePanel1)
            End If
            ' The header labels are rebuilt from hidden fields on every request, including the
            ' first load right after LoadAdvance. Any code that sets the header must also set
            ' hidPtname, hidPhoto, hidGender, hidAge, hidAddress and hidMobile, or its values are
            ' overwritten here. An empty photo path falls back to the placeholder image.
            ptname.InnerText = hidPtname.Value
            If hidPhoto.Value <> "" Then
                imgPhoto.ImageUrl = hidPhoto.Value
            Else
                imgPhoto.ImageUrl = "../Img/nophoto.png"
            End If
            gender.InnerText = hidGender.Value
            age.InnerText = hidAge.Value
            address.InnerText = hidAddress.Value
            mobile.InnerText = hidMobile.Value
            ' Runs after LoadAdvance, so hdnarslno and hdnedit already reflect an opened advance
            ' when button visibility is decided.
            EditDelRights()
        Catch ex As Exception
            ' Failures are only logged; the page still renders with whatever had been set before
            ' the exception.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Builds the financial-year code from the advance date and the first month of the financial
    ''' year. A start month of 1 gives the four-digit calendar year. Otherwise the code is two
    ''' two-digit years joined. With start month 4 and two-digit year 15, advance month 5 gives
    ''' "1516" and month 2 gives "1415". Any exception is logged and "" is returned.
    ''' </summary>
    Private Function GetFinYear() As String
        Dim _OPAdvanceBLL As New OPAdvanceBLL()
        Dim _finyear As String = ""
        Try
            Dim structdate As Date = _OPAdvanceBLL.GetAdvDate()
            Dim _Fmonth As Integer = _OPAdvanceBLL.GetHON_FMONTH()
            If _Fmonth = 1 Then
                _finyear = structdate.Year
            ElseIf structdate.Month >= _Fmonth Then
                ' From the start month onward, the year runs from this year into the next.
                _finyear = structdate.ToString("yy") & (Convert.ToInt64(structdate.ToString("yy")) + 1).ToString()
            Else
                ' Before the start month, the date still belongs to the year that began in the
                ' previous calendar year.
                _finyear = (Convert.ToInt64(structdate.ToString("yy")) - 1).ToString() & structdate.ToString("yy")
            End If
            Return _finyear
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Recursively visits every control under the given root. It acts on text inputs, text boxes,
    ''' selects and drop-down lists that carry a data-manname attribute. When that name is in
    ''' dtMandatory, the field is flagged. The attribute is then replaced with the Base64 of the
    ''' name's ASCII bytes. It runs only on the first load; a second pass would look up the
    ''' already-encoded names.
    ''' </summary>
    Private Sub Reset_Control(ByVal control As Control)
        ' IF YOU WANT TO RESET OTHER  CONTROL ADD IN THE IF CONDITION
        Try

            For Each ctrl As Control In control.Controls
                ' This loop handles only the direct children. The second loop below recurses, so
                ' each descendant is processed once, at its own level.
                If TypeOf ctrl Is HtmlInputText Then
                    Dim txtbox As HtmlInputText = CType(ctrl, HtmlInputText)
                    Dim id As String = txtbox.ID
                    Dim manname As String = txtbox.Attributes("data-manname")
                    If manname <> "" Then
                        ' A match sets the control's class attribute to Mandatoryinpage.
                        If dtMandatory.Select("MDC_FIELD='" & manname & "'").Count > 0 Then
                            txtbox.Attributes.Add("class", "Mandatoryinpage")
                        End If
                        ' Example: "Arc_Ref" becomes "QXJjX1JlZg==", so the rendered attribute
                        ' carries the encoded name, not the raw one.
                        Dim encodedManName As Byte() = System.Text.Encoding.ASCII.GetBytes(manname)
                        Dim FieldName As String = Convert.ToBase64String(encodedManName)
                        txtbox.Attributes("data-manname") = FieldName
                    End If


                ElseIf TypeOf ctrl Is TextBox Then
                    Dim txtbox As TextBox = CType(ctrl, TextBox)
                    Dim id As String = txtbox.ID
                    Dim manname As String = txtbox.Attributes("data-manname")
                    If manname <> "" Then
                        If dtMandatory.Select("MDC_FIELD='" & manname & "'").Count > 0 Then
                            If manname = "OPC_CARDNO" Then
                                hdncardno.Value = "Y"
                            End If
                            If manname = "OPC_CARDNAME" Then
                                hdncardname.Value = "Y"
                            End If
                            If manname = "OPD_EXPDATE" Then
                                hdnexpiry.Value = "Y"
                            End If
                            If manname = "OPC_CARDAPPCODE" Then
                                hdnreceipt.Value = "Y"
                            End If
                            If manname = "Arc_Ref" Then
                                hdnReference.Value = "Y"
                            End If

                        End If
                        Dim encodedManName As Byte() = System.Text.Encoding.ASCII.GetBytes(manname)
                        Dim FieldName As String = Convert.ToBase64String(encodedManName)
                        txtbox.Attributes("data-manname") = FieldName
                    End If


                ElseIf TypeOf ctrl Is HtmlSelect Then
                    Dim txtbox As HtmlSelect = CType(ctrl, HtmlSelect)

                    Dim manname As String = txtbox.Attributes("data-manname")
                    If manname <> "" Then
                        If dtMandatory.Select("MDC_FIELD='" & manname & "'").Count > 0 Then
                            txtbox.Attributes.Add("class", "Mandatoryinpage")
                        End If
                        Dim encodedManName As Byte() = System.Text.Encoding.ASCII.GetBytes(manname)
                        Dim FieldName As String = Convert.ToBase64String(encodedManName)
                        txtbox.Attributes("data-manname") = FieldName
                    End If


                ElseIf TypeOf ctrl Is DropDownList Then
                    Dim txtbox As DropDownList = CType(ctrl, DropDownList)

                    Dim manname As String = txtbox.Attributes("data-manname")
                    If manname <> "" Then
                        If dtMandatory.Select("MDC_FIELD='" & manname & "'").Count > 0 Then
                            txtbox.Attributes.Add("class", "Mandatoryinpage")
                        End If
                        Dim encodedManName As Byte() = System.Text.Encoding.ASCII.GetBytes(manname)
                        Dim FieldName As String = Convert.ToBase64String(encodedManName)
                        txtbox.Attributes("data-manname") = FieldName
                    End If

                End If

            Next
            ' Recursion step: every child is walked the same way, so controls nested in panels or
            ' tables are covered.
            For Each ctrl As Control In control.Controls
                Reset_Control(ctrl)
            Next
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Fills the discount-authority list for the given user code, with the "--Select--"/"0"
    ''' placeholder first. Unlike the other lookups, it binds even when the table is empty. It has
    ''' no catch of its own, so a failure goes to Page_Load's handler.
    ''' </summary>
    Private Sub LoadAuthority(ByVal usercode As String)
        Dim advanceBll As New OPAdvanceBLL()
        Dim dt As New DataTable
        dt = advanceBll.GetDiscountAuthority(usercode)
        DdlAuthority.DataSource = dt
        DdlAuthority.DataTextField = "DAC_DESC"
        DdlAuthority.DataValueField = "DA_CODE"
        DdlAuthority.DataBind()
        DdlAuthority.Items.Insert(0, New ListItem("--Select--", "0"))
    End Sub

    ''' <summary>
    ''' Registers a script block under a key made of the current second plus a random fraction from
    ''' Rnd. ScriptManager ignores a second block with the same type and key, so the random part
    ''' lets several calls in one request all register.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String)
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Page method called from script with a dictionary holding "ptno" and "hocode". It converts
    ''' the patient number and stops for a dead or blocked patient. It attaches any in-patient
    ''' cash-limit message, then returns the header fields plus the current advance date and next
    ''' advance number. "ptno" = "0" in the result means the patient cannot be used; any exception
    ''' returns Nothing.
    ''' </summary>
    <WebMethod()> _
     Public Shared Function GetPatient(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objResult As New Dictionary(Of String, String)
        Dim dt As New DataTable
        Dim advanceBll As New OPAdvanceBLL
        Dim _genFun As New GenFunction
        Dim patientNum As String = ""
        Dim patientBll As New PatientBLL
        Dim SettingsBLL As New SettingsBLL
        Dim _hospitalSetting As New HospitalSettingsDto
        Dim OPBillBLL As New OPBillBLL
        Dim dtblacklist As New DataTable
        _hospitalSetting = SettingsBLL.GetHospitalSettings()
        Dim IpAdmBll As New IPAdmissionBLL
        Dim InpatBll As New InPatientBLL
        Dim regbll As New RegistrationBLL
        Dim ipno As String = ""
        Dim dischargeno As String = ""
        Dim msg As String = ""
        Dim patientStop As String = ""
        Dim agename As String = Nothing
        Try
            patientNum = patientBll.PatientNumberConvert(paramData("ptno"))
            patientStop = ""
            ' A result other than "0" stops the lookup. In that case only "ptno" and "PMsg" are
            ' returned, without "IpNo".
            patientStop = regbll.CheckDeathOfPatient(patientNum, 240)
            If patientStop <> "0" Then
                objResult.Add("ptno", "0")
                objResult.Add("PMsg", "Patient expired.")
                Return objResult
            End If
            ' "N" means no current admission. Otherwise the cash limit is checked with amount 0 in
            ' mode "A" against that IP number. A reply of "0" means no message; anything else is
            ' kept as text to show.
            ipno = InpatBll.GetCurrentIpNumber(patientNum, paramData("hocode"))
            If ipno <> "N" Then
                msg = IpAdmBll.CheckCashLimit(0, "A", ipno, paramData("hocode"), 0)
                If msg = "0" Then
                    msg = ""
                End If
                objResult.Add("IpNo", ipno)
            Else
                ' Without a current admission, the discharged IP number is tried; "N" or "" means
                ' none and "IpNo" is set to empty. Either way, "IpNo" is present after this block.
                dischargeno = IpAdmBll.GetDischargedIpNumber(patientNum, paramData("hocode"))
                If dischargeno <> "N" And dischargeno <> "" Then
                    msg = IpAdmBll.CheckCashLimit(0, "A", dischargeno, paramData("hocode"), 0)
                    If msg = "0" Then
                        msg = ""
                    End If
                    objResult.Add("IpNo", dischargeno)
                Else
                    If msg = "0" Then
                        msg = ""
                    End If
                    objResult.Add("IpNo", "")
                End If
            End If

            ' Ptc_Stop = "Y" blocks the patient: "ptno" becomes "0" and the block message is
            ' returned at once, followed by any cash-limit message after a line break. Otherwise
            ' the block message only goes into "PMsg" and loading continues.
            dtblacklist = OPBillBLL.GetRPBlockPatient(patientNum)
            If dtblacklist.Rows.Count > 0 Then
                If dtblacklist.Rows(0)("Ptc_Stop").ToString() = "Y" Then
                    objResult.Add("ptno", "0")
                    objResult.Add("PMsg", "Patient blocked. " & dtblacklist.Rows(0)("msg").ToString & IIf(msg = "", "", " <br />" & msg))
                    Return objResult
                Else
                    objResult.Add("PMsg", dtblacklist.Rows(0)("msg").ToString & IIf(msg = "", "", " <br />" & msg))
                End If
            Else
                ' With no block row, "PMsg" holds just the cash-limit message or "". "PMsg" is
                ' therefore present in every result that passes the death check.
                objResult.Add("PMsg", IIf(msg = "", "", msg))
            End If

            ' Patient details for this hospital. No row gives "ptno" = "0" and, unlike the blocked
            ' case, also "patientno" with the converted number.
            dt = advanceBll.GetPatientInfo(patientNum, paramData("hocode"))
            If dt.Rows.Count > 0 Then
                objResult.Add("ptno", patientNum.ToString())
                If dt.Rows(0)("PtPhoto").ToString() <> "" Then
                    ' The photo path is the configured web image path plus "\PatientPhoto\" and
                    ' the stored file name. With no file name, the relative placeholder image is
                    ' returned.
                    objResult.Add("photo", _hospitalSetting.WebImagePath & "\PatientPhoto\" & dt.Rows(0)("PtPhoto").ToString())
                Else
                    objResult.Add("photo", "../img/nophoto.png")
                End If
                objResult.Add("name", dt.Rows(0)("ptc_ptname").ToString())
                objResult.Add("gender", GetGender(dt.Rows(0)("ptc_sex")))
                ' The age text uses only the non-null, positive parts: 5 years, 3 months and 0
                ' days gives "5Y 3M ". agename starts as Nothing, so when all three parts are zero
                ' or null the "age" value is Nothing.
                If Not IsDBNull(dt.Rows(0)("ptn_yearage")) Then
                    If dt.Rows(0)("ptn_yearage") > 0 Then
                        agename = dt.Rows(0)("ptn_yearage") & "Y "
                    End If
                End If
                If Not IsDBNull(dt.Rows(0)("ptn_monthage")) Then
                    If dt.Rows(0)("ptn_monthage") > 0 Then
                        agename = agename & dt.Rows(0)("ptn_monthage") & "M "
                    End If
                End If
                If Not IsDBNull(dt.Rows(0)("ptn_dayage")) Then
                    If dt.Rows(0)("ptn_dayage") > 0 Then
                        agename = agename & dt.Rows(0)("ptn_dayage") & "D "
                    End If

                End If

                objResult.Add("age", agename)
                Dim place As String = dt.Rows(0)("ptc_loadd1").ToString()
                place = place & IIf(place = "", "", IIf(dt.Rows(0)("ptc_loadd2").ToString() = "", "", "," & Environment.NewLine & dt.Rows(0)("ptc_loadd2").ToString()))
                place = place & IIf(place = "", "", IIf(dt.Rows(0)("ptc_loadd3").ToString() = "", "", "," & Environment.NewLine & dt.Rows(0)("ptc_loadd3").ToString()))
                place = place & IIf(place = "", "", IIf(dt.Rows(0)("ptc_loadd4").ToString() = "", "", "," & Environment.NewLine & dt.Rows(0)("ptc_loadd4").ToString()))

                objResult.Add("address", place)
                objResult.Add("mobile", dt.Rows(0)("ptc_mobile").ToString())
                ' The advance date, in invariant day/month/year, and the next advance number for
                ' the given hospital come back together with the patient.
                objResult.Add("advdate", advanceBll.GetAdvDate().ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                objResult.Add("advno", advanceBll.GetAdvNo(paramData("hocode")))

            Else
                objResult.Add("ptno", "0")
                objResult.Add("patientno", patientNum)
            End If

            Return objResult
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            ' On any exception, the script caller receives a null result instead of a partial
            ' dictionary.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps the one-letter sex code to display text; "O" and any unrecognised code both give
    ''' "Other".
    ''' </summary>
    Private Shared Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

    ''' <summary>
    ''' Resets the form after a successful save, update or cancel. Header labels and image, amount
    ''' boxes (zero with hidDecimal places), cheque and card details, and selections all go back to
    ''' their start values. It then fetches a fresh advance date and number and re-ticks the OP,
    ''' bill, pharmacy and IP scope boxes. chkOther and the hidden header copies other than hidPtno
    ''' are not touched.
    ''' </summary>
    Private Sub Clear()
        imgPhoto.ImageUrl = "../Img/nophoto.png"
        ptname.InnerText = ""
        gender.InnerText = ""
        age.InnerText = ""
        address.InnerText = ""
        mobile.InnerText = ""
        advtotal.InnerText = FormatNumber(0, hidDecimal.Value)
        txtCashAmt.Value = FormatNumber(0, hidDecimal.Value)
        txtChequeDDAmt.Value = FormatNumber(0, hidDecimal.Value)
        txtInstrumentNo.Text = ""
        txtDateOnInstrument.Text = ""
        txtBankName.Text = ""
        txtReference.Text = ""
        txtCardAmt.Value = FormatNumber(0, hidDecimal.Value)
        txtCardNo.Text = ""
        txtCreditCardName.Text = ""
        txtReceiptNo.Text = ""
        txtCardExpDate.Text = ""
        txtPatientID.Text = ""
        hidPtno.Value = ""
        ptname.InnerText = ""
        gender.InnerText = ""
        age.InnerText = ""
        address.InnerText = ""
        mobile.InnerText = ""
        hidRefund.Value = ""
        ddlBank.SelectedValue = "0"
        ddlBankpymt.SelectedValue = "0"
        ddlSwipe.SelectedValue = "0"
        hidPtno.Value = ""
        ddlBank.Visible = False
        ' Same date round trip as in Page_Load, so the next entry shows the current business-layer
        ' date.
        Dim structdate As String = OPAdvanceBLL.GetAdvDate().ToString("dd/MM/yyyy")
        _genFun.ConvertToDate(structdate, advndate, "dd/MM/yyyy")
        advdate.InnerText = advndate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        advno.InnerText = OPAdvanceBLL.GetAdvNo(Session("HoCode").ToString())
        chbAdvanceOP.Checked = True
        chbAdvanceBill.Checked = True
        chbAdvancePharm.Checked = True
        chbAdvanceIP.Checked = True
    End Sub

    ''' <summary>
    ''' Builds an OPAdvanceDto for a new advance from the form and sends it to
    ''' OPAdvanceBLL.SaveAdvanceEntry in mode "S". Blank amount boxes count as 0. Cheque and card
    ''' details are copied only when their amount is positive. True means the business layer
    ''' returned a non-empty serial, which is kept in hdnarslno. Any exception is logged and gives
    ''' False.
    ''' </summary>
    Private Function SaveAdvanceEntry() As Boolean
        Dim advancedate As Date
        Dim ApplogDto As New ApplogDto
        ' Queues the client PreventText and dateload calls for this response, whatever the
        ' outcome.
        RunScript("PreventText();dateload();")
        Dim OPAdvanceDto As New OPAdvanceDto
        decimalCount = hidDecimal.Value
        Dim objGenFun As New GenFunction
        Dim tot As Decimal
        Dim structdate As String
        Dim advnslNo As String

        Try
            OPAdvanceDto.PT_NO = txtPatientID.Text.Trim()

            ' FormatNumber rounds each amount to decimalCount places before it is stored on the
            ' DTO.
            OPAdvanceDto.CashAmount = FormatNumber(Convert.ToDouble(IIf(txtCashAmt.Value <> "", txtCashAmt.Value, 0)), decimalCount)
            OPAdvanceDto.CheqAmount = FormatNumber(Convert.ToDouble(IIf(txtChequeDDAmt.Value <> "", txtChequeDDAmt.Value, 0)), decimalCount)


            If OPAdvanceDto.CheqAmount > 0 Then
                OPAdvanceDto.CheqNo = txtInstrumentNo.Text
                If txtDateOnInstrument.Text <> "" Then
                    objGenFun.ConvertToDate(txtDateOnInstrument.Text, chqdate, "dd/MM/yyyy")
                End If
                ' With an empty date box, chqdate keeps the default Date value, and that is what
                ' the DTO receives.
                OPAdvanceDto.CheqDate = chqdate
                OPAdvanceDto.Chqref = txtReference.Text
                ' Payment-type values are "type,code" pairs. "B,12" stores transaction type "B",
                ' takes the bank from ddlBank, and stores Bp_Code "12". Any other type takes the
                ' typed bank name instead. A value with no comma makes values(1) fail, and the
                ' catch returns False.
                If ddlBankpymt.SelectedValue <> "0" Then
                    Dim str As String
                    str = ddlBankpymt.SelectedValue.ToString

                    ':-:-:-Use String.Split to break it.
                    Dim values As String() = str.Split(New [Char]() {","c})
                    If values.Length > 0 Then
                        OPAdvanceDto.Opc_Banktranstype = values(0)
                        If values(0) = "B" Then
                            OPAdvanceDto.Bkc_Code = ddlBank.SelectedValue
                        Else
                            OPAdvanceDto.Bank = txtBankName.Text
                        End If
                        OPAdvanceDto.Bp_Code = values(1)
                    End If
                End If
            End If
            OPAdvanceDto.CardAmount = FormatNumber(Convert.ToDouble(IIf(txtCardAmt.Value <> "", txtCardAmt.Value, 0)), decimalCount)
            ' Card details, including the expiry date, are copied only for a positive card amount.
            ' An empty expiry leaves carddate at its default.
            If OPAdvanceDto.CardAmount > 0 Then
                OPAdvanceDto.CardNo = txtCardNo.Text
                OPAdvanceDto.CardName = txtCreditCardName.Text
                OPAdvanceDto.AdvReciept = txtReceiptNo.Text
                If txtCardExpDate.Text <> "" Then
                    objGenFun.ConvertToDate(txtCardExpDate.Text, carddate, "dd/MM/yyyy")
                End If
                OPAdvanceDto.CardExpDate = carddate
                If ddlSwipe.SelectedValue <> "0" Then
                    Dim str As String
                    str = ddlSwipe.SelectedValue.ToString

                    ':-:-:-Use String.Split to break it.
                    Dim values As String() = str.Split(New [Char]() {","c})
                    If values.Length > 0 Then
                        If values(0) <> "" Then
                            OPAdvanceDto.ARC_SWBKCODE = values(0)
                        Else
                            OPAdvanceDto.ARC_SWBKCODE = ""
                        End If
                        If values(1) <> "" Then
                            OPAdvanceDto.Sw_Code = values(1)
                        Else
                            OPAdvanceDto.Sw_Code = ""
                        End If

                    End If
                End If
            End If
            ' The total is recomputed from the boxes rather than read from the advtotal label. It
            ' is cash + cheque + card rounded to decimalCount places; 100 + 50.5 + 0 with 2 places
            ' gives 150.50.
            tot = FormatNumber(Convert.ToDouble(IIf(txtCashAmt.Value <> "", txtCashAmt.Value, 0)) + Convert.ToDouble(IIf(txtChequeDDAmt.Value <> "", txtChequeDDAmt.Value, 0)) + Convert.ToDouble(IIf(txtCardAmt.Value <> "", txtCardAmt.Value, 0)), decimalCount)
            OPAdvanceDto.TotAdvAmount = FormatNumber(tot, decimalCount)
            OPAdvanceDto.AdvType = "C"
            ' The advance number is the one shown in the advno label, and hdnadvno keeps a copy.
            OPAdvanceDto.AdvNO = advno.InnerText
            hdnadvno.Value = advno.InnerText
            OPAdvanceDto.FinYear = hdnFinYear.Value
            ' The advance timestamp combines the label's date with the server's current time of
            ' day, parsed with the matching 12-hour pattern.
            structdate = advdate.InnerText & " " & TimeOfDay.ToString("hh:mm:ss tt")
            objGenFun.ConvertToDate(structdate, advancedate, "dd/MM/yyyy hh:mm:ss tt")

            OPAdvanceDto.AdvDate = advancedate
            OPAdvanceDto.AdvRefund = FormatNumber(0, decimalCount)
            ' Serials are assembled from the hospital code, the two-digit year and a zero-padded
            ' count. With no previous serial, "" is padded to nine zeros and "1" is appended. The
            ' first four characters are then dropped, giving "000001". Finally the year and
            ' hospital code are put in front, so code "H1" and year 15 give "H115000001".
            advnslNo = OPAdvanceBLL.GetAdvSlNo(Session("HoCode").ToString())

            If advnslNo = "" Then
                advnslNo = advnslNo.PadLeft(9, "0"c)
                advnslNo = advnslNo.Insert(9, "1")
                advnslNo = advnslNo.Remove(0, 4)
                advnslNo = advnslNo.Insert(0, DateTime.Now.ToString("yy"))
                advnslNo = advnslNo.Insert(0, Session("HoCode").ToString())
            Else
                ' Otherwise the returned serial loses its first two characters, and the rest is
                ' parsed as Int32 and incremented. The hospital code is then put back in front, so
                ' "H115000001" with code "H1" becomes "H115000002". The business layer is queried
                ' a second time here.
                advnslNo = OPAdvanceBLL.GetAdvSlNo(Session("HoCode").ToString()).Remove(0, 2)

                advnslNo = Convert.ToInt32(advnslNo) + 1

                advnslNo = advnslNo.Insert(0, Session("HoCode").ToString())
            End If
            ' Single quotes are removed from the description before it is stored.
            OPAdvanceDto.AdvDescription = txtDescription.Value.Trim().Replace("'", "")
            OPAdvanceDto.SLNO = advnslNo
            ' Holds the computed serial only until the save call below overwrites it with the
            ' business layer's reply.
            hdnarslno.Value = advnslNo
            OPAdvanceDto.US_CODE = Session("UserCode").ToString()
            OPAdvanceDto.ARD_SETTLED = FormatNumber(0, decimalCount)
            ' Counter codes are filled only for the module named in hdfCheck. OP, IP, BL or PB
            ' each sets its own counter field and leaves the others Nothing. The outlet code
            ' follows the same switch: the lab outlet lookup, the IP outlet lookup, or a session
            ' value.
            OPAdvanceDto.CN_CODE = If(hdfCheck.Value = "OP", Session("OpCounter"), Nothing)
            OPAdvanceDto.BL_CODE = If(hdfCheck.Value = "OP", Session("BLCode"), Nothing)
            OPAdvanceDto.MH_CODE = Session("HoCode").ToString()

            ' Each scope checkbox maps to "Y" or "N".
            OPAdvanceDto.OPC_OP = If(chbAdvanceOP.Checked = True, "Y", "N")
            OPAdvanceDto.OPC_IP = If(chbAdvanceIP.Checked = True, "Y", "N")
            OPAdvanceDto.OPC_BILL = If(chbAdvanceBill.Checked = True, "Y", "N")
            OPAdvanceDto.OPC_PHARM = If(chbAdvancePharm.Checked = True, "Y", "N")

            OPAdvanceDto.Opc_Other = If(chkOther.Checked = True, "Y", "N")
            If hdfCheck.Value = "OP" Then
                Dim dtComp1 As New DataTable
                Dim BLLComp As New OPBillBLL
                dtComp1 = BLLComp.GetLabOutlet(Session("HoCode").ToString())
                If dtComp1.Rows.Count > 0 Then
                    OPAdvanceDto.OU_CODE = dtComp1.Rows(0)("OPC_OUCODE").ToString()
                End If
            ElseIf hdfCheck.Value = "IP" Then
                Dim dtoutlet As New DataTable
                Dim BLLIP As New InPatientBLL
                dtoutlet = BLLIP.GetOutletIp(Session("HoCode"))
                If dtoutlet.Rows.Count > 0 Then
                    OPAdvanceDto.OU_CODE = dtoutlet.Rows(0)("OU_CODE").ToString()
                End If
            ElseIf hdfCheck.Value = "BL" Then
                OPAdvanceDto.OU_CODE = Session("OutletCode")
            ElseIf hdfCheck.Value = "PB" Then
                OPAdvanceDto.OU_CODE = Session("PHCode")
            End If
            OPAdvanceDto.OPC_IPCNCODE = If(hdfCheck.Value = "IP", Session("IpCounter"), Nothing)
            OPAdvanceDto.OPC_BLCNCODE = If(hdfCheck.Value = "BL", Session("CounterCode"), Nothing)
            OPAdvanceDto.OPC_PHCNCODE = If(hdfCheck.Value = "PB", Session("PHCounter"), Nothing)
            OPAdvanceDto.Ip_No = hidIpNo.Value
            ' For a new advance, only the client address and the calling module and version are
            ' logged. The before/after audit fields are set only on update and cancel.
            ApplogDto.APC_MACHINE = objGenFun.GetClientIPAddress
            ApplogDto.APC_MODULEFROM = "WEBMODULE-" & Request("Module") & " " & AssemblyInfo.GetVersionNumber()
            ' Mode "S" is written to the hidden field before the call, so the page stays in save
            ' mode after this postback.
            hdnedit.Value = "S"

            ' The reply replaces hdnarslno; an empty or whitespace reply counts as failure.
            hdnarslno.Value = OPAdvanceBLL.SaveAdvanceEntry(OPAdvanceDto, ApplogDto, hdnedit.Value)
            If hdnarslno.Value.Trim().Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Single server handler for the main button; hdnedit chooses the action. "S" saves a new
    ''' advance, "E" updates the loaded one and "D" cancels it. Rights and form checks run first,
    ''' and each failed check shows a warning and exits. Edits and cancels are refused once the
    ''' advance is cancelled or the cash for its day is closed.
    ''' </summary>
    Protected Sub btnadvsav_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnadvsav.ServerClick

        Dim opcClose, ipcClose As String


        ' Zero formatted with the page's decimal places, e.g. "0.00" for 2. The cheque and card
        ' tests compare the boxes with this text, so only that exact string counts as no amount.
        Dim zerovalue As String = FormatNumber(0, hidDecimal.Value)
        opcClose = "0"
        ipcClose = "0"
        ' Reloaded from the hidden field because the Shared value may have been set by another
        ' page instance.
        decimalCount = hidDecimal.Value
        Dim Total As Decimal
        Try
            ' Rights are read fresh on every click: "S" needs Add, "E" needs Edit, and any other
            ' mode needs Delete.
            Dim rights As UserRightsDto = New UserProfileDAL().GetUserRightsByUniqueid(Session("UserCode"), Request("Module"), "OPADVANCEENTRY", Session("HoCode"))
            If Not If(hdnedit.Value = "S", rights.Add, If(hdnedit.Value = "E", rights.Edit, rights.Delete)) Then
                RunScript("ShowError('Warning','No rights for this action');")
                Exit Sub
            End If
            ' The typed patient ID must equal the one stored in hidPtno by the last lookup, so
            ' editing the box without a new lookup blocks the action.
            If txtPatientID.Text.Trim() <> hidPtno.Value.Trim() Then
                _genFun.RunScript(Me, "ShowError('Warning','Patient id different from selected');")
                txtPatientID.Focus()
                Exit Sub
            Else

                ' Total of the three boxes, with blanks counted as 0. The branches below are
                ' exclusive and checked in order. A refund or settlement already booked against
                ' the advance (hidRefund > 0) blocks everything. Next comes a zero total. Last,
                ' cheque details are required whenever the cheque box holds anything other than
                ' the formatted zero.
                Total = FormatNumber(Convert.ToDouble(IIf(txtCashAmt.Value <> "", txtCashAmt.Value, 0)) + Convert.ToDouble(IIf(txtChequeDDAmt.Value <> "", txtChequeDDAmt.Value, 0)) + Convert.ToDouble(IIf(txtCardAmt.Value <> "", txtCardAmt.Value, 0)), decimalCount)

                If Val(hidRefund.Value) > 0 Then
                    _genFun.RunScript(Me, "ShowError('Warning','Refund/settlement found against advance');")
                    txtCashAmt.Focus()
                    Exit Sub
                ElseIf Total = 0 Then
                    _genFun.RunScript(Me, "ShowError('Warning','Enter advance amount');")
                    txtCashAmt.Focus()
                    Exit Sub
                ElseIf txtChequeDDAmt.Value <> zerovalue Then

                    ' A cheque amount needs a payment type, an instrument number and an instrument
                    ' date, in that order; only the first missing item is reported.
                    If ddlBankpymt.SelectedValue.Trim() = "0" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Select payment type');")
                        _genFun.RunScript(Me, "$('#ddlBankpymt').focus();")
                        Exit Sub
                    ElseIf txtInstrumentNo.Text.Trim() = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Enter ref #/instrument #');")
                        _genFun.RunScript(Me, "$('#txtInstrumentNo').focus();")
                        Exit Sub
                    ElseIf txtDateOnInstrument.Text.Trim() = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Enter date');")
                        _genFun.RunScript(Me, "$('#txtDateOnInstrument').focus();")
                        Exit Sub

                    Else
                        If ddlBankpymt.SelectedValue.Trim() = "0" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Select payment type');")
                            _genFun.RunScript(Me, "$('#ddlBankpymt').focus();")
                            Exit Sub
                        End If
                        Dim str As String
                        Dim values As String()

                        str = ddlBankpymt.SelectedValue.ToString

                        ':-:-:-Use String.Split to break it.
                        values = str.Split(New [Char]() {","c})
                        ' For bank-type payments ("B" before the comma), a bank must also be
                        ' chosen in ddlBank.
                        If values.Length > 0 Then

                            If (values(0) = "B") Then
                                If ddlBank.SelectedValue = "0" Then
                                    _genFun.RunScript(Me, "ShowError('Warning','Select bank');")
                                    _genFun.RunScript(Me, "$('#ddlBank').focus();")
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                End If

                ' Any card amount other than the formatted zero needs a swipe machine.
                If txtCardAmt.Value <> zerovalue Then

                    If ddlSwipe.SelectedValue = "0" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Select swipping machine');")
                        _genFun.RunScript(Me, "$('#txtCreditCardName').focus();")
                        Exit Sub
                    End If
                End If
                ' The description must still be non-empty after quotes are removed, which matches
                ' what SaveAdvanceEntry stores.
                If txtDescription.Value.Replace("'", "").Trim.Length = 0 Then
                    _genFun.RunScript(Me, "ShowError('Warning','Enter description');")
                    _genFun.RunScript(Me, "$('#txtDescription').focus();")
                    Exit Sub
                End If

                ' The session must hold a counter for the module named in hdfCheck; an
                ' unrecognised hdfCheck value skips this check.
                If hdfCheck.Value = "OP" Then

                    If Convert.ToString(Session("OpCounter")).Trim() = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Select op counter');")
                        Exit Sub
                    End If
                ElseIf hdfCheck.Value = "IP" Then
                    If Convert.ToString(Session("IpCounter")).Trim() = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Select ip counter');")
                        Exit Sub
                    End If
                ElseIf hdfCheck.Value = "BL" Then
                    If Convert.ToString(Session("CounterCode")).Trim() = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Select billing counter');")
                        Exit Sub
                    End If
                ElseIf hdfCheck.Value = "PB" Then
                    If Convert.ToString(Session("PHCounter")).Trim() = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Select pharmacy counter');")
                        Exit Sub
                    End If
                End If
            End If

            ' For a new advance with shift control on, BillingBLL.CheckUserShift must answer "0".
            ' Any other reply is shown as the warning, with quotes removed so it fits inside the
            ' script string.
            If hdnedit.Value = "S" Then
                If hdnUserShift.Value = "Y" Then
                    Dim strMessage As String = ""
                    Dim BillBll As New BillingBLL
                    strMessage = BillBll.CheckUserShift(Date.Now, Session("UserCode"), Session("HoCode"))
                    If strMessage <> "0" Then
                        _genFun.RunScript(Me, "ShowError('Warning','" & strMessage.Replace("'", "") & "');")
                        Exit Sub
                    End If
                End If

                ' The IP cash limit is checked in mode "B" only when cash is positive. "0" means
                ' within the limit; anything else is the message shown, and the save is skipped.
                Dim ipclosecount As String = "0"
                If (Val(txtCashAmt.Value) > 0) Then
                    Dim IPBLL As New IPAdmissionBLL
                    ipclosecount = IPBLL.CheckCashLimit(txtCashAmt.Value, "B", hidIpNo.Value, Session("HoCode"), 0)
                End If
                If ipclosecount = "0" Then
                    If (SaveAdvanceEntry()) Then
                        ' After a successful save, a digital-bill hospital gets the digital dialog
                        ' with JavaScript-encoded patient number, name and mobile, and an empty
                        ' bill number. Otherwise the print confirmation is shown.
                        If hdnDigitalBill.Value = "Y" Then
                            ' These values are read before Clear, which empties hidPtno.
                            Dim PtNo As String = HttpUtility.JavaScriptStringEncode(hidPtno.Value)
                            Dim PtName As String = HttpUtility.JavaScriptStringEncode(hidPtname.Value.Replace("'", ""))
                            Dim Mobile_Num As String = HttpUtility.JavaScriptStringEncode(hidMobile.Value)
                            Dim BillNumber As String = ""

                            RunScript(" ShowPrintDialogDigitalBill('" & PtNo & "','" & PtName & "','" & Mobile_Num & "','" & BillNumber & "');")
                        Else
                            RunScript(" $('#divconfirmation').text('Advance saved successfully. Do you want to print?'); ShowPrintDialog();")
                        End If

                        RunScript("PreventText();dateload();")

                        Clear()
                        RunScript("CheckValidationAfterSave();")
                    Else
                        RunScript("ShowError('Warning','Advance cannot be saved');")
                    End If
                Else

                    RunScript("ShowError('Warning','" & ipclosecount & "');")
                    RunScript("PreventText();dateload();")

                End If
            ElseIf hdnedit.Value = "E" Then
                ' "C" in hdnarcancel, set by LoadAdvance from ARC_CANCEL, marks a cancelled
                ' advance that cannot be edited.
                If hdnarcancel.Value = "C" Then
                    RunScript("ShowError('Warning','Advance already cancelled. Cannot edit');")

                Else
                    ' The advance's own date, parsed from the label, drives the cash-close lookup.
                    ' In module "OP" the lookup uses the session counter and the saving user;
                    ' otherwise it uses the billing/pharmacy close for that user. A reply of "" or
                    ' "N" is read as 0, and any positive count means the day is closed. A
                    ' non-numeric reply raises and ends in the generic error.
                    _genFun.ConvertToDate(advdate.InnerText, advndate, "dd/MM/yyyy")
                    If Request("Module") = "OP" Then

                        opcClose = OPAdvanceBLL.GetOPdayclose(hdnarslno.Value, Session("OpCounter").ToString(), hdnuser.Value, advndate)

                    Else

                        ipcClose = OPAdvanceBLL.GetBLPHdayclose(hdnarslno.Value, hdnuser.Value, advndate)

                    End If
                    If opcClose = "" Or opcClose = "N" Then
                        opcClose = "0"
                    End If
                    If ipcClose = "" Or ipcClose = "N" Then
                        ipcClose = "0"
                    End If
                    If Convert.ToInt32(opcClose) > 0 Or Convert.ToInt32(ipcClose) > 0 Then
                        RunScript("ShowError('Warning','Cannot edit. Cash close is done');")

                    Else
                        ' When cash is positive, the IP limit is checked again. If the stored
                        ' advance had IP scope "N" and the box is now ticked, 0 is passed as the
                        ' last argument. Otherwise the stored total from hdnapcbefore is passed.
                        Dim ipclosecount As String = "0"
                        If (Val(txtCashAmt.Value) > 0) Then

                            If chbAdvanceIP.Attributes("data-prevvalue") = "N" And chbAdvanceIP.Checked Then
                                Dim IpAdmBll As New IPAdmissionBLL
                                ipclosecount = IpAdmBll.CheckCashLimit(txtCashAmt.Value, "B", hidIpNo.Value, Session("HoCode"), 0)
                            Else
                                Dim IpAdmBll As New IPAdmissionBLL
                                ipclosecount = IpAdmBll.CheckCashLimit(txtCashAmt.Value, "B", hidIpNo.Value, Session("HoCode"), hdnapcbefore.Value)
                            End If
                        End If

                        ' Same convention as for saving: "0" allows the update, and any other
                        ' reply is shown as a warning.
                        If ipclosecount = "0" Then
                            If UpdateAdvanceEntry() Then
                                RunScript("PreventText();dateload();")
                                Clear()
                                RunScript("ShowError('Info','Data updated successfully');")
                                RunScript("CheckValidationAfterSave();")
                            Else
                                RunScript("ShowError('Error','Failed to update data');")

                            End If
                        Else

                            RunScript("ShowError('Warning','" & ipclosecount & "');")
                            RunScript("PreventText();dateload();")
                        End If
                    End If

                End If
            ElseIf hdnedit.Value = "D" Then
                ' A second cancel is refused, and hdnedit goes back to "E" so the next click is
                ' treated as an edit.
                If hdnarcancel.Value = "C" Then
                    RunScript("ShowError('Warning','Advance already cancelled');")
                    hdnedit.Value = "E"
                Else
                    _genFun.ConvertToDate(advdate.InnerText, advndate, "dd/MM/yyyy")
                    If Request("Module") = "OP" Then

                        opcClose = OPAdvanceBLL.GetOPdayclose(hdnarslno.Value, Session("OpCounter").ToString(), hdnuser.Value, advndate)

                    Else

                        ipcClose = OPAdvanceBLL.GetBLPHdayclose(hdnarslno.Value, hdnuser.Value, advndate)

                    End If
                    If opcClose = "" Or opcClose = "N" Then

                        opcClose = "0"

                    End If
                    If ipcClose = "" Or ipcClose = "N" Then

                        ipcClose = "0"

                    End If
                    ' Cancel is blocked by the same cash-close rule as edit, and hdnedit is set
                    ' back to "E" here too.
                    If Convert.ToInt32(opcClose) > 0 Or Convert.ToInt32(ipcClose) > 0 Then
                        RunScript("ShowError('Warning','Cancel not possible. Cash close is done');")
                        hdnedit.Value = "E"
                    ElseIf DeleteAdvanceEntry() Then
                        RunScript("PreventText();dateload();")
                        Clear()
                        Dim message As String = ("ShowError('Info','Data cancelled successfully');")
                        ' Print buttons are disabled, and the success message is registered
                        ' directly with a Rnd-based key, the same way RunScript does it.
                        btnPrint.Disabled = True
                        btnPrintDummy.Disabled = True
                        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(10), message, True)

                        txtPatientID.Focus()
                        RunScript("CheckValidationAfterSave();")
                    Else
                        RunScript("ShowError('Warning','Advance cannot be deleted');")
                    End If
                End If
            End If

        Catch ex As Exception
            RunScript("ShowError('Error','Failed to process advance');")
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Loads advance arslno into the form for edit or cancel. It fills the patient header and its
    ''' hidden copies, the IP number, amounts, payment details, scope boxes and cancel state, and
    ''' sets hdnedit to "E". Nothing changes when no row is found; errors are logged.
    ''' </summary>
    Private Sub LoadAdvance(ByVal arslno As String)
        Dim advanceBll As New OPAdvanceBLL()
        Dim dt As New DataTable
        Dim address As String
        Dim cardAmount As Double
        Dim chequeAmount As Double
        Dim controlId As String = Nothing
        Try
            dt = advanceBll.AdvanceDetails(arslno)
            If dt.Rows.Count > 0 Then

                txtPatientID.Text = dt.Rows(0)("PT_NO").ToString()
                hidPtno.Value = dt.Rows(0)("PT_NO").ToString()
                Dim ipnumber As String


                Dim IPBLL As New InPatientBLL
                ' The current admission is tried first, then the discharged one. "N" from both
                ' leaves hidIpNo as it was.
                ipnumber = IPBLL.GetCurrentIpNumber(txtPatientID.Text, Session("HoCode"))
                If ipnumber <> "N" Then
                    hidIpNo.Value = ipnumber
                Else
                    Dim AdmBLL As New IPAdmissionBLL
                    ipnumber = AdmBLL.GetDischargedIpNumber(txtPatientID.Text, Session("HoCode"))
                    If ipnumber <> "N" Then
                        hidIpNo.Value = ipnumber
                    End If
                End If

                ' The name is the proper-cased salutation alias with a dot added and any doubled
                ' dot collapsed, then a space and the patient name. Alias "MR" gives "Mr." and
                ' alias "Mr." gives "Mr..", reduced to "Mr.". A null alias leaves ". " before the
                ' name.
                ptname.InnerText = IIf(IsDBNull(dt.Rows(0)("SAC_ALIAS")), ".", StrConv(dt.Rows(0)("SAC_ALIAS").ToString & ".", VbStrConv.ProperCase)).ToString.Replace("..", ".") & " " & dt.Rows(0)("PTC_PTNAME").ToString()
                Dim agename As String
                agename = ""
                ' Same age and address rules as GetPatient, except that agename starts as "", so
                ' an all-zero age shows an empty label.
                If Not IsDBNull(dt.Rows(0)("ptn_yearage")) Then
                    If dt.Rows(0)("ptn_yearage") > 0 Then
                        agename = dt.Rows(0)("ptn_yearage") & "Y "
                    End If
                End If
                If Not IsDBNull(dt.Rows(0)("ptn_monthage")) Then
                    If dt.Rows(0)("ptn_monthage") > 0 Then
                        agename = agename & dt.Rows(0)("ptn_monthage") & "M "
                    End If
                End If
                If Not IsDBNull(dt.Rows(0)("ptn_dayage")) Then
                    If dt.Rows(0)("ptn_dayage") > 0 Then
                        agename = agename & dt.Rows(0)("ptn_dayage") & "D "
                    End If

                End If
                age.InnerText = agename

                address = dt.Rows(0)("ptc_loadd1").ToString()
                address = address & IIf(address = "", "", IIf(dt.Rows(0)("ptc_loadd2").ToString() = "", "", "," & Environment.NewLine & dt.Rows(0)("ptc_loadd2").ToString()))
                address = address & IIf(address = "", "", IIf(dt.Rows(0)("ptc_loadd3").ToString() = "", "", "," & Environment.NewLine & dt.Rows(0)("ptc_loadd3").ToString()))
                address = address & IIf(address = "", "", IIf(dt.Rows(0)("ptc_loadd4").ToString() = "", "", "," & Environment.NewLine & dt.Rows(0)("ptc_loadd4").ToString()))

                Me.address.InnerText = address
                gender.InnerText = GetGender(dt.Rows(0)("ptc_sex"))
                mobile.InnerText = dt.Rows(0)("ptc_mobile").ToString()
                ' Without a stored image name, imgPhoto keeps its current URL, and hidPhoto copies
                ' that URL below.
                If Not IsDBNull(dt.Rows(0)("PTC_PATIENTIMAGENAME")) Then

                    imgPhoto.ImageUrl = _HospSettingDto.WebImagePath & "\PatientPhoto\" & dt.Rows(0)("PTC_PATIENTIMAGENAME").ToString()
                End If
                advno.InnerText = dt.Rows(0)("AR_no").ToString()
                ' These hidden copies are required because Page_Load rebuilds the header from them
                ' right after this method returns.
                hidPtname.Value = ptname.InnerText
                hidPhoto.Value = imgPhoto.ImageUrl
                hidGender.Value = gender.InnerText
                hidAge.Value = age.InnerText
                hidAddress.Value = Me.address.InnerText
                hidMobile.Value = mobile.InnerText
                advdate.InnerText = _genFun.GetDateString(CDate(dt.Rows(0)("ARD_DATE")), "dd/MM/yyyy")
                ' Amounts are formatted with decimalCount places and grouping commas removed, so
                ' the boxes parse back as plain numbers on the next postback; 1234.5 with 2 places
                ' shows "1234.50".
                advtotal.InnerText = FormatNumber(dt.Rows(0)("ARN_AMOUNT").ToString(), CInt(decimalCount)).Replace(",", "")
                ' The original total is kept for the audit "before" value and for the edit-time
                ' cash-limit check.
                hdnapcbefore.Value = FormatNumber(dt.Rows(0)("ARN_AMOUNT").ToString(), CInt(decimalCount)).Replace(",", "")
                ' Refund plus settled amount, with nulls as 0; a positive sum blocks every action
                ' on this advance in btnadvsav.
                hidRefund.Value = Convert.ToDouble(If(IsDBNull(dt.Rows(0)("Arn_Refund")), "0", dt.Rows(0)("Arn_Refund").ToString)) + _
                Convert.ToDouble(If(IsDBNull(dt.Rows(0)("Ard_Settled")), "0", dt.Rows(0)("Ard_Settled").ToString))
                hdnadvno.Value = dt.Rows(0)("AR_no").ToString()
                hdnarslno.Value = arslno
                ' The cancel flag and saving user are kept for the cancel and cash-close checks. A
                ' cancelled advance shows the label and disables both buttons.
                hdnarcancel.Value = dt.Rows(0)("ARC_CANCEL").ToString()
                hdnuser.Value = dt.Rows(0)("US_CODE").ToString()
                If hdnarcancel.Value = "C" Then
                    lblCancel.InnerText = "Cancelled"
                    lblCancel.Visible = True
                    btSave.Attributes("disabled") = "disabled"
                    btDelete.Attributes("disabled") = "disabled"
                End If
                hdnarcfinyear.Value = dt.Rows(0)("ARc_finyear").ToString()
                ' Marks the page as editing; btnadvsav and EditDelRights both read this value.
                hdnedit.Value = "E"
                chequeAmount = Convert.ToDouble(dt.Rows(0)("Arn_Cheque"))
                If chequeAmount > 0 Then
                    txtChequeDDAmt.Value = FormatNumber(chequeAmount, CInt(decimalCount)).Replace(",", "")
                    txtInstrumentNo.Text = dt.Rows(0)("ARC_CHEQUNO").ToString()
                    If Not IsDBNull(dt.Rows(0)("ARC_CHEQDATE")) Then
                        txtDateOnInstrument.Text = _genFun.GetDateString(CDate(dt.Rows(0)("ARC_CHEQDATE")), "dd/MM/yyyy")
                    Else
                        txtDateOnInstrument.Text = ""
                    End If


                    txtReference.Text = dt.Rows(0)("arc_ref").ToString()
                    ddlBankpymt.SelectedValue = dt.Rows(0)("Bp_Code").ToString()
                    ' SelectBank binds ddlBank and shows the right bank input before the stored
                    ' bank code is selected, because ddlBank is only populated there.
                    SelectBank()
                    If dt.Rows(0)("Opc_Banktranstype").ToString() = "B" Then
                        ddlBank.SelectedValue = dt.Rows(0)("Bkc_Code").ToString()

                    Else
                        txtBankName.Text = dt.Rows(0)("ARC_BANK").ToString()
                    End If
                Else
                    txtChequeDDAmt.Value = FormatNumber(0, hidDecimal.Value)
                    txtInstrumentNo.Text = ""
                    txtDateOnInstrument.Text = ""
                    txtBankName.Text = ""
                    txtReference.Text = ""
                    ddlBank.SelectedValue = "0"
                    ddlBankpymt.SelectedValue = "0"
                End If
                cardAmount = Convert.ToDouble(dt.Rows(0)("Arn_Card"))
                If cardAmount > 0 Then
                    txtCardAmt.Value = FormatNumber(dt.Rows(0)("arn_card").ToString(), CInt(decimalCount)).Replace(",", "")
                    txtCardNo.Text = dt.Rows(0)("opc_cardno").ToString()
                    txtCreditCardName.Text = dt.Rows(0)("opc_cardname").ToString()
                    txtReceiptNo.Text = dt.Rows(0)("opc_cardappcode").ToString()
                    If Not IsDBNull(dt.Rows(0)("opd_expdate")) Then
                        txtCardExpDate.Text = _genFun.GetDateString(CDate(dt.Rows(0)("opd_expdate")), "dd/MM/yyyy")
                    Else
                        txtCardExpDate.Text = ""
                    End If
                    ddlSwipe.SelectedValue = dt.Rows(0)("Sw_Code").ToString()

                Else
                    txtCardAmt.Value = FormatNumber(0, hidDecimal.Value)
                    txtCardNo.Text = ""
                    txtCreditCardName.Text = ""
                    txtReceiptNo.Text = ""
                    txtCardExpDate.Text = ""
                    ddlSwipe.SelectedValue = "0"
                End If

                ' The cash box falls back to the formatted zero when the column is empty.
                If (dt.Rows(0)("arn_cash").ToString() <> "") Then
                    txtCashAmt.Value = FormatNumber(IIf(dt.Rows(0)("arn_cash").ToString() <> "", dt.Rows(0)("arn_cash").ToString(), 0), CInt(decimalCount)).Replace(",", "")
                Else
                    txtCashAmt.Value = FormatNumber(0, hidDecimal.Value)
                End If

                txtDescription.InnerText = IIf(IsDBNull(dt.Rows(0)("ARC_DESCRIPTION")), "", dt.Rows(0)("ARC_DESCRIPTION").ToString())

                ' The Integer 0 or 1 converts to False or True, so any stored value other than "N"
                ' ticks the box.
                chbAdvanceOP.Checked = If(dt.Rows(0)("OPC_OP").ToString = "N", 0, 1)
                chbAdvanceIP.Checked = If(dt.Rows(0)("OPC_IP").ToString = "N", 0, 1)
                ' The stored IP flag is kept on the checkbox and in hidOpcIp. The edit path
                ' compares data-prevvalue with the current tick to choose the previous amount for
                ' the cash-limit check.
                chbAdvanceIP.Attributes.Add("data-prevvalue", dt.Rows(0)("OPC_IP").ToString)
                hidOpcIp.Value = dt.Rows(0)("OPC_IP").ToString

                chbAdvanceBill.Checked = If(dt.Rows(0)("OPC_BILL").ToString = "N", 0, 1)
                chbAdvancePharm.Checked = If(dt.Rows(0)("OPC_PHARM").ToString = "N", 0, 1)
                chkOther.Checked = If(dt.Rows(0)("Opc_Other").ToString = "N", 0, 1)
                ' A cancelled advance gets print only, with the inputs and scope boxes disabled.
                ' Otherwise print and delete are enabled and only the patient ID is locked.
                If hdnarcancel.Value = "C" Then
                    _genFun.RunScript(Me, "$('#btnPrint,#btnPrintDummy').removeAttr('disabled'); $('#txtPatientID,#txtCashAmt,#txtDescription,#chbAdvanceOP,#chbAdvanceBill,#chbAdvancePharm,#chbAdvanceIP').attr('disabled', 'disabled');DisableControl('txtChequeDDAmt');DisableControl('txtCardAmt');", True)
                Else
                    _genFun.RunScript(Me, "$('#btnPrint,#btnPrintDummy').removeAttr('disabled'); $('#btDelete').removeAttr('disabled');$('#txtPatientID').attr('disabled', 'disabled');DisableControl('" & controlId & "')", True)
                End If
                _genFun.RunScript(Me, "$('#btnTransHistory').attr('style','height: 30px;');", True)
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the DTO for an edit and sends it in mode "E" with an audit entry: module "OP", type
    ''' "ADVANCE", action "M". The entry holds the previous and new totals as "CASH &lt;amount&gt;"
    ''' and the reason with the authority code. Unlike SaveAdvanceEntry, cheque and card fields are
    ''' copied whatever the amounts. Exceptions are not caught here; they reach btnadvsav's handler.
    ''' </summary>
    Private Function UpdateAdvanceEntry() As Boolean
        decimalCount = hidDecimal.Value
        RunScript("PreventText();dateload();")
        Dim OPAdvanceDto As New OPAdvanceDto
        Dim ApplogDto As New ApplogDto

        OPAdvanceDto.PT_NO = txtPatientID.Text.Trim()

        OPAdvanceDto.CashAmount = FormatNumber(Convert.ToDouble(IIf(txtCashAmt.Value <> "", txtCashAmt.Value, 0)), decimalCount)

        OPAdvanceDto.CheqAmount = FormatNumber(Convert.ToDouble(IIf(txtChequeDDAmt.Value <> "", txtChequeDDAmt.Value, 0)), decimalCount)
        OPAdvanceDto.CheqNo = txtInstrumentNo.Text
        If txtDateOnInstrument.Text <> "" Then
            _genFun.ConvertToDate(txtDateOnInstrument.Text, chqdate, "dd/MM/yyyy")
        End If
        OPAdvanceDto.CheqDate = chqdate
        OPAdvanceDto.Chqref = txtReference.Text
        OPAdvanceDto.CardAmount = FormatNumber(Convert.ToDouble(IIf(txtCardAmt.Value <> "", txtCardAmt.Value, 0)), decimalCount)
        OPAdvanceDto.CardNo = txtCardNo.Text
        OPAdvanceDto.CardName = txtCreditCardName.Text
        OPAdvanceDto.AdvReciept = txtReceiptNo.Text
        If txtCardExpDate.Text <> "" Then
            _genFun.ConvertToDate(txtCardExpDate.Text, carddate, "dd/MM/yyyy")
        End If
        OPAdvanceDto.CardExpDate = carddate
        Dim tot1 As Decimal
        tot1 = FormatNumber(Convert.ToDouble(IIf(txtCashAmt.Value <> "", txtCashAmt.Value, 0)) + Convert.ToDouble(IIf(txtChequeDDAmt.Value <> "", txtChequeDDAmt.Value, 0)) + Convert.ToDouble(IIf(txtCardAmt.Value <> "", txtCardAmt.Value, 0)), decimalCount)
        OPAdvanceDto.TotAdvAmount = FormatNumber(tot1, decimalCount)
        OPAdvanceDto.AdvNO = advno.InnerText
        OPAdvanceDto.CN_CODE = If(hdfCheck.Value = "OP", Session("OpCounter"), Nothing)
        OPAdvanceDto.SLNO = hdnarslno.Value
        OPAdvanceDto.CCAuthCode = hdnauthcode.Value
        ApplogDto.APC_MODULE = "OP"
        ApplogDto.APC_DOCNO = advno.InnerText
        ' The audit document date is the advance's label date combined with the current time.
        _genFun.ConvertToDate(advdate.InnerText & " " & TimeOfDay.ToString("hh:mm:ss tt"), ApplogDto.APD_DOCDATE, "dd/MM/yyyy hh:mm:ss tt")
        ApplogDto.APC_TYPE = "ADVANCE"
        ApplogDto.APC_BEFORE = "CASH " & hdnapcbefore.Value
        ApplogDto.APC_ACTION = "M"
        ApplogDto.APC_AFTER = "CASH " & tot1
        ApplogDto.PT_NO = txtPatientID.Text.Trim()
        ApplogDto.US_CODE = Session("UserCode").ToString()
        ApplogDto.APC_REASON = hdnreason.Value.Replace("'", "") & " Authority: " & hdnauthcode.Value.Trim()
        ApplogDto.CREATED_US_CODE = Session("UserCode").ToString()
        ApplogDto.apc_mhcode = Session("HoCode").ToString()
        ApplogDto.APC_MACHINE = _genFun.GetClientIPAddress
        ApplogDto.APC_OSUSER = Environment.UserName
        ApplogDto.APC_MODULEFROM = "WEBMODULE-" & Request("Module") & " " & AssemblyInfo.GetVersionNumber()
        OPAdvanceDto.AdvDescription = txtDescription.Value.Replace("'", "").Trim
        OPAdvanceDto.OPC_OP = If(chbAdvanceOP.Checked = True, "Y", "N")
        OPAdvanceDto.OPC_IP = If(chbAdvanceIP.Checked = True, "Y", "N")
        OPAdvanceDto.OPC_BILL = If(chbAdvanceBill.Checked = True, "Y", "N")
        OPAdvanceDto.OPC_PHARM = If(chbAdvancePharm.Checked = True, "Y", "N")
        OPAdvanceDto.Opc_Other = If(chkOther.Checked = True, "Y", "N")

        If hdfCheck.Value = "OP" Then
            Dim dtComp1 As New DataTable
            ' Reads the OP outlet through OPBillDAL, whereas the save path uses OPBillBLL; both
            ' read the OPC_OUCODE column.
            Dim BLLComp As New OPBillDAL
            dtComp1 = BLLComp.GetLabOutlet(Session("HoCode").ToString())
            If dtComp1.Rows.Count > 0 Then
                OPAdvanceDto.OU_CODE = dtComp1.Rows(0)("OPC_OUCODE").ToString()
            End If
        ElseIf hdfCheck.Value = "IP" Then
            Dim dtoutlet As DataTable = New InPatientBLL().GetOutletIp(Session("HoCode"))
            If dtoutlet.Rows.Count > 0 Then
                OPAdvanceDto.OU_CODE = dtoutlet.Rows(0)("OU_CODE").ToString()
            End If
        ElseIf hdfCheck.Value = "BL" Then
            OPAdvanceDto.OU_CODE = Session("OutletCode")
        ElseIf hdfCheck.Value = "PB" Then
            OPAdvanceDto.OU_CODE = Session("PHCode")
        End If
        OPAdvanceDto.OPC_IPCNCODE = If(hdfCheck.Value = "IP", Session("IpCounter"), Nothing)
        OPAdvanceDto.OPC_BLCNCODE = If(hdfCheck.Value = "BL", Session("CounterCode"), Nothing)
        OPAdvanceDto.OPC_PHCNCODE = If(hdfCheck.Value = "PB", Session("PHCounter"), Nothing)


        If ddlBankpymt.SelectedValue <> "0" Then
            Dim str As String
            str = ddlBankpymt.SelectedValue.ToString

            ':-:-:-Use String.Split to break it.
            Dim values As String() = str.Split(New [Char]() {","c})
            If values.Length > 0 Then
                OPAdvanceDto.Opc_Banktranstype = values(0)
                If values(0) = "B" Then
                    OPAdvanceDto.Bkc_Code = ddlBank.SelectedValue
                Else
                    OPAdvanceDto.Bank = txtBankName.Text
                End If
                OPAdvanceDto.Bp_Code = values(1)
            End If
        End If
        ' Sw_Code is first set to the whole "bank,code" value and then replaced by the part after
        ' the comma.
        If ddlSwipe.SelectedValue <> "0" Then
            OPAdvanceDto.Sw_Code = ddlSwipe.SelectedValue
            Dim str As String
            str = ddlSwipe.SelectedValue.ToString

            ':-:-:-Use String.Split to break it.
            Dim values As String() = str.Split(New [Char]() {","c})
            If values.Length > 0 Then
                If values(0) <> "" Then
                    OPAdvanceDto.ARC_SWBKCODE = values(0)
                Else
                    OPAdvanceDto.ARC_SWBKCODE = ""
                End If
                If values(1) <> "" Then
                    OPAdvanceDto.Sw_Code = values(1)
                Else
                    OPAdvanceDto.Sw_Code = ""
                End If
            End If
        End If

        OPAdvanceDto.Ip_No = hidIpNo.Value
        ' Mode "E" is passed together with the loaded serial in SLNO.
        hdnedit.Value = "E"

        If OPAdvanceBLL.SaveAdvanceEntry(OPAdvanceDto, ApplogDto, hdnedit.Value).Trim().Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Cancels the loaded advance by sending, in mode "D", a DTO with Cancel "C", its serial, the
    ''' authority code, quote-free remarks and the cancelling user. The audit "after" value is the
    ''' sum of the three boxes, rounded with the Shared decimalCount that btnadvsav set just before.
    ''' </summary>
    Private Function DeleteAdvanceEntry() As Boolean

        RunScript("PreventText();dateload();")
        Dim OPAdvanceDto As New OPAdvanceDto
        Dim ApplogDto As New ApplogDto
        Dim RefundAmt As Decimal
        Dim totalAmount As Double
        totalAmount = Convert.ToDouble(IIf(txtCashAmt.Value <> "", txtCashAmt.Value, 0)) + Convert.ToDouble(IIf(txtChequeDDAmt.Value <> "", txtChequeDDAmt.Value, 0)) + Convert.ToDouble(IIf(txtCardAmt.Value <> "", txtCardAmt.Value, 0))

        RefundAmt = FormatNumber(totalAmount, decimalCount)

        OPAdvanceDto.Cancel = "C"
        OPAdvanceDto.SLNO = hdnarslno.Value
        OPAdvanceDto.CCAuthCode = hdnauthcode.Value
        OPAdvanceDto.ARC_CANREMARKS = hdnreason.Value.Replace("'", "")
        OPAdvanceDto.ARC_CANUSCODE = Session("UserCode")
        ApplogDto.APC_MODULE = "OP"
        ApplogDto.APC_DOCNO = advno.InnerText
        _genFun.ConvertToDate(advdate.InnerText & " " & TimeOfDay.ToString("hh:mm:ss tt"), ApplogDto.APD_DOCDATE, "dd/MM/yyyy hh:mm:ss tt")
        ApplogDto.APC_TYPE = "ADVANCE"
        ApplogDto.APC_BEFORE = "CASH " & hdnapcbefore.Value
        ApplogDto.APC_ACTION = "M"
        ApplogDto.APC_AFTER = "CASH " & RefundAmt
        ApplogDto.PT_NO = txtPatientID.Text.Trim()
        ApplogDto.US_CODE = Session("UserCode").ToString()

        ApplogDto.APC_REASON = hdnreason.Value.Replace("'", "") & " Authority: " & hdnauthcode.Value.Trim()
        ApplogDto.CREATED_US_CODE = Session("UserCode").ToString()
        ApplogDto.apc_mhcode = Session("HoCode").ToString()
        ApplogDto.APC_MACHINE = _genFun.GetClientIPAddress
        ApplogDto.APC_OSUSER = Environment.UserName

        ApplogDto.APC_MODULEFROM = "WEBMODULE-" & Request("Module") & " " & AssemblyInfo.GetVersionNumber()
        OPAdvanceDto.Ip_No = hidIpNo.Value
        ' hdnedit is left at "D"; btnadvsav resets it to "E" only on the refusal paths.
        hdnedit.Value = "D"

        If OPAdvanceBLL.SaveAdvanceEntry(OPAdvanceDto, ApplogDto, hdnedit.Value).Trim().Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Postback when the payment type changes. With a patient entered, it rebinds and toggles the
    ''' bank inputs; without one, the choice goes back to the placeholder. Either way, the client
    ''' formatting and total functions are run again and keyup is triggered on the cheque and card
    ''' boxes.
    ''' </summary>
    Protected Sub ddlBankpymt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlBankpymt.SelectedIndexChanged
        If txtPatientID.Text.Trim() <> "" Then


            SelectBank()
            _genFun.RunScript(Me, "FormatValues();GetTotal()", True)
            ddlBankpymt.Focus()
        Else
            ddlBankpymt.SelectedValue = "0"
            _genFun.RunScript(Me, "FormatValues();GetTotal()", True)
        End If
        _genFun.RunScript(Me, "$('#txtChequeDDAmt,#txtCardAmt').keyup();", True)

    End Sub

    ''' <summary>
    ''' Rebinds ddlBank from the bank list on every call and puts the placeholder first. It then
    ''' shows either ddlBank or the typed bank-name box, depending on whether the type before the
    ''' comma is "B". hidType receives the whole "type,code" value.
    ''' </summary>
    Private Sub SelectBank()
        dtBank.Clear()
        dtBank = OPAdvanceBLL.GetBankDetails()
        If dtBank.Rows.Count > 0 Then
            ddlBank.DataSource = dtBank
            ddlBank.DataTextField = "Bkc_Desc"
            ddlBank.DataValueField = "Bkc_Code"
            ddlBank.DataBind()
        End If
        ddlBank.Items.Insert(0, New ListItem("--Select--", "0"))

        Dim str As String
        Dim values As String()


        str = ddlBankpymt.SelectedValue.ToString

        ':-:-:-Use String.Split to break it.
        values = str.Split(New [Char]() {","c})
        If values.Length > 0 Then

            If (values(0) = "B") Then
                ddlBank.Visible = True
                _genFun.RunScript(Me, "$('#txtBankName').removeAttr('style');$('#txtBankName').attr('style','width:97%;display:none');", True)
            Else
                ddlBank.Visible = False
                _genFun.RunScript(Me, "$('#txtBankName').removeAttr('style');$('#txtBankName').attr('style','width:97%;display:block');", True)

            End If
            hidType.Value = ddlBankpymt.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Page method that looks up the default swipe bank code for paramData("SwCode") and returns it
    ''' under "Bkc_Code"; an error returns Nothing.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetSwipeMachine(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objResult As New Dictionary(Of String, String)
        Dim advanceBll As New OPAdvanceBLL
        Dim _genFun As New GenFunction
        Dim swipeMachine As String = ""
        Try
            Dim swcode As String
            swcode = paramData("SwCode")
            swipeMachine = advanceBll.GetDefaultSwipemachine(swcode)


            objResult.Add("Bkc_Code", swipeMachine)

            Return objResult
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Page method returning the history rows and updated rows of advance _ArSlno as lists of
    ''' column-name dictionaries. Only _ArSlno and _decimalCount are used, and Val turns a
    ''' non-numeric decimal count into 0. The first two tables of the set are read, so a set with
    ''' fewer tables raises and returns Nothing.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetTransHistory(ByVal _Ppno As String, ByVal _AnLckReq As String, ByVal _ScreenCode As String, ByVal _ArSlno As String, ByVal _decimalCount As String, ByVal _Module As String, ByVal _MhCode As String) As Dictionary(Of String, Object)
        Dim objResult As New Dictionary(Of String, Object)
        Dim advanceBll As New OPAdvanceBLL
        Dim _genFun As New GenFunction
        Try
            Dim ds As DataSet = advanceBll.GetTransHistory(_ArSlno, Val(_decimalCount))
            objResult.Add("TransHistoryDetails", ToRows(ds.Tables(0)))
            objResult.Add("UpdatedRows", ToRows(ds.Tables(1)))
            Return objResult
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns each row into a dictionary keyed by column name, with DBNull converted to Nothing.
    ''' Columns A and B with row (5, DBNull) give one dictionary {A: 5, B: Nothing}.
    ''' </summary>
    Private Shared Function ToRows(ByVal dt As DataTable) As List(Of Dictionary(Of String, Object))
        Return dt.Rows.Cast(Of DataRow)().Select(Function(row) dt.Columns.Cast(Of DataColumn)().ToDictionary(Function(col) col.ColumnName, Function(col) If(IsDBNull(row(col)), Nothing, row(col)))).ToList()
    End Function

    ''' <summary>
    ''' Sets button visibility and two edit-right flags on every request. Save and delete are hidden
    ''' first when an advance is loaded, then shown again according to the OPADVANCEENTRY rights. An
    ''' opened advance shows Save if the user has Edit and Delete if the user has Delete. A new
    ''' entry shows Save if the user has Add and leaves Delete as it stands.
    ''' </summary>
    Private Sub EditDelRights()
        Dim menuBll As New MenuBLL
        Dim dt As New DataTable
        Dim userrightsdto As UserRightsDto
        Dim userrightdal As UserProfileDAL
        Dim strUnique As StringBuilder
        Dim Modname As String
        Dim rstu As String = ""
        If hdnedit.Value = "E" Then
            btDelete.Visible = False
            btSave.Visible = False
        End If
        If hdnarslno.Value <> "" Then
            btDelete.Visible = False
            btSave.Visible = False
        End If
        strUnique = New StringBuilder
        userrightsdto = New UserRightsDto
        userrightdal = New UserProfileDAL
        Modname = Request("Module")
        ' Both flags default to "N" and become "Y" when the user's menu data contains
        ' ALLOW_BILL_EDIT or ALLOW_PHAR_EDIT respectively.
        hidBillRight.Value = "N"
        hidPharmRight.Value = "N"
        dt = menuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), Modname, "S", "")
        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                If dt.Rows(i)("CMENU_UNIQUEID").ToString() = "ALLOW_BILL_EDIT" Then
                    hidBillRight.Value = "Y"
                End If
                If (dt.Rows(i)("CMENU_UNIQUEID").ToString() = "ALLOW_PHAR_EDIT") Then
                    hidPharmRight.Value = "Y"
                End If
            Next
        End If

        userrightsdto = userrightdal.GetUserRightsByUniqueid(Session("UserCode"), Modname, "OPADVANCEENTRY", Session("HoCode"))


        If hdnarslno.Value <> "" Then
            If userrightsdto.Edit = True Then
                btSave.Visible = True
            Else
                btSave.Visible = False
            End If
            If userrightsdto.Delete = True Then
                btDelete.Visible = True
            Else
                btDelete.Visible = False
            End If
        Else
            If userrightsdto.Add = True Then
                btSave.Visible = True
            Else
                btSave.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the advance history of the entered patient in a dialog.
    ''' </summary>
    Protected Sub btnTransHistory_ServerClick(sender As Object, e As EventArgs) Handles btnTransHistory.ServerClick
        Try
            ' An ID shorter than 10 characters, or an empty name label, counts as no patient
            ' selected.
            If txtPatientID.Text.Trim().Length < 10 Or ptname.InnerText.Trim().Length = 0 Then
                _genFun.RunScript(Me, "ShowError('Warning','Select patient');", True)
                txtPatientID.Focus()
            Else
                Dim dt As New DataTable
                Dim advanceBll As New OPAdvanceBLL
                dt = advanceBll.GetAdvanceHistory(txtPatientID.Text.Trim())
                ' A missing or empty history gives a warning instead of the dialog.
                If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                    rptTransHistory.DataSource = dt
                    rptTransHistory.DataBind()
                    _genFun.RunScript(Me, "ShowTransHistoryDialog();", True)
                Else
                    _genFun.RunScript(Me, "ShowError('Warning','No advance history found');", True)
                End If
            End If
        Catch ex As Exception
            _genFun.RunScript(Me, "ShowError('Error','Failed to load advance history');", True)
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
End Class
