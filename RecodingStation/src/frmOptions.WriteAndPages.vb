' Copies the options controls into App.Configuration and saves them, drives a side menu of buttons
' that switches the matching tab page, and keeps dependent controls enabled, labelled and iconed
' as check states change. Buttons and tabs are paired by name: the text after the first three
' characters of a button name, prefixed with "tab", names its tab, and the reverse holds for tabs.
' actingCurrentTab remembers the page last selected through that path, so a repeat request for it
' is ignored. The database section builds a SQL Server connection string from the same controls
' and can test it by opening a connection.
Option Explicit On
Imports RenleTro.Windows.Forms

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Controls"

#End Region

#Region "Fields"

    ''' <summary>
    ''' The tab most recently selected through UpdateTabsAndMenu; a new request is compared against
    ''' it, so asking for the same page again does nothing.
    ''' </summary>
    Private actingCurrentTab As TabPage

    Private mReadOnlyMode As Boolean       ' view only: every page disabled
    Private mFocusedControl As Control

    ''' <summary>
    ''' Set only after ValidateConnection has opened a connection, so it holds the last string that
    ''' succeeded.
    ''' </summary>
    Private verifiedConnectionString As String

#End Region

#Region "Options Input Methods"

    ''' <summary>
    ''' Each assignment converts or copies one control value, and Write is called once at the end,
    ''' so nothing is persisted until every property has been assigned.
    ''' </summary>
    Private Sub WriteOptions()
        'NOTE I do not need to do any form validation of the data. 
        'Once the form validation setup is complete all values sent to the configuration
        'object are valid
        App.Configuration.HostIPAdrs = txtHostIPAdrs.Text
        App.Configuration.StationName = txtStationName.Text
        ' Only the time-of-day part of the picker is kept, so the timeout is a TimeSpan such as
        ' 00:05:30 whatever date the picker holds.
        App.Configuration.InactivityTimeout = dtpActivityTimeout.Value.TimeOfDay
        App.Configuration.RecodeReasonRequired = cbRecodeReasonRequired.Checked
        App.Configuration.VerboseLoggingEnabled = cbEnableVerboseLogging.Checked


        ' The COM port is written only when the USB option is not chosen; choosing USB leaves the
        ' previously saved port as it was.
        If (rdoUSBBasedBadge.Checked) Then
            App.Configuration.BadgeReaderIsUSB = True
        Else
            App.Configuration.BadgeReaderIsUSB = False
            App.Configuration.BadgeReaderComPort = cboBadgeReaderPort.Text
        End If


        'save the help link
        App.Configuration.HelpScreenLink = txtHelpLink.Text

        ' The stored value is the list position, not the item text: the third entry in the list is
        ' saved as 2.
        App.Configuration.CALVENEX96_FilterValue = CByte(cboFilterValue.SelectedIndex)

        ' True when warn-and-disable is selected, false when warn-only is.
        App.Configuration.DuplicateTagWarnAndDisable = rdoWarnAndDisable.Checked
        'Shift Stuff
        App.Configuration.Shift1StartTime = fnOnlyHourAndMinuteForTime(dtpShift1StartTime.Value.TimeOfDay)
        ' Each shift start is cut to whole minutes by fnOnlyHourAndMinuteForTime, so a picker time
        ' of 06:45:30 is saved as 06:45:00.
        App.Configuration.Shift2StartTime = fnOnlyHourAndMinuteForTime(dtpShift2StartTime.Value.TimeOfDay)
        App.Configuration.Shift3StartTime = fnOnlyHourAndMinuteForTime(dtpShift3StartTime.Value.TimeOfDay)

        'RFID Stuff
        App.Configuration.RG900_SerialNumber = cboRG900SerialNumber.Text
        ' CDbl reads the text using the current culture's decimal separator.
        App.Configuration.RG900_TxPower_dBm = CDbl(txtRG900Power.Text)

        'Cathedral
        App.Configuration.CW_InsertCharacteristicEnabled = cbInsertCharacteristicEnable.Checked
        ' A checked logic box is the one labelled "All" and an unchecked one "Any", as set by
        ' CheckedChangeEventHandler_CathedralLogic; the same holds for the other three groups.
        App.Configuration.CW_InsertCharacteristicLogic = cbInsertCharacteristicLogic.Checked
        App.Configuration.CW_InsertCharacteristicCriteria = txtInsertCharacteristicCriteria.Text

        App.Configuration.CW_SubType1Enabled = cbSubType1Enable.Checked
        App.Configuration.CW_SubType1Logic = cbSubType1Logic.Checked
        App.Configuration.CW_SubType1Criteria = txtSubType1Criteria.Text

        App.Configuration.CW_SubType2Enabled = cbSubType2Enable.Checked
        App.Configuration.CW_SubType2Logic = cbSubType2Logic.Checked
        App.Configuration.CW_SubType2Criteria = txtSubType2Criteria.Text

        App.Configuration.CW_ProductGroupEnabled = cbProductGroupEnable.Checked
        App.Configuration.CW_ProductGroupLogic = cbProductGroupLogic.Checked
        App.Configuration.CW_ProductGroupCriteria = txtProductGroupCriteria.Text

        App.Configuration.CW_WarningMessage = txtCathedralWarningMessage.Text


        App.Configuration.SQLDataSource = txtSnapShotSQLDataSource.Text
        App.Configuration.SQLSnapshotInitialCatalog = txtSnapshotInitialCatalog.Text
        ' Integrated security is the inverse of the SQL-login box; when it is off, user and
        ' password are blanked so no earlier credentials stay saved.
        App.Configuration.SQLIntegratedSecurity = Not (cbSnapshotUseSQLLogin.Checked)
        If (cbSnapshotUseSQLLogin.Checked) Then
            App.Configuration.SQLUser = txtSnapshotSQLUser.Text
            App.Configuration.SQLPassword = txtSnapshotSQLPassword.Text
        Else
            App.Configuration.SQLUser = ""
            App.Configuration.SQLPassword = ""
        End If


        App.Configuration.Write()


    End Sub

#End Region

#Region "Tab Management"

    ''' <summary>
    ''' Finds the tab for a menu button by swapping the three-character prefix for "tab": btnShifts
    ''' maps to tabShifts, searched anywhere inside tbcOptions. A null button does nothing.
    ''' </summary>
    Private Sub UpdateTabsAndMenu(ByVal clickedButton As Button)

        If clickedButton Is Nothing = False Then
            'Get the tab via the button name.
            Dim correspondingTab As TabPage = TryCast(GetControl(Me.tbcOptions, "tab" + clickedButton.Name.Substring(3)), TabPage)

            ' Passing the button along spares the other overload from looking it up again by name.
            UpdateTabsAndMenu(correspondingTab, clickedButton)
        End If

    End Sub

    ''' <summary>
    ''' Selects the given tab and sets the heading; a null tab or the tab already current does
    ''' nothing. With no button supplied, the matching button is found in tlpMenu by reversing the
    ''' name mapping, and the heading falls back to plain "Options" when none is found.
    ''' </summary>
    Private Sub UpdateTabsAndMenu(ByVal clickedTab As TabPage, ByVal clickedButton As Button)

        If clickedTab Is Nothing = False AndAlso Not clickedTab.Equals(actingCurrentTab) Then

            tbcOptions.SelectedTab = clickedTab
            ' Recorded here so a later call for the same page returns at the first check.
            actingCurrentTab = clickedTab

            If clickedButton Is Nothing Then
                clickedButton = GetMenuButtonFromTabName(Me.tlpMenu, GetMenuButtonNameFromTabName(clickedTab))
            End If

            If Not (clickedButton Is Nothing) Then
                ' A button with text "Shifts" gives the heading "Shifts Options".
                Me.lblOptionName.Text = clickedButton.Text + " Options"
            Else
                Me.lblOptionName.Text = "Options"
            End If

        End If
    End Sub

    ''' <summary>
    ''' A missing panel returns Nothing instead of reaching GetControl, which reads the container's
    ''' Controls.
    ''' </summary>
    Private Function GetMenuButtonFromTabName(ByVal tlp As TableLayoutPanel, ByVal tabName As String) As Button
        If (tlp Is Nothing) Then
            Return Nothing
        Else
            Return TryCast(GetControl(tlp, tabName), Button)
        End If
    End Function

    ''' <summary>
    ''' Checks all direct children by name first, then searches each child recursively in order, so
    ''' a direct child wins over a deeper control with the same name. Returns Nothing when nothing
    ''' matches at any depth.
    ''' </summary>
    Private Function GetControl(ByVal containerControl As Control, ByVal controlName As String) As Control
        'check to see if should be returned in current control map
        For Each c As Control In containerControl.Controls
            If c.Name = controlName Then
                Return c
            End If
        Next

        'Not located yet, so now check to see if should be returned in child containers
        For Each c As Control In containerControl.Controls
            Dim cTmp As Control = GetControl(c, controlName)
            If cTmp IsNot Nothing Then
                Return cTmp
            End If
        Next

        Return Nothing
    End Function


    Private Function GetMenuButtonNameFromTabName(ByVal tab As TabPage) As String
        ' Tab names need at least three characters or Substring throws; tabGeneral yields
        ' btnGeneral.
        Return "btn" + tab.Name.Substring(3)
    End Function

#End Region

#Region "Button Navigation"

    ''' <summary>
    ''' All menu buttons share this handler; TryCast turns a sender that is not a Button into
    ''' Nothing, which only resets the menu colours.
    ''' </summary>
    Private Sub BtnOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnCathedral.Click, btnDatabase.Click, btnGeneral.Click, btnRG900RFID.Click, btnSecurity.Click, btnShifts.Click, btnTagData.Click

        Dim clickedButton As Button = TryCast(sender, Button)

        UpdateOptionTabsAndMenu(clickedButton)


    End Sub

    ''' <summary>
    ''' Builds a new Font from the button's current one with only the style changed to bold.
    ''' </summary>
    Private Sub BoldButton(ByVal clickedButton As Button)
        clickedButton.Font = New Font(clickedButton.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Resets every control in tlpMenu to the system colour, then highlights the clicked button in
    ''' light green and switches to its tab. The loop variable is typed Button, so tlpMenu is
    ''' expected to hold only buttons.
    ''' </summary>
    Private Sub UpdateOptionTabsAndMenu(ByVal clickedButton As Button)

        ' Reset the background color of all of the buttons, and lets set the one for the chosen one.
        Dim eachButton As Button
        For Each eachButton In tlpMenu.Controls
            eachButton.BackColor = SystemColors.Control
        Next

        If (Not (clickedButton Is Nothing)) Then
            clickedButton.BackColor = Color.LightGreen

            UpdateTabsAndMenu(clickedButton)

        End If
    End Sub


#End Region

#Region "Shift Times"

    ''' <summary>
    ''' Drops seconds, fractions and whole days: 08:15:42.5 becomes 08:15:00, and 1.02:00:00 becomes
    ''' 02:00:00 because only Hours and Minutes are kept.
    ''' </summary>
    Private Shared Function fnOnlyHourAndMinuteForTime(ByVal time As TimeSpan) As TimeSpan
        Return New TimeSpan(time.Hours, time.Minutes, 0)
    End Function

#End Region

#Region "Time Up Down Buttons"
    ''' <summary>
    ''' Steps the timeout picker up by 30 seconds; a result past MaxDate wraps round to MinDate
    ''' instead of being rejected.
    ''' </summary>
    Private Sub BtnUpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpActivityTimeout.Click
        'Add half a minute to the activity time if it goes over the max choose because it resets
        Dim numOfMinutesToAdd As Double = 0.5
        Dim newTime As DateTime = Me.dtpActivityTimeout.Value.AddMinutes(numOfMinutesToAdd)
        If (newTime.CompareTo(Me.dtpActivityTimeout.MaxDate) > 0) Then
            Me.dtpActivityTimeout.Value = Me.dtpActivityTimeout.MinDate
        Else
            Me.dtpActivityTimeout.Value = newTime
        End If
    End Sub

    ''' <summary>
    ''' Steps the timeout picker down by 30 seconds; a result before MinDate wraps round to MaxDate.
    ''' </summary>
    Private Sub BtnDownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDownActivityTimeout.Click
        'Remove half a minute from the activity time if it goes under the min choose because it resets
        Dim numOfMinutesToAdd As Double = -0.5
        Dim newTime As DateTime = Me.dtpActivityTimeout.Value.AddMinutes(numOfMinutesToAdd)
        If (newTime.CompareTo(Me.dtpActivityTimeout.MinDate) < 0) Then
            Me.dtpActivityTimeout.Value = Me.dtpActivityTimeout.MaxDate
        Else
            Me.dtpActivityTimeout.Value = newTime
        End If
    End Sub
#End Region


#Region "General Tab"

    ''' <summary>
    ''' Image index 0 marks checked and 1 unchecked, the same convention the other checkbox handlers
    ''' use.
    ''' </summary>
    Private Sub CheckedChangeEventhandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEnableVerboseLogging.CheckedChanged
        'Sets image depending on the checked state
        If (Me.cbEnableVerboseLogging.Checked) Then
            Me.cbEnableVerboseLogging.ImageIndex = 0
        Else
            Me.cbEnableVerboseLogging.ImageIndex = 1
        End If
    End Sub

#End Region

#Region "Recode"

    Private Sub CheckedChangeEventHandler_RecodeReasonsRequired(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbRecodeReasonRequired.CheckedChanged
        If (Me.cbRecodeReasonRequired.Checked) Then
            Me.cbRecodeReasonRequired.ImageIndex = 0
        Else
            Me.cbRecodeReasonRequired.ImageIndex = 1
        End If
    End Sub

#End Region


#Region "RFID Tab"

    ''' <summary>
    ''' Shared by the badge-reader and duplicate-tag radio buttons. CheckedChanged fires for both
    ''' the button losing and the one gaining the check, so both images update, and the port list is
    ''' enabled only while the COM option is checked.
    ''' </summary>
    Private Sub RFIDTagDupleClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoUSBBasedBadge.CheckedChanged, rdoCOMBasedBadge.CheckedChanged, rdoWarnAndDisable.CheckedChanged, rdoWarnOnly.CheckedChanged

        If sender Is rdoCOMBasedBadge Then
            cboBadgeReaderPort.Enabled = rdoCOMBasedBadge.Checked
        End If

        ' Only RadioButton events are wired to this handler, which the DirectCast relies on.
        Dim radButton As RadioButton = DirectCast(sender, RadioButton)
        If radButton.Checked Then
            radButton.Image = My.Resources.CheckSmall
        Else
            radButton.Image = My.Resources.DeleteSmall
        End If
    End Sub


#End Region

#Region "Snapshot"

    ''' <summary>
    ''' Enables the login panel and registers both fields with the validator as not blank while SQL
    ''' login is in use; clearing the box removes them, so blank fields no longer count against the
    ''' form.
    ''' </summary>
    Private Sub cbSnapshotUseSQLLogin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSnapshotUseSQLLogin.CheckedChanged
        pnlSnapshotSQLLogin.Enabled = cbSnapshotUseSQLLogin.Checked
        If (cbSnapshotUseSQLLogin.Checked) Then
            validator.AddNotBlank(txtSnapshotSQLUser, App.Configuration.SQLUser)
            validator.AddNotBlank(txtSnapshotSQLPassword, App.Configuration.SQLPassword)
        Else
            validator.RemoveControl(Me.txtSnapshotSQLUser)
            validator.RemoveControl(Me.txtSnapshotSQLPassword)
        End If
    End Sub

#End Region

#Region "Database Tab"

    ''' <summary>
    ''' Tests the string by opening and closing a connection, storing it in verifiedConnectionString
    ''' only on success. SqlException and other exceptions each get their own error dialog with the
    ''' message, and leave the stored string unchanged.
    ''' </summary>
    Private Sub ValidateConnection(ByVal connectionString As String)

        Dim verifyConnectionString As String = connectionString

        Try
            Using connection As New SqlClient.SqlConnection
                connection.ConnectionString = verifyConnectionString
                connection.Open()
                connection.Close()
            End Using

            Me.verifiedConnectionString = verifyConnectionString
            MessageBox.Show("Connection Valid" & Environment.NewLine & _
                            "Data source and Catalog to by appended to procedure and tables.", _
                            "Valid Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As SqlClient.SqlException
            MessageBox.Show(ex.Message, "Error Connecting to Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "General Error Connecting to Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' writes out the details within a structured connection string builder
    ''' and returns the resulting connection string.
    ''' </summary>
    ''' <returns>The connection string built from the snapshot database settings.</returns>
    Private Function WriteSqlBuilderIntoStructuredConnectionStringBuilder() As String
        ' Sqlconnection builder to quickly build the connection string
        Dim sqlConnStringBuilder As New SqlClient.SqlConnectionStringBuilder

        With sqlConnStringBuilder
            .ApplicationName = My.Application.Info.ProductName
            ' Five seconds keeps a test against an unreachable server from holding up the form for
            ' long.
            .ConnectTimeout = 5 'seconds.
            .DataSource = txtSnapShotSQLDataSource.Text
            .InitialCatalog = txtSnapshotInitialCatalog.Text
            ' Same rule as WriteOptions: integrated security when the SQL-login box is clear,
            ' otherwise the user and password from the text boxes.
            If Not (cbSnapshotUseSQLLogin.Checked) Then
                .IntegratedSecurity = True
            Else
                .IntegratedSecurity = False
                .UserID = txtSnapshotSQLUser.Text
                .Password = txtSnapshotSQLPassword.Text
            End If
        End With

        Return sqlConnStringBuilder.ConnectionString
    End Function

#End Region

#Region "Cathedral"

#Region "Checked"

    ''' <summary>
    ''' Shared by the four enable boxes: sets the icon, then uses the Tag text to choose which logic
    ''' box and criteria box follow the checked state. A Tag matching none of the four cases only
    ''' changes the icon.
    ''' </summary>
    Private Sub CheckedChangeEventHandler_InsertCharacteristic(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbProductGroupEnable.CheckedChanged, cbSubType1Enable.CheckedChanged, cbSubType2Enable.CheckedChanged, cbInsertCharacteristicEnable.CheckedChanged

        Dim cbSender As CheckBox = CType(sender, CheckBox)
        If (cbSender.Checked = True) Then
            cbSender.ImageIndex = 0
        Else
            cbSender.ImageIndex = 1
        End If

        Select Case cbSender.Tag
            Case "Insert Characteristic"
                'Enables the logic for the insert characteristic widgets.
                cbInsertCharacteristicLogic.Enabled = cbSender.Checked
                txtInsertCharacteristicCriteria.Enabled = cbSender.Checked

            Case "Sub Type 1"
                'Enables the logic for the subtype1 widgets.
                cbSubType1Logic.Enabled = cbSender.Checked
                txtSubType1Criteria.Enabled = cbSender.Checked

            Case "Sub Type 2"
                'Enables the logic for the subtype2 widgets.
                cbSubType2Logic.Enabled = cbSender.Checked
                txtSubType2Criteria.Enabled = cbSender.Checked

            Case "Product Group"
                'Enables the logic for the product group widgets.
                cbProductGroupLogic.Enabled = cbSender.Checked
                txtProductGroupCriteria.Enabled = cbSender.Checked

        End Select

    End Sub

    ''' <summary>
    ''' Each logic box labels itself "All" when checked and "Any" when not.
    ''' </summary>
    Private Sub CheckedChangeEventHandler_CathedralLogic(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbProductGroupLogic.CheckedChanged, cbSubType2Logic.CheckedChanged, cbSubType1Logic.CheckedChanged, cbInsertCharacteristicLogic.CheckedChanged

        Dim cbSender As CheckBox = CType(sender, CheckBox)
        If (cbSender.Checked = True) Then
            cbSender.Text = "All"
        Else
            cbSender.Text = "Any"
        End If

    End Sub

#End Region

#End Region


End Class
