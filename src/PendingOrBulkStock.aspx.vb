' Maintains opening and bulk blood-bag stock entries: a grid lists stored stock headers, and an
' entry panel collects one header plus a list of bags. Bag lines live only in the rptItemSelection
' repeater. Each add or delete command rebuilds a DataTable from every item's hidden fields,
' changes it and rebinds, while the repeater's footer row serves as the form for adding or editing
' one line. Deleting flags a line and hides it instead of dropping it, and saving sends every line
' with its edit, save and remove flags to BloodBankBLL. initializeData must run first because it
' sets the session flag the repeater handlers read, and hidEditval carries the stock ID being
' edited between postbacks.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class BloodBank_PendingOrBulkStock
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared helper used to parse date text in AddRow and in the save, and to log errors in
    ''' btnAddNew; the other methods create their own GenFunction instances.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' Setup runs only on the first request; later postbacks keep control state through ViewState.
    ''' Both client scripts are registered on every request because a registered script block is
    ''' emitted only in the response that registers it.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.Page.IsPostBack = False Then
            initializeData()
            LoadMandatoryFields()
            Dim bloodBankBll As New BloodBankBLL
            Dim BloodBankParamSetingDTO As New BloodBankParamSetingDTO
            ' Settings are read for the trimmed Session HoCode, the same value every BLL call on
            ' this page passes; the bag generation type is copied to a hidden field so client
            ' script can read it.
            BloodBankParamSetingDTO = bloodBankBll.GetBloodBankParaMeterSettings(Trim(Session("HoCode")))
            With BloodBankParamSetingDTO
                hidbaggentype.Value = .BagGenerationType
            End With
        End If
        RunScript("loadTabs();", True)
        RunScript("BleedDateCalender();")
    End Sub
    ''' <summary>
    ''' Resets the entry panel to a new-entry state and refills the grid with all bulk stocks,
    ''' passing empty filters and Nothing for the date. It must run before any repeater command or
    ''' save, because those call ToString on Session("statusBaseControl"), which this sets to an
    ''' empty string.
    ''' </summary>
    Public Sub initializeData()
        Try
            Dim bloodBankBll As New BloodBankBLL
            Dim dtbBulk As New DataTable
            Dim genFn As New GenFunction

            Session("statusBaseControl") = ""
            ' Binds an empty list so the repeater shows only its footer entry row.
            FillRepeater()

            ' The entry date defaults to today in dd/MM/yyyy form, the same format
            ' btnRegistration_ServerClick parses back into the header.
            txtEntryDate.Value = genFn.GetDateString(Date.Now, "dd/MM/yyyy")
            ' An empty hidEditval marks the next save as a new stock entry rather than an update
            ' of a stored one.
            hidEditval.Value = ""
            SPANactiveMSG.InnerText = ""
            SPANactiveMSG.Visible = False
            dtbBulk = bloodBankBll.RetrieveBulkStocks("", Nothing, "", "", Trim(Session("HoCode")))
            If dtbBulk.Rows.Count > 0 Then
                ' A serial column is inserted at position 0 and numbered from 1, so three returned
                ' rows show 1, 2 and 3.
                dtbBulk.Columns.Add("SLNO").SetOrdinal(0)
                For i As Integer = 0 To dtbBulk.Rows.Count - 1
                    dtbBulk.Rows(i)("SLNO") = i + 1
                Next
                ' hidHeight is filled on the client; Val turns it into a page size, so "15" gives
                ' 15 rows per page, while empty text (Val gives 0) or "1" keeps the grid's current
                ' page size.
                If Val(hidHeight.Value) > 1 Then
                    grdSearchDetails.PageSize = Val(hidHeight.Value)
                End If
                grdSearchDetails.DataSource = dtbBulk
                grdSearchDetails.DataBind()
            Else
                ' With no rows the grid is bound to Nothing so it renders empty instead of keeping
                ' earlier rows.
                grdSearchDetails.DataSource = Nothing
                grdSearchDetails.DataBind()
            End If
        Catch ex As Exception
            ' Failures are only logged; controls keep whatever state was set before the exception.
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds an empty table with the 21 columns the repeater template binds, so the footer entry
    ''' row renders with no bag lines. The column list must match the one
    ''' rptItemSelection_ItemCommand builds, because both feed the same item template. Returns True
    ''' on success and False after logging an exception.
    ''' </summary>
    Private Function FillRepeater() As Boolean
        Try
            Dim dtbFoot As New DataTable
            dtbFoot.Columns.Add("SLno")
            dtbFoot.Columns.Add("BloodGroupCode")
            dtbFoot.Columns.Add("BloodGroupName")
            dtbFoot.Columns.Add("ComponentName")
            dtbFoot.Columns.Add("ComponentCode")
            dtbFoot.Columns.Add("TypeName")
            dtbFoot.Columns.Add("TypeCode")
            dtbFoot.Columns.Add("BagNo")
            dtbFoot.Columns.Add("SegmentNo")
            dtbFoot.Columns.Add("LotNo")
            dtbFoot.Columns.Add("BloodVolume")
            dtbFoot.Columns.Add("ScreenStatus")
            dtbFoot.Columns.Add("ExpiryDate")
            dtbFoot.Columns.Add("ExpiryPeriodDays")
            dtbFoot.Columns.Add("RackName")
            dtbFoot.Columns.Add("RackCode")
            dtbFoot.Columns.Add("Remarks")
            dtbFoot.Columns.Add("BleededDate")
            dtbFoot.Columns.Add("EditMode")
            dtbFoot.Columns.Add("RemoveMode")
            dtbFoot.Columns.Add("SaveMode")
            rptItemSelection.DataSource = dtbFoot
            rptItemSelection.DataBind()
            Return True
        Catch ex As Exception
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When addScriptTag is True the script is wrapped in $(document).ready so it waits for the
    ''' DOM; the script tags themselves come from the final True passed to
    ''' RegisterClientScriptBlock.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' ScriptManager keeps only the first block registered with a given type and key, and a
        ' single response registers many scripts, so the key joins the current second with
        ' Rnd(1500), the next value of VB's random sequence, to make repeats within one second
        ' unlikely.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)

    End Sub
    ''' <summary>
    ''' Handles the repeater's AddRow, DeleteRow and EditRow commands. The repeater keeps no
    ''' DataSource across postbacks, so AddRow and DeleteRow rebuild the list from the hidden fields
    ''' in each item, change the rebuilt table and rebind it. EditRow instead copies one line into
    ''' the footer controls and leaves the bound list as it is.
    ''' </summary>
    Protected Sub rptItemSelection_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptItemSelection.ItemCommand
        Try
            Dim dtbFoot As New DataTable
            Dim dtr As DataRow = Nothing
            Dim rowCount As Integer = 0
            Dim ReadOnlyMode As Boolean = False

            ' Same column schema as FillRepeater; every name must match what the item template
            ' binds to its hidden fields.
            dtbFoot.Columns.Add("SLno")
            dtbFoot.Columns.Add("BloodGroupCode")
            dtbFoot.Columns.Add("BloodGroupName")
            dtbFoot.Columns.Add("ComponentName")
            dtbFoot.Columns.Add("ComponentCode")
            dtbFoot.Columns.Add("TypeName")
            dtbFoot.Columns.Add("TypeCode")
            dtbFoot.Columns.Add("BagNo")
            dtbFoot.Columns.Add("SegmentNo")
            dtbFoot.Columns.Add("LotNo")
            dtbFoot.Columns.Add("BloodVolume")
            dtbFoot.Columns.Add("ScreenStatus")
            dtbFoot.Columns.Add("ExpiryDate")
            dtbFoot.Columns.Add("ExpiryPeriodDays")
            dtbFoot.Columns.Add("RackName")
            dtbFoot.Columns.Add("RackCode")
            dtbFoot.Columns.Add("Remarks")
            dtbFoot.Columns.Add("BleededDate")
            dtbFoot.Columns.Add("EditMode")
            dtbFoot.Columns.Add("RemoveMode")
            dtbFoot.Columns.Add("SaveMode")


            ' Cleared on every command and set to Y only after AddRow has bound the new or updated
            ' line.
            ViewState("Added") = ""

            ' Calling ToString here needs Session("statusBaseControl") to exist, which
            ' initializeData ensures on the first load.
            If Session("statusBaseControl").ToString = "disabled" Then
                ReadOnlyMode = True
            End If

            Select Case e.CommandName

                ' Validates the footer entry, then either updates the line being edited or appends
                ' a new one. Each failed check shows a message, focuses the field and exits before
                ' the list is touched, so the footer keeps what the user typed.
                Case "AddRow"
                    Dim bloodBankBll As New BloodBankBLL
                    Dim barcodeBagNum As String = ""

                    ' The footer is the last control of the repeater, and its first child is the
                    ' naming container in which FindControl finds the entry fields.
                    With rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                        ' The category letter becomes the suffix of the final bag number: bag 1234
                        ' with category O gives 1234-D, and with B gives 1234-B, the same form the
                        ' save builds.
                        If DRPcategory.SelectedValue = "O" Then
                            barcodeBagNum = "D"
                        ElseIf DRPcategory.SelectedValue = "B" Then
                            barcodeBagNum = "B"
                        End If
                        Dim finalBagNumber As String = ""
                        finalBagNumber = CType(.FindControl("txtComponentBagNo"), TextBox).Text & "-" & barcodeBagNum
                        ' A stored line that EditRow loaded has its bag number locked: its own bag is
                        ' stored, so neither existence check applies to it.
                        If CType(.FindControl("txtComponentBagNo"), TextBox).Enabled AndAlso bloodBankBll.checkFinalbagnumberExist(finalBagNumber) = True Then
                            RunScript("ShowError('Error','Bag Already Exist');", False)
                            .FindControl("txtComponentBagNo").Focus()
                            Exit Sub
                        End If
                        ' After the existence check, fields are checked in this order: blood
                        ' group, component, type, bag number, segment, lot, volume, expiry and
                        ' rack. Only the first failure is reported.
                        If CType(.FindControl("txtBloodGroupName"), TextBox).Text = "" Then
                            RunScript("ShowError('Warning','Please select any blood group');", False)
                            .FindControl("txtBloodGroupName").Focus()
                            Exit Sub
                        End If
                        If CType(.FindControl("txtComponentName"), TextBox).Text = "" Then
                            RunScript("ShowError('Warning','Please select component');", False)
                            .FindControl("txtComponentName").Focus()
                            Exit Sub
                        Else
                            ' Type is required only when the trimmed component text is exactly
                            ' RBC; the save likewise sends a type code only for RBC lines, though
                            ' it compares without regard to case.
                            If CType(.FindControl("txtComponentName"), TextBox).Text.Trim = "RBC" Then
                                If CType(.FindControl("txtTypeName"), TextBox).Text = "" Then
                                    RunScript("ShowError('Warning','Please select type');", False)
                                    .FindControl("txtTypeName").Focus()
                                    Exit Sub
                                End If
                            End If
                        End If
                        If CType(.FindControl("txtComponentBagNo"), TextBox).Text = "" Then
                            RunScript("ShowError('Warning',' Please enter Bag#');", False)
                            .FindControl("txtComponentBagNo").Focus()
                            Exit Sub
                        ElseIf CType(.FindControl("txtComponentBagNo"), TextBox).Enabled Then
                            Dim bag As New Object
                            bag = New BloodBankBLL().ConfirmWhetherBagNumExists(CType(.FindControl("txtComponentBagNo"), TextBox).Text.Trim, "cb", "")
                            If Len(bag.ToString.Trim) > 0 Then
                                If bag.ToString.Trim = "Y" Then
                                    RunScript("ShowError('Warning','Entered Bag Number Already Exists');", False)
                                    .FindControl("txtComponentBagNo").Focus()
                                    Exit Sub
                                End If
                            End If
                        End If
                        If CType(.FindControl("txtSegmentNo"), TextBox).Text = "" Then
                            RunScript("ShowError('Warning',' Please enter Segment#');", False)
                            .FindControl("txtSegmentNo").Focus()
                            Exit Sub
                        End If

                        If CType(.FindControl("txtLotNo"), TextBox).Text = "" Then
                            RunScript("ShowError('Warning',' Please enter Lot#');", False)
                            .FindControl("txtLotNo").Focus()
                            Exit Sub
                        End If
                        If CType(.FindControl("txtComponentBloodVolume"), TextBox).Text = "" Then
                            RunScript("ShowError('Warning','Please enter blood volume');", False)
                            .FindControl("txtComponentBloodVolume").Focus()
                            Exit Sub
                        End If

                        ' A zero volume also empties the textbox, so the user must enter the
                        ' volume again.
                        If CType(.FindControl("txtComponentBloodVolume"), TextBox).Text = "0" Then
                            RunScript("ShowError('Warning',' Blood volume cannot be zero');", False)
                            .FindControl("txtComponentBloodVolume").Focus()
                            CType(.FindControl("txtComponentBloodVolume"), TextBox).Text = ""
                            Exit Sub
                        End If

                        If CType(.FindControl("txtComponentExpiryDate"), HtmlInputText).Value = "" Then
                            RunScript("ShowError('Warning','Expiry date cannot be blank');", False)
                            .FindControl("txtComponentExpiryDate").Focus()
                            Exit Sub
                        Else
                            If CType(.FindControl("txtComponentExpiryDate"), HtmlInputText).Value <> "" Then
                                Dim ExpDate As Date
                                ' The expiry is parsed as dd/MM/yyyy and compared with today in
                                ' whole days: an expiry tomorrow gives 1 and passes, while today
                                ' gives 0 and is rejected like any earlier date.
                                _genFun.ConvertToDate(CType(.FindControl("txtComponentExpiryDate"), HtmlInputText).Value, ExpDate, "dd/MM/yyyy")
                                Dim DateDiff As Long = DateAndTime.DateDiff(DateInterval.Day, DateAndTime.Today, ExpDate)
                                If DateDiff <= 0 Then
                                    RunScript("ShowError('Warning','Expiry date cannot be less than today');", False)
                                    .FindControl("txtComponentExpiryDate").Focus()
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' Rack is optional unless the mandatory-field table that
                        ' LoadMandatoryFields kept in ViewState lists BB_Rack for the
                        ' ENTERBLEEDINGDETAILS screen.
                        If CType(.FindControl("txtComponentRack"), TextBox).Text.Trim = "" Then
                            If Not IsNothing(ViewState("Mandatory")) Then
                                Dim dtb As DataTable = CType(ViewState("Mandatory"), DataTable)
                                If dtb.Select("[MDC_SCREEN]='ENTERBLEEDINGDETAILS' AND [MDC_FIELD]='BB_Rack'").Count > 0 Then
                                    RunScript("ShowError('Warning','Please enter Rack#');", False)
                                    .FindControl("txtComponentRack").Focus()
                                    Exit Sub
                                End If
                            End If
                            ' Reached only when a blank rack is allowed; reloading refreshes
                            ' ViewState("Mandatory") and registers the script that sets or removes
                            ' the Mandatory class on the rack box again for this response.
                            LoadMandatoryFields()

                        End If
                    End With
                    ' Rebuilds the current list from the hidden fields of every item and renumbers
                    ' SLno 1 to n in item order. Lines flagged as removed are carried along
                    ' unchanged, so their flags still reach the save.
                    With rptItemSelection
                        dtbFoot.Clear()
                        For i As Integer = 0 To .Items.Count - 1
                            dtr = dtbFoot.NewRow
                            rowCount = rowCount + 1
                            dtr("SLno") = rowCount
                            dtr("BloodGroupCode") = CType(.Items(i).FindControl("hidBloodGroupCode"), HtmlInputHidden).Value
                            dtr("BloodGroupName") = CType(.Items(i).FindControl("hidBloodGroupName"), HtmlInputHidden).Value
                            dtr("ComponentCode") = CType(.Items(i).FindControl("hidComponentCode"), HtmlInputHidden).Value
                            dtr("ComponentName") = CType(.Items(i).FindControl("hidComponentName"), HtmlInputHidden).Value
                            dtr("TypeCode") = CType(.Items(i).FindControl("hidTypeCode"), HtmlInputHidden).Value
                            dtr("TypeName") = CType(.Items(i).FindControl("hidTypeName"), HtmlInputHidden).Value
                            dtr("BagNo") = CType(.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                            dtr("SegmentNo") = CType(.Items(i).FindControl("hidSegmentNo"), HtmlInputHidden).Value
                            dtr("LotNo") = CType(.Items(i).FindControl("hidLotNo"), HtmlInputHidden).Value
                            ' Val keeps the numeric value of the stored volume, so "450" stays 450
                            ' and empty text becomes 0.
                            dtr("BloodVolume") = Val(CType(.Items(i).FindControl("hidBloodVolume"), HtmlInputHidden).Value)
                            dtr("ScreenStatus") = CType(.Items(i).FindControl("hidScreenStatus"), HtmlInputHidden).Value
                            dtr("ExpiryDate") = CType(.Items(i).FindControl("hidExpiryDate"), HtmlInputHidden).Value
                            dtr("ExpiryPeriodDays") = CType(.Items(i).FindControl("hidExpiryPeriodDays"), HtmlInputHidden).Value
                            dtr("RackCode") = CType(.Items(i).FindControl("hidRackCode"), HtmlInputHidden).Value
                            dtr("RackName") = CType(.Items(i).FindControl("hidRackName"), HtmlInputHidden).Value
                            dtr("Remarks") = CType(.Items(i).FindControl("hidRemarks"), HtmlInputHidden).Value
                            dtr("BleededDate") = CType(.Items(i).FindControl("hidBleededDate"), HtmlInputHidden).Value
                            dtr("EditMode") = CType(.Items(i).FindControl("hidEdit"), HtmlInputHidden).Value
                            dtr("RemoveMode") = CType(.Items(i).FindControl("hidRemove"), HtmlInputHidden).Value
                            dtr("SaveMode") = CType(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value
                            dtbFoot.Rows.Add(dtr)
                        Next
                    End With

                    With rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                        ' EditRow sets hdnMode to E and puts the edited line's SLno in
                        ' hidFootItemSlno. With both present, for example SLno 3, row 3 is updated
                        ' in place, flagged EditMode 1, and the mode is reset. Otherwise a bag
                        ' number not yet in the list starts a new row flagged SaveMode 1, and a
                        ' bag number already listed is refused.
                        If dtbFoot.Select("SLno='" & CType(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value & "'").Count > 0 And hdnMode.Value = "E" Then
                            hdnMode.Value = ""
                            dtr = dtbFoot.Select("SLno='" & CType(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value & "'").FirstOrDefault
                            dtr("EditMode") = 1
                        ElseIf dtbFoot.Select("BagNo='" & CType(.FindControl("txtComponentBagNo"), TextBox).Text & "'").Count = 0 Then
                            ' The new row stays detached until it is added below; its SLno follows
                            ' the rebuilt rows, so with four listed lines it becomes 5.
                            dtr = dtbFoot.NewRow
                            rowCount = rowCount + 1
                            dtr("SLno") = rowCount
                            dtr("EditMode") = 0
                            dtr("RemoveMode") = 0
                            dtr("SaveMode") = 1
                        Else
                            RunScript("ShowError('Warning','Bag already added');", False)
                            .FindControl("txtBloodGroupName").Focus()
                            Exit Sub
                        End If

                        ' Codes are taken from the hidden fields the client lookups fill, and
                        ' names from the matching active-list fields or the textboxes.
                        dtr("BloodGroupCode") = CType(.FindControl("hidHIDEBloodGroupCode"), HtmlInputHidden).Value
                        dtr("BloodGroupName") = CType(.FindControl("hidACTIVEBloodGroupName"), HtmlInputHidden).Value
                        dtr("ComponentCode") = CType(.FindControl("txtComponentNamehideList"), HtmlInputHidden).Value
                        dtr("ComponentName") = CType(.FindControl("txtComponentNameactiveList"), HtmlInputHidden).Value
                        dtr("TypeCode") = CType(.FindControl("txtTypeNamehideList"), HtmlInputHidden).Value
                        dtr("TypeName") = CType(.FindControl("txtTypeNameactiveList"), HtmlInputHidden).Value
                        dtr("BagNo") = CType(.FindControl("txtComponentBagNo"), TextBox).Text
                        dtr("SegmentNo") = CType(.FindControl("txtSegmentNo"), TextBox).Text
                        dtr("LotNo") = CType(.FindControl("txtLotNo"), TextBox).Text
                        dtr("BloodVolume") = Val(CType(.FindControl("txtComponentBloodVolume"), TextBox).Text)
                        ' Screening is stored as the text Yes or No; EditRow and the save both
                        ' compare it against YES without regard to case.
                        If CType(.FindControl("chkScreenStatus"), CheckBox).Checked Then
                            dtr("ScreenStatus") = "Yes"
                        Else
                            dtr("ScreenStatus") = "No"
                        End If

                        dtr("ExpiryDate") = CType(.FindControl("txtComponentExpiryDate"), HtmlInputText).Value
                        dtr("ExpiryPeriodDays") = CType(.FindControl("hidExpiryDayVal"), HtmlInputHidden).Value
                        dtr("RackCode") = CType(.FindControl("hidComponentRack"), HtmlInputHidden).Value
                        dtr("RackName") = CType(.FindControl("txtComponentRack"), TextBox).Text
                        dtr("Remarks") = CType(.FindControl("txtComponentRemarks"), TextBox).Text
                        dtr("BleededDate") = CType(.FindControl("txtBleededDate"), HtmlInputText).Value
                    End With

                    ' DataTable.Select already sees the new bag number on an edited row that is in
                    ' the table, so that row is found and not added twice. A new detached row is
                    ' invisible to Select, and the earlier check ruled out duplicates, so it is
                    ' added.
                    If dtbFoot.Select("BagNo='" & CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtComponentBagNo"), TextBox).Text & "'").Count = 0 Then
                        dtbFoot.Rows.Add(dtr)
                    End If
                    ' AcceptChanges marks every row unchanged before binding; the table exists
                    ' only for this bind.
                    dtbFoot.AcceptChanges()
                    rptItemSelection.DataSource = dtbFoot
                    rptItemSelection.DataBind()

                    ViewState("Added") = "Y"
                    rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtBloodGroupName").Focus()
                    ' Clicking the footer blood group box reopens its lookup for the next bag; the
                    ' selector relies on the control's client ID being
                    ' rptItemSelection_txtBloodGroupName.
                    RunScript("$('#rptItemSelection_txtBloodGroupName').click();")
                ' Flags the line whose SLno equals the command argument as removed, clears its
                ' edit flag and rebinds. rptItemSelection_ItemDataBound hides flagged lines, but
                ' they stay in the list so the save passes their remove flag to BloodBankBLL.
                Case "DeleteRow"

                    With rptItemSelection
                        dtbFoot.Clear()
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            dtr = dtbFoot.NewRow
                            rowCount = rowCount + 1
                            dtr("SLno") = rowCount
                            dtr("BloodGroupCode") = CType(.Items(i).FindControl("hidBloodGroupCode"), HtmlInputHidden).Value
                            dtr("BloodGroupName") = CType(.Items(i).FindControl("hidBloodGroupName"), HtmlInputHidden).Value
                            dtr("ComponentCode") = CType(.Items(i).FindControl("hidComponentCode"), HtmlInputHidden).Value
                            dtr("ComponentName") = CType(.Items(i).FindControl("hidComponentName"), HtmlInputHidden).Value
                            dtr("TypeCode") = CType(.Items(i).FindControl("hidTypeCode"), HtmlInputHidden).Value
                            dtr("TypeName") = CType(.Items(i).FindControl("hidTypeName"), HtmlInputHidden).Value
                            dtr("BagNo") = CType(.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                            dtr("SegmentNo") = CType(.Items(i).FindControl("hidSegmentNo"), HtmlInputHidden).Value
                            dtr("LotNo") = CType(.Items(i).FindControl("hidLotNo"), HtmlInputHidden).Value
                            dtr("BloodVolume") = Val(CType(.Items(i).FindControl("hidBloodVolume"), HtmlInputHidden).Value)
                            dtr("ScreenStatus") = CType(.Items(i).FindControl("hidScreenStatus"), HtmlInputHidden).Value
                            dtr("ExpiryDate") = CType(.Items(i).FindControl("hidExpiryDate"), HtmlInputHidden).Value
                            dtr("ExpiryPeriodDays") = CType(.Items(i).FindControl("hidExpiryPeriodDays"), HtmlInputHidden).Value
                            dtr("RackCode") = CType(.Items(i).FindControl("hidRackCode"), HtmlInputHidden).Value
                            dtr("RackName") = CType(.Items(i).FindControl("hidRackName"), HtmlInputHidden).Value
                            dtr("Remarks") = CType(.Items(i).FindControl("hidRemarks"), HtmlInputHidden).Value
                            dtr("BleededDate") = CType(.Items(i).FindControl("hidBleededDate"), HtmlInputHidden).Value
                            dtr("RemoveMode") = CType(.Items(i).FindControl("hidRemove"), HtmlInputHidden).Value
                            dtr("EditMode") = CType(.Items(i).FindControl("hidEdit"), HtmlInputHidden).Value
                            dtr("SaveMode") = CType(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value
                            If e.CommandArgument = CType(.Items(i).FindControl("hidSLno"), HtmlInputHidden).Value Then
                                dtr("RemoveMode") = 1
                                dtr("EditMode") = 0
                            Else
                                dtr("RemoveMode") = CType(.Items(i).FindControl("hidRemove"), HtmlInputHidden).Value
                            End If
                            dtbFoot.Rows.Add(dtr)
                        Next
                    End With
                    dtbFoot.AcceptChanges()
                    With rptItemSelection
                        .DataSource = dtbFoot
                        .DataBind()
                    End With
                ' Sets hdnMode to E so the next AddRow updates the chosen line instead of
                ' appending, then copies that line's hidden values into the footer controls,
                ' including its SLno in hidFootItemSlno. The list is not rebound, so the line
                ' stays shown until AddRow replaces it.
                Case "EditRow"
                    hdnMode.Value = "E"
                    With rptItemSelection
                        dtbFoot.Clear()
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            If e.CommandArgument = CType(.Items(i).FindControl("hidSLno"), HtmlInputHidden).Value Then
                                With rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                                    If dtbFoot.Select("BagNo='" & CType(.FindControl("txtComponentBagNo"), TextBox).Text & "'").Count = 0 Then
                                        ' setGridViewSelectedRowData leaves SaveMode empty for
                                        ' lines loaded from a stored stock, while AddRow sets it
                                        ' to 1. So only stored lines have group, component, type,
                                        ' bag and segment locked, and lines added in this session
                                        ' stay fully editable.
                                        If (CType(rptItemSelection.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value = "") Then
                                            CType(.FindControl("txtBloodGroupName"), TextBox).Enabled = False
                                            CType(.FindControl("txtComponentName"), TextBox).Enabled = False
                                            CType(.FindControl("txtTypeName"), TextBox).Enabled = False
                                            CType(.FindControl("txtComponentBagNo"), TextBox).Enabled = False
                                            CType(.FindControl("txtSegmentNo"), TextBox).Enabled = False
                                        End If

                                        CType(.FindControl("hidHIDEBloodGroupCode"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidBloodGroupCode"), HtmlInputHidden).Value
                                        CType(.FindControl("txtBloodGroupName"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidBloodGroupName"), HtmlInputHidden).Value
                                        CType(.FindControl("hidACTIVEBloodGroupName"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidBloodGroupName"), HtmlInputHidden).Value
                                        CType(.FindControl("txtComponentNamehideList"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidComponentCode"), HtmlInputHidden).Value
                                        CType(.FindControl("txtComponentNameactiveList"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidComponentName"), HtmlInputHidden).Value
                                        CType(.FindControl("txtComponentName"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidComponentName"), HtmlInputHidden).Value
                                        CType(.FindControl("txtTypeName"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidTypeName"), HtmlInputHidden).Value
                                        CType(.FindControl("txtTypeNameactiveList"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidTypeName"), HtmlInputHidden).Value
                                        CType(.FindControl("txtTypeNamehideList"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidTypeCode"), HtmlInputHidden).Value
                                        CType(.FindControl("txtComponentBagNo"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                                        CType(.FindControl("txtSegmentNo"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidSegmentNo"), HtmlInputHidden).Value
                                        CType(.FindControl("txtLotNo"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidLotNo"), HtmlInputHidden).Value
                                        ' Val turns the stored volume text into a number, so "450"
                                        ' shows as 450 and an empty value as 0.
                                        CType(.FindControl("txtComponentBloodVolume"), TextBox).Text = Val(CType(rptItemSelection.Items(i).FindControl("hidBloodVolume"), HtmlInputHidden).Value.Trim)
                                        If CType(rptItemSelection.Items(i).FindControl("hidScreenStatus"), HtmlInputHidden).Value.Trim.ToUpper = "YES" Then
                                            CType(.FindControl("chkScreenStatus"), CheckBox).Checked = True
                                        Else
                                            CType(.FindControl("chkScreenStatus"), CheckBox).Checked = False
                                        End If
                                        CType(.FindControl("txtComponentExpiryDate"), HtmlInputText).Value = CType(rptItemSelection.Items(i).FindControl("hidExpiryDate"), HtmlInputHidden).Value
                                        CType(.FindControl("hidExpiryDayVal"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidExpiryPeriodDays"), HtmlInputHidden).Value
                                        CType(.FindControl("hidComponentRack"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidRackCode"), HtmlInputHidden).Value
                                        CType(.FindControl("txtComponentRack"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidRackName"), HtmlInputHidden).Value
                                        CType(.FindControl("txtComponentRemarks"), TextBox).Text = CType(rptItemSelection.Items(i).FindControl("hidRemarks"), HtmlInputHidden).Value
                                        CType(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hidSLno"), HtmlInputHidden).Value
                                        CType(.FindControl("txtBleededDate"), HtmlInputText).Value = CType(rptItemSelection.Items(i).FindControl("hidBleededDate"), HtmlInputHidden).Value
                                    End If
                                End With
                            End If
                        Next
                    End With
                    ' Focus is set on the client once the DOM is ready, and the bleed-date
                    ' calendar is set up again for the refilled footer.
                    RunScript("$('#rptItemSelection_txtBloodGroupName').focus();", True)
                    RunScript("BleedDateCalender();")
            End Select
            ' The supplier box is enabled only for category B; the attribute is set only on the
            ' client, so it is sent again after every command.
            If DRPcategory.SelectedValue = "O" Then
                RunScript("$('#txtSupplier').attr('disabled', 'disabled');")
            ElseIf DRPcategory.SelectedValue = "B" Then
                RunScript("$('#txtSupplier').removeAttr('disabled');")
            End If
        Catch ex As Exception
            ' The error is shown to the user, encoded with JavaScriptStringEncode so quotes in the
            ' message cannot break the script string, and is also logged.
            RunScript("ShowError('Warning','" & System.Web.HttpUtility.JavaScriptStringEncode(ex.Message) & "');")
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Saves the stock header and all its bag lines. A pending footer entry is committed first
    ''' through the AddRow path, then validateMandatoryData gates the save. The header and one
    ''' detail DTO per repeater item are built and passed to InsertBloodComponentsSeperated, and
    ''' hidEditval selects a new stock or the stored one being edited.
    ''' </summary>
    Protected Sub btnRegistration_ServerClick(sender As Object, e As EventArgs) Handles btnRegistration.ServerClick
        Try
            ' A filled blood group in the footer means a bag was typed but not added. The footer's
            ' add button command is replayed by calling the ItemCommand handler directly, with
            ' event arguments built around the footer item.
            If CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtBloodGroupName"), TextBox).Text <> Nothing Then
                Dim ib As ImageButton = CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("imgAdd"), ImageButton)
                'dirty way of doing things.. but ..That's life!
                Dim evArgs As New System.Web.UI.WebControls.CommandEventArgs(ib.CommandName, ib.CommandArgument)
                Dim rptEv As New RepeaterCommandEventArgs(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1), ib, evArgs)
                rptItemSelection_ItemCommand(ib, rptEv)
            End If
            ' validateMandatoryData returns True when a check fails, after it has shown its own
            ' message.
            If validateMandatoryData() Then
                ' After a failed validation while statusBaseControl is disabled, the dictionary
                ' panel is also hidden on the client.
                If Session("statusBaseControl").ToString = "disabled" Then
                    RunScript("$('#divDictionary').hide();", True)
                End If
                Exit Sub
            End If
            Dim componetSeperationHEADERDto As New BloodBankComponentSeperationHEADERDto
            Dim componetSeperationDETAILDto As BloodBankComponentSeperationDETAILDto
            Dim componentSeperationList As New List(Of BloodBankComponentSeperationDETAILDto)
            Dim genFunction As New GenFunction
            Dim deliveryDate As New Date
            Dim bleededDateConv As Date

            componetSeperationHEADERDto.BleedCode = Nothing

            ' Category O is saved as OS and B as BS; validateMandatoryData already rejects the
            ' placeholder 0, so this error branch covers any other value.
            If DRPcategory.SelectedValue = "O" Then
                componetSeperationHEADERDto.Category = "OS"
            ElseIf DRPcategory.SelectedValue = "B" Then
                componetSeperationHEADERDto.Category = "BS"
            Else
                RunScript("ShowError('Warning','Invalid Stock Category');", False)
                DRPcategory.Focus()
                Exit Sub
            End If
            componetSeperationHEADERDto.ProcessBy = hidLabTech.Value.Trim
            componetSeperationHEADERDto.ProcessCode = Nothing
            ' The entry date becomes the header's ProcessDate and must parse as dd/MM/yyyy, or the
            ' save stops.
            If genFunction.ConvertToDate(txtEntryDate.Value.Trim(), deliveryDate, "dd/MM/yyyy") = False Then
                RunScript("ShowError('Warning','Invalid Entry Date');", False)
                Exit Sub
            End If
            componetSeperationHEADERDto.ProcessDate = deliveryDate
            componetSeperationHEADERDto.Suppler = hidSupplier.Value.Trim
            componetSeperationHEADERDto.UserCode = Session("UserCode")
            With rptItemSelection
                bleededDateConv = Nothing
                ' One detail DTO per repeater item in item order, with SortOrder from 1, including
                ' lines flagged as removed, which carry their deletemode flag.
                For i As Integer = 0 To rptItemSelection.Items.Count - 1
                    componetSeperationDETAILDto = New BloodBankComponentSeperationDETAILDto
                    componetSeperationDETAILDto.HeaderCode = componetSeperationHEADERDto.ProcessCode
                    componetSeperationDETAILDto.HeaderCode = Nothing
                    componetSeperationDETAILDto.SortOrder = i + 1
                    componetSeperationDETAILDto.Component = CType(.Items(i).FindControl("hidComponentCode"), HtmlInputHidden).Value
                    If CType(.Items(i).FindControl("hidComponentName"), HtmlInputHidden).Value.Trim.ToUpper = "RBC" Then
                        componetSeperationDETAILDto.Type = CType(.Items(i).FindControl("hidTypeCode"), HtmlInputHidden).Value
                    Else
                        componetSeperationDETAILDto.Type = Nothing
                    End If
                    Dim barcodeBagNum As String = ""
                    If DRPcategory.SelectedValue = "O" Then
                        barcodeBagNum = "D"
                    ElseIf DRPcategory.SelectedValue = "B" Then
                        barcodeBagNum = "B"
                    End If
                    componetSeperationDETAILDto.BagNo = Nothing
                    ' The saved bag number gets the category suffix, so 1234 becomes 1234-D for O,
                    ' while FinalBagNo_org keeps the number as typed.
                    componetSeperationDETAILDto.FinalBagNo = CType(.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value & "-" & barcodeBagNum
                    componetSeperationDETAILDto.FinalBagNo_org = CType(.Items(i).FindControl("hidBagNo"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.BloodVolume = Val(CType(.Items(i).FindControl("hidBloodVolume"), HtmlInputHidden).Value)
                    componetSeperationDETAILDto.BloodPer = 0.0
                    Dim expiryDateIn As Date
                    expiryDateIn = Nothing
                    ' An empty expiry leaves ExpiryDate at Nothing, the default Date. Text that
                    ' does not parse throws, and the catch below shows the message and ends the
                    ' whole save.
                    If CType(.Items(i).FindControl("hidExpiryDate"), HtmlInputHidden).Value.Trim <> "" Then
                        If genFunction.ConvertToDate(CType(.Items(i).FindControl("hidExpiryDate"), HtmlInputHidden).Value.Trim, expiryDateIn, "dd/MM/yyyy") = False Then
                            Throw New Exception("Invalid Component Expiry Date")
                        End If
                    End If
                    componetSeperationDETAILDto.ExpiryDate = expiryDateIn
                    componetSeperationDETAILDto.ExpiryPeriodDays = 0
                    componetSeperationDETAILDto.Remarks = CType(.Items(i).FindControl("hidRemarks"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.Rack = CType(.Items(i).FindControl("hidRackCode"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.SegmentNo = CType(.Items(i).FindControl("hidSegmentNo"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.LotNo = CType(.Items(i).FindControl("hidLotNo"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.BloodGroup = CType(.Items(i).FindControl("hidBloodGroupCode"), HtmlInputHidden).Value
                    ' Only YES and NO map to Y and N; any other text leaves OSOBScreening unset.
                    If CType(.Items(i).FindControl("hidScreenStatus"), HtmlInputHidden).Value.Trim.ToUpper = "YES" Then
                        componetSeperationDETAILDto.OSOBScreening = "Y"
                    ElseIf CType(.Items(i).FindControl("hidScreenStatus"), HtmlInputHidden).Value.Trim.ToUpper = "NO" Then
                        componetSeperationDETAILDto.OSOBScreening = "N"
                    End If
                    ' The three flags are copied as text: empty on stored lines the commands have
                    ' not touched, otherwise 0 or 1 as the repeater commands set them.
                    componetSeperationDETAILDto.editmode = CType(.Items(i).FindControl("hidEdit"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.savemode = CType(.Items(i).FindControl("hidSaved"), HtmlInputHidden).Value
                    componetSeperationDETAILDto.deletemode = CType(.Items(i).FindControl("hidRemove"), HtmlInputHidden).Value
                    ' Bleeded date text is parsed as day/month/year with 12-hour time and AM/PM;
                    ' the result of the conversion is not checked here.
                    _genFun.ConvertToDate(CType(.Items(i).FindControl("hidBleededDate"), HtmlInputHidden).Value, componetSeperationDETAILDto.BleededDate, "dd/MM/yyyy hh:mm:ss tt")
                    componentSeperationList.Add(componetSeperationDETAILDto)
                Next
            End With
            componetSeperationHEADERDto.ComponentList = componentSeperationList
            Dim retVal As New Object
            Dim bloodBankBLL As New BloodBankBLL
            ' The disable script is registered before the BLL call, and the Finally block later
            ' registers the enable script, so the button ends up enabled whatever the outcome.
            If rptItemSelection.Items.Count > 0 Then
                RunScript("$('#btnRegistration').attr('disabled', 'disabled');")
                ' A non-empty hidEditval passes the ID of the stock being edited; otherwise an
                ' empty string is passed for a new entry.
                If hidEditval.Value.Trim.Length > 0 Then
                    retVal = bloodBankBLL.InsertBloodComponentsSeperated(componetSeperationHEADERDto, hidEditval.Value.Trim, componetSeperationHEADERDto.Category, False, "", "", False, Trim(Session("HoCode")))
                Else
                    retVal = bloodBankBLL.InsertBloodComponentsSeperated(componetSeperationHEADERDto, "", componetSeperationHEADERDto.Category, False, "", "", False, Trim(Session("HoCode")))
                End If
            Else
                retVal = False
                RunScript("ShowError('Warning','No Bags Added To Save.');", False)
            End If
            ' The BLL returns either a Boolean or some other object. True clears the form, False
            ' shows a general failure, and anything else is shown as its text, encoded for the
            ' script string.
            If TypeOf (retVal) Is Boolean Then
                If retVal Then
                    RunScript("ShowSuccess();")
                    clear()
                Else
                    RunScript("ShowError('Warning','Sorry, Unable to save...Something went wrong ');", False)
                    RunScript("$('#btnRegistration').removeAttr('disabled');")
                End If
            Else
                RunScript("ShowError('Warning','" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(retVal)) & "');", False)
            End If
        Catch ex As Exception
            RunScript("ShowError('Error','" & System.Web.HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Runs after success, failure or exception, so the button state and loadTabs are
            ' restored in every response of this handler.
            RunScript("$('#btnRegistration').removeAttr('disabled');")
            RunScript("loadTabs();", True)
        End Try
    End Sub
    ''' <summary>
    ''' Checks header fields in order: category, entry date, lab technician, then for category B the
    ''' customer name and its hidden supplier code, then that at least one bag line exists. It
    ''' returns True as soon as a check fails, after showing the message and registering loadTabs
    ''' again. False means the save may go on; an exception is logged and also gives False.
    ''' </summary>
    Public Function validateMandatoryData() As Boolean
        Try
            Dim chkValid As Boolean = False
            If DRPcategory.SelectedValue = "0" Then
                RunScript("ShowError('Warning','Please select category');", False)
                DRPcategory.Focus()
                chkValid = True
                RunScript("loadTabs();", True)
                Return chkValid
            End If

            If txtEntryDate.Value = "" Then
                RunScript("ShowError('Warning','Please enter entry date');", False)
                txtEntryDate.Focus()
                chkValid = True
                RunScript("loadTabs();", True)
                Return chkValid
            End If

            If txtLabTech.Value = "" Then
                RunScript("ShowError('Warning','Please enter Lab Technician');", False)
                txtLabTech.Focus()
                chkValid = True
                RunScript("loadTabs();", True)
                Return chkValid
            End If

            ' Only bulk stock (B) needs a supplier. The hidden code is checked separately from the
            ' visible name, and the supplier box is enabled again so it can be corrected.
            If DRPcategory.SelectedValue = "B" Then
                If txtSupplier.Value = "" Then
                    RunScript("ShowError('Warning','Please select any customer');", False)
                    txtSupplier.Focus()
                    chkValid = True
                    RunScript("$('#txtSupplier').removeAttr('disabled');")
                    RunScript("loadTabs();", True)
                    Return chkValid
                End If

                If hidSupplier.Value = "" Then
                    RunScript("ShowError('Warning','Supplier Not Properly Set, Reselect Supplier');", False)
                    txtSupplier.Focus()
                    chkValid = True
                    RunScript("$('#txtSupplier').removeAttr('disabled');")
                    RunScript("loadTabs();", True)
                    Return chkValid
                End If
            End If

            ' Counts repeater items, so a list with only the footer row fails here.
            If rptItemSelection.Items.Count <= 0 Then
                RunScript("ShowError('Warning','Cannot be proceed since Bags not included');", False)
                RunScript("loadTabs();", True)
                chkValid = True
            End If

            Return chkValid

        Catch ex As Exception
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the category back to the placeholder 0 and blanks the header fields. initializeData
    ''' then empties the bag list, refills the grid and sets the entry date back to today, so the
    ''' blank entry date does not last.
    ''' </summary>
    Public Sub clear()
        DRPcategory.SelectedValue = "0"
        txtEntryDate.Value = ""
        txtLabTech.Value = ""
        txtSupplier.Value = ""
        txtSupplerAddress.Value = ""
        txtMobPhone.Value = ""
        SPANactiveMSG.InnerText = ""
        SPANactiveMSG.Visible = False
        initializeData()
        DRPcategory.Focus()
        RunScript("loadTabs();", True)
    End Sub
    ''' <summary>
    ''' Paging queries all bulk stocks again with empty filters, renumbers them and rebinds at the
    ''' new page index; the scripts keep the grid tab active and the entry panel hidden.
    ''' </summary>
    Protected Sub grdSearchDetails_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grdSearchDetails.PageIndexChanging
        Try
            RunScript("$('#LiOne').removeClass('active');$('#LiTwo').addClass('active');", True)
            RunScript("$('#tab_5_contents').removeClass('tab_contents_active');$('#tab_grid_contents').addClass('tab_contents_active');$('#btnRegClear').hide();", True)
            RunScript("$('#DIV2').removeClass('disply');", True)
            RunScript("$('#PRLeftDiv').addClass('disply');", True)
            btnAddNew.Visible = True
            btnViewStock.Visible = False

            grdSearchDetails.PageIndex = e.NewPageIndex

            Dim bloodBankBll As New BloodBankBLL
            Dim dtbBulk As New DataTable
            dtbBulk = bloodBankBll.RetrieveBulkStocks("", Nothing, "", "", Trim(Session("HoCode")))
            dtbBulk.Columns.Add("SLNO").SetOrdinal(0)
            For i As Integer = 0 To dtbBulk.Rows.Count - 1
                dtbBulk.Rows(i)("SLNO") = i + 1
            Next
            If Val(hidHeight.Value) > 1 Then
                grdSearchDetails.PageSize = Val(hidHeight.Value)
            End If
            grdSearchDetails.DataSource = dtbBulk
            grdSearchDetails.DataBind()
            hidEditval.Value = 0
        Catch ex As Exception
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' EditItem switches to the entry panel and loads the stock whose ID is the command argument.
    ''' Val turns an argument such as 17 into 17, and zero or non-numeric text loads nothing.
    ''' </summary>
    Protected Sub grdSearchDetails_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles grdSearchDetails.RowCommand
        Try
            Select Case e.CommandName
                Case "EditItem"
                    PRLeftDiv.Visible = True
                    RunScript("$('#DIV2').addClass('disply');", True)
                    RunScript("$('#PRLeftDiv').removeClass('disply');", True)
                    btnAddNew.Visible = False
                    btnViewStock.Visible = True
                    btnRegistration.Visible = True
                    ' hidEditval is reset before loading; setGridViewSelectedRowData then stores
                    ' the selected ID in it.
                    hidEditval.Value = 0

                    If Val(e.CommandArgument) > 0 Then
                        setGridViewSelectedRowData(e.CommandArgument)
                        RunScript("loadTabs();", True)
                    End If
                Case Else
            End Select
        Catch ex As Exception
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Loads one stored stock into the entry panel: header fields from RetrieveBulkStocks filtered
    ''' by StockID, and bag lines from RetriveBulkStockDetailsOfBags. StockID is kept in hidEditval
    ''' so the next save updates this stock.
    ''' </summary>
    Public Sub setGridViewSelectedRowData(ByVal StockID As Integer)
        Try
            Dim bloodBankBll As New BloodBankBLL
            Dim dtbBulk As New DataTable
            Dim dtbComponents As New DataTable

            Dim genFunction As New GenFunction

            hidEditval.Value = StockID
            dtbBulk = bloodBankBll.RetrieveBulkStocks(StockID, Nothing, "", "", Trim(Session("HoCode")))
            If dtbBulk.Rows.Count > 0 Then
                SPANactiveMSG.InnerText = "Selected Stock ID : " & dtbBulk.Rows(0)("StockID").ToString
                SPANactiveMSG.Visible = True
                ' The category text is matched loosely: any value containing opening, in any case,
                ' selects O, and every other value selects B.
                If dtbBulk.Rows(0)("Category").ToString.Trim.ToLower.Contains("opening") Then
                    DRPcategory.SelectedValue = "O"
                    RunScript("$('#txtSupplier').attr('disabled', 'disabled');")
                Else
                    DRPcategory.SelectedValue = "B"
                    RunScript("$('#txtSupplier').removeAttr('disabled');")
                End If
                txtEntryDate.Value = genFunction.GetDateString(dtbBulk.Rows(0)("EntryDate"), "dd/MM/yyyy")
                txtLabTech.Value = dtbBulk.Rows(0)("LabTech").ToString
                hidLabTech.Value = dtbBulk.Rows(0)("TechCode").ToString
                txtSupplier.Value = dtbBulk.Rows(0)("SupplierName").ToString
                hidSupplier.Value = dtbBulk.Rows(0)("SupplierCode").ToString
                txtSupplerAddress.Value = dtbBulk.Rows(0)("SupplierAddress").ToString
                txtMobPhone.Value = dtbBulk.Rows(0)("SupplierPhone").ToString

                dtbComponents = bloodBankBll.RetriveBulkStockDetailsOfBags(StockID, Trim(Session("HoCode")))

                If dtbComponents.Rows.Count > 0 Then
                    ' SLno is numbered 1 to n and the three flag columns are added empty; the
                    ' empty SaveMode is what later marks these lines as stored in EditRow and
                    ' AddRow.
                    dtbComponents.Columns.Add("SLno").SetOrdinal(0)
                    dtbComponents.Columns.Add("EditMode")
                    dtbComponents.Columns.Add("RemoveMode")
                    dtbComponents.Columns.Add("SaveMode")
                    For i As Integer = 0 To dtbComponents.Rows.Count - 1
                        dtbComponents.Rows(i)("SLno") = i + 1
                    Next
                    rptItemSelection.DataSource = dtbComponents
                    rptItemSelection.DataBind()
                    rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtBloodGroupName").Focus()
                Else
                    ' With no bag lines the repeater is bound empty, and FillRepeater then binds
                    ' the full empty schema so only the footer shows.
                    rptItemSelection.DataSource = Nothing
                    rptItemSelection.DataBind()
                    FillRepeater()
                    rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtBloodGroupName").Focus()
                End If
            Else
                RunScript("ShowError('Warning','Unable to retrieve selected data');", False)
            End If
            RunScript("loadTabs();", True)
        Catch ex As Exception
            Dim genFunction As New GenFunction
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Searches bulk stocks by any mix of stock ID, entry date, lab technician and supplier,
    ''' passing blank fields as empty strings. The date stays the default Date, the same value
    ''' initializeData passes as Nothing, when its box is blank or does not parse as dd/MM/yyyy; an
    ''' unparseable date shows a warning and the search still runs.
    ''' </summary>
    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Dim strStockID As String = ""
        Dim dteEntryDate As New Date
        Dim strLabTech As String = ""
        Dim strSupplier As String = ""
        Dim genFunction As New GenFunction
        Dim dtbBulk As New DataTable
        Dim bloodBankBll As New BloodBankBLL
        RunScript("$('#DIV2').removeClass('disply');", True)
        RunScript("$('#PRLeftDiv').addClass('disply');", True)
        btnAddNew.Visible = True
        btnViewStock.Visible = False
        RunScript("$('#LiOne').removeClass('active');$('#LiTwo').addClass('active');", True)
        RunScript("$('#tab_5_contents').removeClass('tab_contents_active');$('#tab_grid_contents').addClass('tab_contents_active');$('#btnRegClear').hide();", True)

        If txtStockIDSearch.Value.Length > 0 Then
            strStockID = txtStockIDSearch.Value
        End If

        If txtEntryDateSearch.Value.Length > 0 Then
            If genFunction.ConvertToDate(txtEntryDateSearch.Value.Trim, dteEntryDate, "dd/MM/yyyy") = False Then
                RunScript("ShowError('Warning','Invalid Entry Date ');", False)
                RunScript("$('#tab_5_contents').removeClass('tab_contents_active');", False)
                RunScript("$('#tab_grid_contents').addClass('tab_contents_active');", False)
            End If
        End If

        If txtLabTechSearch.Value.Length > 0 Then
            strLabTech = txtLabTechSearch.Value
        End If

        If txtSupplierSearch.Value.Length > 0 Then
            strSupplier = txtSupplierSearch.Value
        End If

        dtbBulk = bloodBankBll.RetrieveBulkStocks(strStockID, dteEntryDate, strLabTech, strSupplier, Trim(Session("HoCode")))
        If dtbBulk.Rows.Count > 0 Then
            dtbBulk.Columns.Add("SLno").SetOrdinal(0)
            For i As Integer = 0 To dtbBulk.Rows.Count - 1
                dtbBulk.Rows(i)("SLno") = i + 1
            Next
            If Val(hidHeight.Value) > 1 Then
                grdSearchDetails.PageSize = Val(hidHeight.Value)
            End If
            grdSearchDetails.DataSource = dtbBulk
            grdSearchDetails.DataBind()
        Else
            grdSearchDetails.DataSource = Nothing
            grdSearchDetails.DataBind()
        End If
        ' Showing search results ends any edit, so hidEditval is cleared.
        hidEditval.Value = ""
        ' Checks the bound grid rather than the table, so an empty result shows the no-data
        ' message.
        If grdSearchDetails.Rows.Count <= 0 Then
            RunScript("ShowError('Warning','No data exists ');", False)
        End If
        RunScript("loadTabs();", True)
    End Sub

    ''' <summary>
    ''' Shows the entry panel and resets it for a new stock through clear.
    ''' </summary>
    Protected Sub btnRegClear_ServerClick(sender As Object, e As EventArgs) Handles btnRegClear.ServerClick
        PRLeftDiv.Visible = True
        RunScript("$('#DIV2').addClass('disply');", True)
        RunScript("$('#PRLeftDiv').removeClass('disply');", True)
        btnAddNew.Visible = False
        btnViewStock.Visible = True
        btnRegistration.Visible = True
        clear()
    End Sub

    ''' <summary>
    ''' Clears the search boxes, returns to the grid tab and reloads the unfiltered list through
    ''' initializeData, which also resets the entry panel.
    ''' </summary>
    Protected Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        txtStockIDSearch.Value = ""
        txtEntryDateSearch.Value = ""
        txtLabTechSearch.Value = ""
        txtSupplierSearch.Value = ""
        RunScript("$('#DIV2').removeClass('disply');", True)
        RunScript("$('#PRLeftDiv').addClass('disply');", True)
        btnAddNew.Visible = True
        btnViewStock.Visible = False
        initializeData()
        RunScript("$('#LiOne').removeClass('active');$('#LiTwo').addClass('active');", True)
        RunScript("$('#tab_5_contents').removeClass('tab_contents_active');$('#tab_grid_contents').addClass('tab_contents_active');$('#btnRegClear').hide();", True)
        txtStockIDSearch.Focus()
    End Sub
    ''' <summary>
    ''' Only data items are checked, so the header and footer always render. An item whose hidRemove
    ''' holds 1 is hidden but stays in the repeater's Items, where the rebuild loops and the save
    ''' still read it.
    ''' </summary>
    Protected Sub rptItemSelection_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles rptItemSelection.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If (CType(e.Item.FindControl("hidRemove"), HtmlInputHidden).Value = "1") Then
                e.Item.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fetches the mandatory-field settings for module BB and keeps them in ViewState, so AddRow
    ''' can check the rack rule on later postbacks without another call. The same rule adds or
    ''' removes the Mandatory class on the footer rack box through GenFunction.RunScript; with no
    ''' settings, ViewState is cleared and the class is removed.
    ''' </summary>
    Private Sub LoadMandatoryFields()
        Dim generalFunction As New GenFunction
        Try
            Dim dtbMandatory As DataTable = (New SettingsBLL).GetMandatoryFieldsForModule("BB")
            If dtbMandatory.Rows.Count > 0 Then
                ViewState("Mandatory") = dtbMandatory
                If dtbMandatory.Select("[MDC_SCREEN]='ENTERBLEEDINGDETAILS' AND [MDC_FIELD]='BB_Rack'").Count > 0 Then
                    generalFunction.RunScript(Me, "$('#rptItemSelection_txtComponentRack').addClass('Mandatory');", True)
                Else
                    generalFunction.RunScript(Me, "$('#rptItemSelection_txtComponentRack').removeClass('Mandatory');", True)
                End If
            Else
                ViewState("Mandatory") = Nothing
                generalFunction.RunScript(Me, "$('#rptItemSelection_txtComponentRack').removeClass('Mandatory');", True)
            End If
        Catch ex As Exception
            generalFunction.RunScript(Me, "ShowError('Error','Failed to load mandatory fields !');", True)
            generalFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Returns to the grid, hides the save button and reloads all stocks, which also resets the
    ''' entry panel and clears hidEditval.
    ''' </summary>
    Protected Sub btnViewStock_ServerClick(sender As Object, e As EventArgs) Handles btnViewStock.ServerClick
        Dim generalFunction As New GenFunction
        Try
            RunScript("$('#DIV2').removeClass('disply');", True)
            RunScript("$('#PRLeftDiv').addClass('disply');", True)
            btnAddNew.Visible = True
            btnViewStock.Visible = False
            btnRegistration.Visible = False
            initializeData()
        Catch ex As Exception
            generalFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the entry panel without clearing it, so a half-filled entry is kept. The panel is made
    ''' visible on the server and its disply class is removed on the client.
    ''' </summary>
    Protected Sub btnAddNew_ServerClick(sender As Object, e As EventArgs) Handles btnAddNew.ServerClick
        Try
            PRLeftDiv.Visible = True
            RunScript("$('#DIV2').addClass('disply');", True)
            RunScript("$('#PRLeftDiv').removeClass('disply');", True)
            btnAddNew.Visible = False
            btnViewStock.Visible = True
            btnRegistration.Visible = True
        Catch ex As Exception
            Me._genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
