' Shows a portal user's online payment history for the past year in a repeater, filtered by
' hospital, linked patient and payment status. On first load it fills the three filter lists and
' then binds the repeater. Each filter change rebinds the repeater through FillRepeater, which
' reads all three lists. Every load also records in view state whether the first retrieved
' hospital is a central one.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Linq

Partial Class PP_PaymentHistory
    Inherits System.Web.UI.Page

    Dim _genFun As New GenFunction


    ''' <summary>
    ''' Page-level criteria used by Page_Load, which clears it first so no earlier conditions apply
    ''' to the hospital lookup.
    ''' </summary>
    Dim _Criteria As New Criteria

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _genFun.CheckPortalSession()
        If Not IsPostBack Then
            FillHospital()
            FillPatient()
            ' Status values 0, 1 and 2 are turned back into "All", "Success" and "Failed" by
            ' FillRepeater.
            cmbStatus.Items.Add(New ListItem("All", 0))
            cmbStatus.Items.Add(New ListItem("Success", 1))
            cmbStatus.Items.Add(New ListItem("Failed", 2))
            cmbStatus.SelectedIndex = 0
            FillRepeater()
        End If
        _Criteria.Clear()
        Dim _ho As HospitalDto = (New HospitalBLL()).Retrieve(_Criteria).ElementAtOrDefault(0)
        ' The flag is only ever set to "Y" here, never removed, so a page that once saw a central
        ' hospital keeps it in view state.
        If _ho.CentralHospital = True Then
            ViewState("_CentralHospital") = "Y"
        End If
    End Sub

    Private Sub FillHospital()
        Dim _HospitalBLL As New HospitalBLL()
        Dim _MultiHospitalBLL As New MultiHospitalBLL()
        Dim _criteria As New Criteria
        Dim _HospitalDto As New HospitalDto

        ' Retrieved with the criteria still empty, before the "Active" condition is added, so the
        ' preselected hospital comes from the unfiltered result.
        _HospitalDto = _HospitalBLL.Retrieve(_criteria).ElementAtOrDefault(0)

        _criteria.Add("Active", "=", "Y", "")

        cmbHospital.DataSource = _MultiHospitalBLL.RetrieveAsDt(_criteria)
        cmbHospital.DataTextField = "MultiHospitalName"
        cmbHospital.DataValueField = "MH_Code"
        cmbHospital.DataBind()

        cmbHospital.SelectedValue = _HospitalDto.HospitalCode

        ' With exactly one active hospital the picker is hidden, since there is nothing to choose.
        If _MultiHospitalBLL.RetrieveAsDt(_criteria).Rows.Count = 1 Then
            divHospital.Style.Add("display", "none")
        Else
            divHospital.Style.Remove("display")
        End If

    End Sub

    Private Sub FillPatient()
        Try
            Dim ioUserBLL As New PortalUserBLL
            Dim dt As New DataTable
            dt = ioUserBLL.GetLinkedPatients(Session("PortalUserCode"))

            If dt.Rows.Count > 0 Then
                ' Only links marked active (PPN_ACTIVE=1) are offered in the patient list.
                Dim dtActive As DataTable = dt.Select("PPN_ACTIVE=1").CopyToDataTable()

                cmbPatient.DataSource = dtActive
                cmbPatient.DataTextField = "PatientName"
                cmbPatient.DataValueField = "PT_NO"
                cmbPatient.DataBind()


                ' Index 0 is this "All" entry, which FillRepeater turns into an empty patient
                ' number, meaning no patient filter.
                cmbPatient.Items.Insert(0, New ListItem("All", "All"))
                cmbPatient.SelectedIndex = 0
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Public Sub FillRepeater()
        Dim strSort As String = ""
        Try

            Dim PatientNo As String = ""
            Dim HoCode As String = ""
            Dim Status As String = ""
            Dim dtPaymentHistory As DataTable

            If cmbPatient.SelectedIndex = 0 Then
                PatientNo = ""
            Else
                PatientNo = cmbPatient.SelectedValue
            End If

            If cmbHospital.SelectedIndex >= 0 Then
                HoCode = cmbHospital.SelectedValue
            End If

            ' When no hospital is selected or its value is blank, the hospital code stored in the
            ' session is used instead.
            If HoCode.Trim.Length = 0 Then
                HoCode = Session("HoCode")
            End If

            ' Index 0 is "All". Otherwise, value 1 gives "Success" and value 2 gives "Failed".
            If cmbStatus.SelectedIndex > 0 Then

                If cmbStatus.SelectedValue = 1 Then
                    Status = "Success"
                ElseIf cmbStatus.SelectedValue = 2 Then
                    Status = "Failed"
                Else
                    Status = "All"
                End If

            Else
                Status = "All"
            End If

            ' The date range runs from the same day one year ago through today, so older payments
            ' never appear.
            dtPaymentHistory = (New OnlinePaymentBLL()).GetPaymentHistory(Session("PortalUserCode"), PatientNo, HoCode, DateTime.Today.AddYears(-1), DateTime.Today, "", Status)

            rptList.DataSource = dtPaymentHistory
            rptList.DataBind()

            If dtPaymentHistory.Rows.Count > 0 Then
                divNoData.Visible = False
            Else
                divNoData.InnerText = "No payment history !"
                divNoData.Visible = True
            End If
        Catch ex As Exception
            ' Errors replace the list with a message and are logged rather than shown.
            divNoData.InnerText = "Error occured, Try again later."
            divNoData.Visible = True
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Each filter's change handler only rebinds the repeater, so all three filters always apply
    ''' together.
    ''' </summary>
    Protected Sub cmbStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStatus.SelectedIndexChanged
        FillRepeater()
    End Sub

    Protected Sub cmbHospital_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbHospital.SelectedIndexChanged
        FillRepeater()
    End Sub

    Protected Sub cmbPatient_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPatient.SelectedIndexChanged
        FillRepeater()
    End Sub

End Class
