Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Reflection.MethodInfo
Imports System.Reflection.MethodBase
Imports System.Web.HttpContext

Partial Public Class CareDesk_PendingERMedicines
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Data is bound only on the first request. On a postback the repeaters are rebuilt from view
    ''' state, so btSave_Click reads the times and checkboxes the user entered instead of freshly
    ''' loaded rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            LoadMedication()
        End If
    End Sub


    ''' <summary>
    ''' Fn to load medication
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadMedication()

        Dim dtERDataTable As Data.DataTable

        ' Both repeaters are filled from one consultation key by the same loader, called twice
        ' with a different flag.
        Dim objPrescriptionBLL As New PrescriptionBLL
        Try
            Dim objOpConsultBLL As New OpConsultBLL
            ' The consultation is found from the VisitNo, pt_no and DoCode request values. If none
            ' is returned, reading OpnKey throws, and the Catch below logs it and shows the error
            ' message.
            Dim objDto As OpConsultDto = objOpConsultBLL.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")
            ' Rows loaded with the "Y" flag become the editable list that btSave_Click walks
            ' through.
            dtERDataTable = objPrescriptionBLL.LoadGivenERMedication(objDto.OpnKey, "Y", "", "")
            ' Both branches bind the same table. An empty result still binds, which clears
            ' rptItemSelection so that btSave_Click sees zero items and stops with its warning.
            If dtERDataTable.Rows.Count > 0 Then
                rptItemSelection.DataSource = dtERDataTable
                rptItemSelection.DataBind()
            Else

                rptItemSelection.DataSource = dtERDataTable
                rptItemSelection.DataBind()
            End If

            ' Rows loaded with the "N" flag go to the read-only list. It is bound only when rows
            ' exist, so an empty result leaves whatever that repeater already held.
            dtERDataTable = objPrescriptionBLL.LoadGivenERMedication(objDto.OpnKey, "N", "", "")
            If dtERDataTable.Rows.Count > 0 Then


                rptGivenERMedicine.DataSource = dtERDataTable
                rptGivenERMedicine.DataBind()

            End If
        Catch ex As Exception
            Dim objGenFunction As New GenFunction

            ' The log entry holds the method name, the exception message and the raw request URL.
            ' The user sees only the generic message below.
            objGenFunction.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + _
                                           HttpContext.Current.Request.RawUrl, ex, "", "")

            objGenFunction.RunScript(Me, "ShowError('Error','Failed to load ER given medication.');", False)

        End Try


    End Sub

    ''' <summary>
    ''' Handles Save click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btSave.Click

        Dim objERMedicationDto As ERMedicationDto
        Dim objERMedicationViewList As List(Of ERMedicationDto)
        Dim objPrescriptionBLL As New PrescriptionBLL
        Dim hasValueToSave As Boolean = False
        Dim objOpConsultBLL As New OpConsultBLL
        objERMedicationViewList = New List(Of ERMedicationDto)
        Dim objGenfunction As New GenFunction
        Dim objDto As OpConsultDto

        Try


            ' The consultation is fetched again here so each saved row carries the current OpnKey.
            objDto = objOpConsultBLL.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")

            ' When there are no rows, the user gets a warning and the time picker script is
            ' re-run. Each exit path in this handler re-runs that script.
            If rptItemSelection.Items.Count = 0 Then
                objGenfunction.RunScript(Me, "ShowError('Warning','There is no data to save');", False)
                objGenfunction.RunScript(Me, "SetTimePicker(); ", False)
                Exit Sub
            End If
            With rptItemSelection
                ' One DTO is built for every repeater row, so rows the user left alone are still
                ' sent to the save.
                For iCount As Integer = 0 To .Items.Count - 1

                    objERMedicationDto = New ERMedicationDto


                    objERMedicationDto.PatientNo = Request("pt_no")
                    objERMedicationDto.OpnKey = objDto.OpnKey
                    objERMedicationDto.USCode = CType(Session("UserCode"), String)
                    ' The serial number comes from a hidden field. A non-numeric value makes the
                    ' Long conversion throw, which lands in the Catch.
                    objERMedicationDto.SlNo = CType(DirectCast(.Items(iCount).FindControl("hidItemSlno"), HtmlControls.HtmlInputHidden).Value, Long)
                    ' A row with a time typed in must also be checked. Otherwise the whole save
                    ' stops at that row and nothing is saved, including rows already validated.
                    If DirectCast(.Items(iCount).FindControl("txtGivenTime"), HtmlControls.HtmlInputText).Value <> "" Then
                        If DirectCast(.Items(iCount).FindControl("chkchecked"), HtmlControls.HtmlInputCheckBox).Checked = False Then
                            objGenfunction.RunScript(Me, "ShowError('Error','Should be checked before enter given time');", False)
                            DirectCast(.Items(iCount).FindControl("chkchecked"), HtmlControls.HtmlInputCheckBox).Focus()
                            Exit Sub
                        End If
                        ' The text is read with the pattern day/month/year, 12-hour clock and
                        ' AM/PM marker. The check below then reads the result from GivenTime.
                        objGenfunction.ConvertToDate(DirectCast(.Items(iCount).FindControl("txtGivenTime"), HtmlControls.HtmlInputText).Value, objERMedicationDto.GivenTime, "dd/MM/yyyy hh:mm tt")

                        ' A given time later than the server's current time rejects the save and
                        ' puts focus on that row's time box.
                        If (objERMedicationDto.GivenTime > Date.Now) Then
                            objGenfunction.RunScript(Me, "ShowError('Error','You cannot enter future date');", False)
                            DirectCast(.Items(iCount).FindControl("txtGivenTime"), HtmlControls.HtmlInputText).Focus()
                            Exit Sub
                        End If

                        objERMedicationDto.GivenBY = CType(Session("UserCode"), String)
                        hasValueToSave = True



                    Else
                        ' A checked row with no time entered is stamped with the current server
                        ' time and the current user.
                        If DirectCast(.Items(iCount).FindControl("chkchecked"), HtmlControls.HtmlInputCheckBox).Checked Then

                            objERMedicationDto.GivenTime = Date.Now
                            objERMedicationDto.GivenBY = CType(Session("UserCode"), String)
                            hasValueToSave = True
                        Else
                            ' An unchecked row with no time still goes into the list, with no time
                            ' and an empty GivenBY.
                            objERMedicationDto.GivenTime = Nothing
                            objERMedicationDto.GivenBY = ""

                        End If
                    End If

                    ' CheckedBy is the session user code when the box is ticked and an empty
                    ' string otherwise.
                    objERMedicationDto.CheckedBy = IIf(DirectCast(.Items(iCount).FindControl("chkchecked"), HtmlControls.HtmlInputCheckBox).Checked, Session("UserCode"), "")
                    objERMedicationViewList.Add(objERMedicationDto)
                Next

            End With
            ' The flag is set only by a row that is checked, because a typed time without a check
            ' already exited. For example, with three rows and only the second checked, all three
            ' DTOs are sent.
            If hasValueToSave Then


                objPrescriptionBLL.SaveERGivenMedication(objERMedicationViewList, "")
                ' The lists are reloaded after saving so both repeaters show the stored state.
                LoadMedication()

                objGenfunction.RunScript(Me, "ShowSuccess().delay(8000);", True)
                objGenfunction.RunScript(Me, "SetTimePicker(); ", False)
            Else

                objGenfunction.RunScript(Me, "ShowError('Warning','Select atleast one data to save');", False)
                objGenfunction.RunScript(Me, "SetTimePicker(); ", False)
            End If


        Catch ex As Exception
            objGenfunction.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + _
                                           HttpContext.Current.Request.RawUrl, ex, "", "")
            objGenfunction.RunScript(Me, "ShowError('Error','Failed to save ER given medication.');", False)

        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Fills each editable row from its hidden fields as rptItemSelection is bound.
    ''' </summary>
    Protected Sub rptItemSelection_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles rptItemSelection.ItemDataBound
        Try


            ' Only data rows are handled. Header, footer and separator templates do not have these
            ' controls.
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
                ' A row that already has a giver shows its stored time in the editable box.
                If Not String.IsNullOrEmpty(DirectCast(e.Item.FindControl("hidGivenBY"), HtmlControls.HtmlInputHidden).Value) Then
                    DirectCast(e.Item.FindControl("txtGivenTime"), HtmlControls.HtmlInputText).Value = DirectCast(e.Item.FindControl("hidGivenTime"), HtmlControls.HtmlInputHidden).Value
                End If
                ' Any non-empty hidChecked value pre-ticks the row's checkbox.
                If Not String.IsNullOrEmpty(DirectCast(e.Item.FindControl("hidChecked"), HtmlControls.HtmlInputHidden).Value) Then
                    DirectCast(e.Item.FindControl("chkchecked"), HtmlControls.HtmlInputCheckBox).Checked = True
                End If

            End If
        Catch ex As Exception
            ' Errors here are only logged. The row keeps its default values and no message is
            ' shown.
            Dim objGenFunction As New GenFunction

            objGenFunction.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + _
                                           HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Turns the stored giver code of each read-only row into a display name as rptGivenERMedicine
    ''' is bound.
    ''' </summary>
    Protected Sub rptGivenERMedicine_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles rptGivenERMedicine.ItemDataBound
        Try


            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
                Dim objUserProfileBLL As New UserProfileBLL
                Dim dtDataTable As DataTable
                ' Quotes in the user code are doubled before it goes into the filter text. The
                ' short name is taken from the first returned row.
                If Not String.IsNullOrEmpty(DirectCast(e.Item.FindControl("hidGivenBY"), HtmlControls.HtmlInputHidden).Value) Then
                    dtDataTable = objUserProfileBLL.GetDatatable("A.US_CODE ='" + DirectCast(e.Item.FindControl("hidGivenBY"), HtmlControls.HtmlInputHidden).Value.Replace("'", "''") + "'")
                    ' If no user matches, Rows(0) throws. The Catch then logs the error and the
                    ' label keeps its template text.
                    DirectCast(e.Item.FindControl("lblGivenBy"), Label).Text = dtDataTable.Rows(0)("UserShortName").ToString
                End If
                If Not String.IsNullOrEmpty(DirectCast(e.Item.FindControl("hidChecked"), HtmlControls.HtmlInputHidden).Value) Then
                End If

            End If
        Catch ex As Exception
            ' As in the other row handler, a failure is only logged and binding continues with the
            ' next row.
            Dim objGenFunction As New GenFunction

            objGenFunction.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + _
                                           HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
End Class
