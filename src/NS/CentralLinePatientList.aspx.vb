Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' Page that keeps a patient's list of central line entries (insertion date, removal date,
''' cancelled flag) in a repeater. The repeater's footer row acts as the entry form for both adding
''' and editing rows. Save sends every row to the business layer.
''' </summary>
Public Class NS_CentralLinePatientList
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager2 As Global.System.Web.UI.ScriptManager
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress
    ''' <summary>
    ''' Set to "E" by the EditRow command and read by the next AddItem command, which then updates
    ''' the matching row in place instead of appending a new one.
    ''' </summary>
    Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Its footer is reached as the last child control's first child. That footer holds the entry
    ''' inputs and the hidden fields carrying the item id and dates of the row being edited.
    ''' </summary>
    Protected WithEvents RptrCentLineEntry As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents updCentralPatients As Global.System.Web.UI.UpdatePanel
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnDummy As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnFill As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim _genFun As New GenFunction
    Dim flag As Int32 = 0

    ''' <summary>
    ''' On the first request the empty-table bind makes the footer render, then the stored entries
    ''' replace it. The two client scripts are registered on every request, postbacks included, so
    ''' the window setup and date pickers are reapplied each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If (Not IsPostBack) Then
            FillRepeater()
            LoadCentralLinePatientDetails()
        End If
        _genFun.RunScript(Me, "Setwindow();", False)
        _genFun.RunScript(Me, "SetDateTimePicker();", False) 'to set date time fields after postback
    End Sub

    ''' <summary>
    ''' The key combines the current second with a random number, so several blocks registered by
    ''' one page are not dropped as duplicate keys. With addScriptTag, "scrolltbl();" becomes
    ''' "$(document).ready(function() {   scrolltbl();});".
    ''' </summary>
    Private Overloads Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If (addScriptTag) Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)

    End Sub

    ''' <summary>
    ''' Binds an empty table with the same columns the item templates read, so the repeater renders
    ''' its header and footer with no data rows.
    ''' </summary>
    Private Sub FillRepeater()

        ' Fill new row in Repeater
        Dim tb As DataTable = New DataTable()
        tb.Columns.Add("Slno")
        tb.Columns.Add("ItemSlno")
        tb.Columns.Add("InsertDate")
        tb.Columns.Add("RemovalDate")
        tb.Columns.Add("Cancelled")

        RptrCentLineEntry.DataSource = tb
        RptrCentLineEntry.DataBind()
    End Sub

    ''' <summary>
    ''' The repeater has no data source on postback. Each command therefore rebuilds the table from
    ''' the hidden fields rendered in every item, then rebinds it when rows change.
    ''' </summary>
    Protected Sub RptrCentLineEntry_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles RptrCentLineEntry.ItemCommand

        Dim tb As DataTable = New DataTable()
        Dim rw As DataRow
        Dim dte As DateTime
        Dim itemCount As Int32 = 0
        Dim preItemCount As Int32 = 0

        tb.Columns.Add("Slno")
        tb.Columns.Add("ItemSlno")
        tb.Columns.Add("InsertDate")
        tb.Columns.Add("RemovalDate")
        tb.Columns.Add("Cancelled")
        tb.Columns.Add("Edited")

        Select Case e.CommandName
            Case "AddItem"
                ' Relies on the footer being the last control in the repeater.
                Dim ctrl As Control = RptrCentLineEntry.Controls(RptrCentLineEntry.Controls.Count - 1).Controls(0)

                ' A blank insertion date warns the user and returns before the table is rebuilt,
                ' so the rows currently shown stay unchanged.
                If CType(ctrl.FindControl("txtInsertDate"), HtmlControls.HtmlInputText).Value = "" Then
                    _genFun.RunScript(Me, "ShowError('Warning','Insertion date cannot be blank ');", False)
                    CType(ctrl.FindControl("txtInsertDate"), HtmlControls.HtmlInputText).Focus()
                    Exit Sub
                End If
                ctrl = Nothing

                'Store values


                tb.Clear()
                ' Copies each rendered item into a fresh row and renumbers Slno as 1, 2, 3... in
                ' display order.
                For i = 0 To RptrCentLineEntry.Items.Count - 1
                    rw = tb.NewRow()
                    itemCount = itemCount + 1
                    rw("Slno") = itemCount

                    rw("ItemSlno") = CType(RptrCentLineEntry.Items(i).FindControl("hdnItemId"), HtmlControls.HtmlInputHidden).Value

                    rw("RemovalDate") = CType(RptrCentLineEntry.Items(i).FindControl("hdnRemovalDate"), HtmlControls.HtmlInputHidden).Value
                    ' The insertion date is stored only if it parses with the given format;
                    ' otherwise that cell stays empty.
                    If _genFun.ConvertToDate(CType(RptrCentLineEntry.Items(i).FindControl("hdnInsertDate"), HtmlControls.HtmlInputHidden).Value, dte, "dd/MM/yyyy hh:mm:ss tt") Then
                        rw("InsertDate") = dte
                    End If
                    rw("Cancelled") = CType(RptrCentLineEntry.Items(i).FindControl("hdnCancelled"), HtmlControls.HtmlInputHidden).Value
                    ' Ends holding the last item's id, not the largest one. For items with ids 3,
                    ' 7, 5, a new entry gets id 6.
                    preItemCount = rw("ItemSlno")
                    tb.Rows.Add(rw)
                Next

                'Add New Value

                Dim ctrlFoot As Control = RptrCentLineEntry.Controls(RptrCentLineEntry.Controls.Count - 1).Controls(0)

                ' Updates in place only when edit mode is set and the footer's item id matches an
                ' existing row. Both conditions are always evaluated. The matched row is then
                ' flagged as edited.
                If Not tb.Select("ItemSlno='" & CType(ctrlFoot.FindControl("hidFootItemSlno"), HtmlControls.HtmlInputHidden).Value & "'").Count = 0 And hdnMode.Value = "E" Then
                    hdnMode.Value = ""
                    rw = tb.Select("ItemSlno='" & CType(ctrlFoot.FindControl("hidFootItemSlno"), HtmlControls.HtmlInputHidden).Value & "'").FirstOrDefault()
                    rw("Edited") = 1

                Else
                    ' Otherwise a new row is built with the next Slno and an id one above the last
                    ' item's id.
                    rw = tb.NewRow()

                    itemCount = itemCount + 1
                    rw("Slno") = itemCount
                    rw("Edited") = 0
                    rw("ItemSlno") = preItemCount + 1

                End If

                ' The footer's removal text and parsed insertion date overwrite the row, whether
                ' it is edited or new.
                rw("RemovalDate") = CType(ctrlFoot.FindControl("txtRemovalDate"), HtmlControls.HtmlInputText).Value
                If _genFun.ConvertToDate(CType(ctrlFoot.FindControl("txtInsertDate"), HtmlControls.HtmlInputText).Value, dte, "dd/MM/yyyy hh:mm:ss tt") Then
                    rw("InsertDate") = dte
                End If

                ' Both added and edited rows are marked not cancelled.
                rw("Cancelled") = "0"

                ' The row is appended only when the footer's item id matches no existing row. An
                ' edited row is already in the table.
                If tb.Select("ItemSlno='" & CType(ctrlFoot.FindControl("hidFootItemSlno"), HtmlControls.HtmlInputHidden).Value & "'").Count = 0 Then
                    tb.Rows.Add(rw)
                End If
                ctrlFoot = Nothing

                ' The rebound table also carries the Edited column, which FillRepeater does not
                ' create.
                tb.AcceptChanges()
                RptrCentLineEntry.DataSource = tb
                RptrCentLineEntry.DataBind()

                ViewState("Added") = "Y"

            ' Copies the chosen row's values into the footer inputs and their hidden copies
            ' without rebinding. The user changes them there and submits through AddItem.
            Case "EditRow"
                hdnMode.Value = "E"


                tb.Clear()
                For i = 0 To RptrCentLineEntry.Items.Count - 1


                    ' CommandArgument is compared with the item id as it appears in the hidden
                    ' field.
                    If e.CommandArgument = CType(RptrCentLineEntry.Items(i).FindControl("hdnItemId"), HtmlControls.HtmlInputHidden).Value Then


                        'Get Footer Control 
                        Dim CtrlFoot As Control = RptrCentLineEntry.Controls(RptrCentLineEntry.Controls.Count - 1).Controls(0)
                        ' Set Values
                        CType(CtrlFoot.FindControl("hidFootItemSlno"), HtmlControls.HtmlInputHidden).Value = CType(RptrCentLineEntry.Items(i).FindControl("hdnItemId"), HtmlControls.HtmlInputHidden).Value
                        CType(CtrlFoot.FindControl("txtInsertDate"), HtmlControls.HtmlInputText).Value = CType(RptrCentLineEntry.Items(i).FindControl("hdnInsertDate"), HtmlControls.HtmlInputHidden).Value
                        CType(CtrlFoot.FindControl("hidFootInsertDate"), HtmlControls.HtmlInputHidden).Value = CType(RptrCentLineEntry.Items(i).FindControl("hdnInsertDate"), HtmlControls.HtmlInputHidden).Value
                        CType(CtrlFoot.FindControl("txtRemovalDate"), HtmlControls.HtmlInputText).Value = CType(RptrCentLineEntry.Items(i).FindControl("hdnRemovalDate"), HtmlControls.HtmlInputHidden).Value
                        CType(CtrlFoot.FindControl("hidFootRemovalDate"), HtmlControls.HtmlInputHidden).Value = CType(RptrCentLineEntry.Items(i).FindControl("hdnRemovalDate"), HtmlControls.HtmlInputHidden).Value
                        CType(CtrlFoot.FindControl("hidFootItemCancel"), HtmlControls.HtmlInputHidden).Value = CType(RptrCentLineEntry.Items(i).FindControl("hdnCancelled"), HtmlControls.HtmlInputHidden).Value
                        CtrlFoot = Nothing
                    End If


                Next

        End Select


    End Sub

    ''' <summary>
    ''' Builds a header DTO from the query string and session and one entry per repeater item. It
    ''' passes both to the business layer and reloads the list from storage when the save succeeds.
    ''' </summary>
    Private Sub SaveDetails()
        Dim centralLineBLL As Cylaza.Sysatro.CAS.Domain.CentralLinePatientsBLL
        Dim patientDTO As Cylaza.Sysatro.CAS.Core.CentralLinePatientsDto

        Dim entry As Cylaza.Sysatro.CAS.Core.CentralLinePatientsDto
        Dim isValidated As Boolean
        Dim insDate As DateTime
        Dim remDate As DateTime

        patientDTO = New Cylaza.Sysatro.CAS.Core.CentralLinePatientsDto()
        centralLineBLL = New Cylaza.Sysatro.CAS.Domain.CentralLinePatientsBLL()

        Try
            ' Saving with no rows warns the user and moves focus to the footer's insertion date
            ' input.
            If RptrCentLineEntry.Items.Count = 0 Then
                _genFun.RunScript(Me, "ShowError('Warning','Please select date of Insertion');", False)
                DirectCast(RptrCentLineEntry.Controls(RptrCentLineEntry.Controls.Count - 1).Controls(0).FindControl("txtInsertDate"), HtmlControls.HtmlInputText).Focus()
                Exit Sub
            End If

            ' If Pt_No or IpNo is missing from the query string, ToString throws. The catch block
            ' then logs it and shows the generic save error.
            patientDTO.PtNo = Request("Pt_No").ToString
            patientDTO.IpNo = Request("IpNo").ToString
            patientDTO.MhCode = Session("HoCode")
            patientDTO.UsCode = Session("UserCode")
            patientDTO.DoCode = Request("DoCode")
            patientDTO.CallFrom = Request("Form")

            Dim lstEntries As List(Of CentralLinePatientsDto) = New List(Of CentralLinePatientsDto)

            For i = 0 To RptrCentLineEntry.Items.Count - 1
                entry = New CentralLinePatientsDto

                entry.SerialNo = CType(RptrCentLineEntry.Items(i).FindControl("hdnItemId"), HtmlControls.HtmlInputHidden).Value
                ' An unparsable insertion date leaves the entry's default value. An unparsable or
                ' blank removal date becomes DateTime.MinValue.
                If _genFun.ConvertToDate(CType(RptrCentLineEntry.Items(i).FindControl("hdnInsertDate"), HtmlControls.HtmlInputHidden).Value, insDate, "dd/MM/yyyy hh:mm:ss tt") Then
                    entry.InsertDate = insDate
                End If
                If _genFun.ConvertToDate(CType(RptrCentLineEntry.Items(i).FindControl("hdnRemovalDate"), HtmlControls.HtmlInputHidden).Value, remDate, "dd/MM/yyyy hh:mm:ss tt") Then
                    entry.RemoveDate = remDate
                Else
                    entry.RemoveDate = DateTime.MinValue
                End If
                lstEntries.Add(entry)
            Next

            ' The business layer reports success as a Boolean; only True triggers the reload.
            isValidated = centralLineBLL.SaveCentralLinePatientDetails(patientDTO, lstEntries)

            If isValidated = True Then
                _genFun.RunScript(Me, "ShowError('Info','Data Saved');", False)
                LoadCentralLinePatientDetails()
            Else
                _genFun.RunScript(Me, "ShowError('Error','Error while saving data');", False)

            End If

        Catch ex As Exception
            ' Logs the method name, message and request URL, then tells the user the save failed.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','Error while saving data');", False)
        End Try

    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveDetails()

    End Sub

    ''' <summary>
    ''' The window is closed by registering a client script rather than by a redirect.
    ''' </summary>
    Protected Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        _genFun.RunScript(Me, "window.close();", False)
    End Sub

    ''' <summary>
    ''' Loads the stored entries for the Pt_No, IpNo and Form query values and binds them. It then
    ''' registers a table scroll script wrapped in a document-ready handler.
    ''' </summary>
    Private Sub LoadCentralLinePatientDetails()
        Dim centralLineBLL As New Cylaza.Sysatro.CAS.Domain.CentralLinePatientsBLL
        Dim dt As New DataTable
        Try
            dt = centralLineBLL.LoadCentralLinePatientDetails(Request("Pt_No"), Request("IpNo"), Request("Form"))
            RptrCentLineEntry.DataSource = dt
            RptrCentLineEntry.DataBind()
            RunScript("scrolltbl();", True)


        Catch ex As Exception
            ' Failures are only logged, so the repeater keeps whatever it was bound to before.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub


End Class
