Imports System.Collections.Generic

Imports Westwind.Utilities

Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Windows.Forms
Imports RenleTro.CabineTRACK
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.FTDI

Partial Public Class frmOptions
    Inherits Form

    ''' <summary>
    ''' The constructor stores the reader control and the view-only flag before the form loads.
    ''' OnLoad and InitializeForm both read these fields, so they have to be set here and not later.
    ''' </summary>
    Public Sub New(ByVal ReaderCtrl As M5eControl, ByVal ViewOnly As Boolean)

        'This call is required by the Windows Form Designer
        InitializeComponent()

        mReaderCtrl = ReaderCtrl
        mReadOnlyMode = ViewOnly

        btnTestConnection.Visible = False

        lblRG900Status.Text = Nothing
        lblRG900Info.Text = Nothing
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' If this is a snap-shot, then never allow settings to be changed since we get them from the cathedral anyway
        For Each page As TabPage In tbcOptions.TabPages
            ' Disabling a TabPage also blocks input to every control on it. In view-only mode the
            ' dialog still fills in and shows every value, but nothing can be edited.
            page.Enabled = Not mReadOnlyMode
        Next

        mFocusedControl = Nothing
        ' Each time the dialog opens, it starts on the General section with no remembered focus,
        ' whatever page was active when it last closed.
        UpdateOptionTabsAndMenu(btnGeneral)
        BoldButton(btnGeneral)

        ' Populate the RG900 serial number list
        cboRG900SerialNumber.Items.Clear()

        Dim Devices As List(Of FTDI.DeviceInfo) = Nothing
        ' Error is a Visual Basic keyword, so the variable name is bracketed. Both arguments are
        ' filled in by GetDeviceList, and the list is only walked when that call returns True.
        Dim [Error] As FTDI.StatusCode = Nothing

        If FTDIUSBPort.GetDeviceList(Devices, [Error]) Then
            Dim Device As FTDI.DeviceInfo

            For Each Device In Devices
                If Device.ID = &H403A629UI Then
                    ' Only devices whose ID equals this constant are listed. Each match is
                    ' selected as it is added, so when several match, the last one stays selected
                    ' until InitializeForm chooses from the configuration.
                    cboRG900SerialNumber.SelectedIndex = cboRG900SerialNumber.Items.Add(Device.SerialNumber)
                End If
            Next
        End If

        PopulatePorts()

        cboFilterValue.Items.Clear()
        Dim Value As FilterValues
        For Each Value In [Enum].GetValues(GetType(FilterValues))
            ' GetValues returns the enum values in order of their underlying numbers. Names
            ' starting with "_" are left out, so list positions line up with enum values only
            ' while no skipped name comes before a kept one.
            If Not Value.ToString.StartsWith("_") Then cboFilterValue.Items.Add(String.Format("{0}", Value))
        Next

        ' The validator must exist before InitializeForm, which registers the IP, help link, power
        ' and SQL fields with it. ValidateInput then queries those registrations.
        validator = New FormValidator
        ' When the validator moves focus to a failing control, this handler brings that control's
        ' tab page forward so the user can see the field.
        AddHandler validator.MovingFocusToControl, AddressOf mValidator_MovingFocusToControl

        InitializeForm()
    End Sub

    Private Sub PopulatePorts()

        ' GetPortNames lists the serial ports present right now. A port saved in the configuration
        ' but now unplugged will not be found when InitializeForm selects it.
        Dim Ports As String() = System.IO.Ports.SerialPort.GetPortNames()

        cboBadgeReaderPort.Items.Clear()
        Array.Sort(Ports, New RenleTro.Communications.PortSorter())

        For Each Port As String In Ports
            cboBadgeReaderPort.Items.Add(Port)
            ' The same names also go into the RG900 list, after any FTDI serial numbers, so that
            ' reader can be chosen either by serial number or by COM port.
            cboRG900SerialNumber.Items.Add(Port)
        Next

    End Sub

    Private Sub btnSetNewPassword_Click(ByVal o As Object, ByVal e As System.EventArgs) Handles btnSetNewPassword.Click

        ' The text typed as the current password goes through EncryptStringMD5 and is compared
        ' with the stored value. The configuration therefore holds only the encoded form, and the
        ' new password is stored the same way.
        If Security.EncryptStringMD5(txtCurrentPassword.Text) = App.Configuration.InstalledResourceCode Then
            If txtNewPassword1.Text = txtNewPassword2.Text Then

                App.Configuration.InstalledResourceCode = Security.EncryptStringMD5(txtNewPassword1.Text)
                ' The change is written to disk at once, so it is kept even if the dialog is later
                ' cancelled.
                App.Configuration.Write()

                ' The three boxes are cleared only after a successful change. On a mismatch the
                ' typed text stays, so the user can correct it.
                txtCurrentPassword.Text = Nothing
                txtNewPassword1.Text = Nothing
                txtNewPassword2.Text = Nothing

            Else
                BigMessageBox.Show("The new passwords do not match.", "Problem Setting Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            BigMessageBox.Show("The current password is not correct.", "Problem Setting Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


    End Sub

    Private Sub btnSetNewPassword2_Click(ByVal o As Object, ByVal e As System.EventArgs) Handles btnSetNewPassword2.Click

        ' This uses the same check, encode and write steps as the first password, but against
        ' InstalledResourceCode2.
        If Security.EncryptStringMD5(txtPassword2Current.Text) = App.Configuration.InstalledResourceCode2 Then
            If txtPassword2New1.Text = txtPassword2New2.Text Then

                App.Configuration.InstalledResourceCode2 = Security.EncryptStringMD5(txtPassword2New1.Text)
                App.Configuration.Write()

                txtPassword2Current.Text = Nothing
                txtPassword2New1.Text = Nothing
                txtPassword2New2.Text = Nothing

            Else
                BigMessageBox.Show("The new passwords do not match.", "Problem Setting Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            BigMessageBox.Show("The current password is not correct.", "Problem Setting Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


    End Sub

    Private Sub btnSetNewPassword3_Click(ByVal o As Object, ByVal e As System.EventArgs) Handles btnSetNewPassword3.Click

        ' The third password button reads and writes InstalledResourceCode4, not a property
        ' numbered 3.
        If Security.EncryptStringMD5(txtPassword3Current.Text) = App.Configuration.InstalledResourceCode4 Then
            If txtPassword3New1.Text = txtPassword3New2.Text Then

                App.Configuration.InstalledResourceCode4 = Security.EncryptStringMD5(txtPassword3New1.Text)
                App.Configuration.Write()

                txtPassword3Current.Text = Nothing
                txtPassword3New1.Text = Nothing
                txtPassword3New2.Text = Nothing

            Else
                BigMessageBox.Show("The new passwords do not match.", "Problem Setting Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            BigMessageBox.Show("The current password is not correct.", "Problem Setting Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub btnSnapshotTestSqlConnectionString_Click(ByVal o As Object, ByVal e As System.EventArgs) Handles btnSnapshotTestSqlConnectionString.Click

        ' The button is disabled while the connection test runs on the UI thread, which blocks
        ' repeat clicks until ValidateConnection returns.
        btnSnapshotTestSqlConnectionString.Enabled = False
        ValidateConnection(WriteSqlBuilderIntoStructuredConnectionStringBuilder())
        btnSnapshotTestSqlConnectionString.Enabled = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' WriteOptions runs only after every check passes. Setting DialogResult on a dialog shown
        ' with ShowDialog then closes it with OK.
        If ValidateInput() Then
            WriteOptions()
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public Sub mValidator_MovingFocusToControl(ByVal Ctrl As Control)

        ' TryCast gives Nothing when the control sits in a group box or panel rather than directly
        ' on a TabPage.
        Me.UpdateTabsAndMenu(TryCast(Ctrl.Parent, TabPage), Nothing)
    End Sub

    Private Sub InitializeForm()
        validator.AddIPAddress(txtHostIPAdrs, App.Configuration.HostIPAdrs)
        txtStationName.Text = App.Configuration.StationName

        BadgeControl.NormalizeInactivityTimespan(App.Configuration.InactivityTimeout)
        ' The timeout is added to a fixed date so the picker can show it as a time of day. For
        ' example, a 15 minute timeout shows as 00:15 on 1 January 2000; only the time part is
        ' meaningful.
        dtpActivityTimeout.Value = New DateTime(2000, 1, 1).Add(App.Configuration.InactivityTimeout)

        cbRecodeReasonRequired.Checked = App.Configuration.RecodeReasonRequired
        cbEnableVerboseLogging.Checked = App.Configuration.VerboseLoggingEnabled

        If App.Configuration.BadgeReaderIsUSB Then
            rdoCOMBasedBadge.Checked = False
            rdoUSBBasedBadge.Checked = True
        Else
            rdoUSBBasedBadge.Checked = False
            rdoCOMBasedBadge.Checked = True
            ' FindStringExact returns -1 when the saved port is not in the current list. That
            ' leaves no selection, and ValidateInput then refuses COM mode until a port is picked.
            cboBadgeReaderPort.SelectedIndex = cboBadgeReaderPort.FindStringExact(App.Configuration.BadgeReaderComPort)
        End If

        validator.AddNotBlank(txtHelpLink, App.Configuration.HelpScreenLink)

        ' The stored number is used directly as a list position. An out-of-range value makes
        ' SelectedIndex throw ArgumentOutOfRangeException.
        cboFilterValue.SelectedIndex = App.Configuration.CALVENEX96_FilterValue
        txtMfrCode.Text = App.Configuration.CALVENEX96_MfrCode.ToString
        txtPlantCode.Text = App.Configuration.CALVENEX96_PlantCode.ToString
        txtStationId.Text = App.Configuration.CALVENEX96_StationId.ToString

        rdoWarnAndDisable.Checked = App.Configuration.DuplicateTagWarnAndDisable
        ' Both radio buttons are set from one flag, so exactly one of them starts out checked.
        rdoWarnOnly.Checked = Not App.Configuration.DuplicateTagWarnAndDisable

        ' Each shift start is shown on today's date. ValidateInput compares only the TimeOfDay
        ' parts, so the date has no effect.
        dtpShift1StartTime.Value = DateTime.Now.Date.Add(App.Configuration.Shift1StartTime)
        dtpShift2StartTime.Value = DateTime.Now.Date.Add(App.Configuration.Shift2StartTime)
        dtpShift3StartTime.Value = DateTime.Now.Date.Add(App.Configuration.Shift3StartTime)

        ' FindString matches the first item that starts with the saved text, ignoring case. This
        ' can pick either an FTDI serial number or a COM port name, and gives -1, meaning no
        ' selection, when nothing matches.
        cboRG900SerialNumber.SelectedIndex = cboRG900SerialNumber.FindString(App.Configuration.RG900_SerialNumber)
        ' The allowed power range comes from the reader control, so mReaderCtrl must not be
        ' Nothing when the dialog loads.
        validator.AddDouble(txtRG900Power, App.Configuration.RG900_TxPower_dBm, mReaderCtrl.MinTxPower_dBm, mReaderCtrl.MaxTxPower_dBm, 5)

        cbInsertCharacteristicEnable.Checked = App.Configuration.CW_InsertCharacteristicEnabled
        cbInsertCharacteristicLogic.Checked = App.Configuration.CW_InsertCharacteristicLogic
        txtInsertCharacteristicCriteria.Text = App.Configuration.CW_InsertCharacteristicCriteria

        cbSubType1Enable.Checked = App.Configuration.CW_SubType1Enabled
        cbSubType1Logic.Checked = App.Configuration.CW_SubType1Logic
        txtSubType1Criteria.Text = App.Configuration.CW_SubType1Criteria

        cbSubType2Enable.Checked = App.Configuration.CW_SubType2Enabled
        cbSubType2Logic.Checked = App.Configuration.CW_SubType2Logic
        txtSubType2Criteria.Text = App.Configuration.CW_SubType2Criteria

        cbProductGroupEnable.Checked = App.Configuration.CW_ProductGroupEnabled
        cbProductGroupLogic.Checked = App.Configuration.CW_ProductGroupLogic
        txtProductGroupCriteria.Text = App.Configuration.CW_ProductGroupCriteria

        txtCathedralWarningMessage.Text = App.Configuration.CW_WarningMessage

        validator.AddNotBlank(txtSnapShotSQLDataSource, App.Configuration.SQLDataSource)
        validator.AddNotBlank(txtSnapshotInitialCatalog, App.Configuration.SQLSnapshotInitialCatalog)
        ' The checkbox means SQL login, which is the opposite of integrated security, so the
        ' stored flag is inverted.
        cbSnapshotUseSQLLogin.Checked = Not App.Configuration.SQLIntegratedSecurity
        ' This baseline is captured after every field is filled. ValidateInput compares against
        ' it, so only edits made in this dialog count as an untested connection change.
        verifiedConnectionString = WriteSqlBuilderIntoStructuredConnectionStringBuilder()
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure. The failing section is
    ''' brought forward, its control is selected, and False keeps btnOK_Click from calling
    ''' WriteOptions.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        ' Shift start times must strictly increase within one day. For example, 06:00, 14:00 and
        ' 22:00 passes, but a third shift of 14:00 fails because CompareTo returns 0.
        If dtpShift1StartTime.Value.TimeOfDay.CompareTo(dtpShift2StartTime.Value.TimeOfDay) >= 0 Then
            MessageBox.Show("Second Shift must begin after the first shift begins." & vbCrLf & vbCrLf & "Please correct the problem.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dtpShift2StartTime.Focus()
            Return False
        End If

        If dtpShift2StartTime.Value.TimeOfDay.CompareTo(dtpShift3StartTime.Value.TimeOfDay) >= 0 Then
            MessageBox.Show("Third Shift must begin after the second shift begins." & vbCrLf & vbCrLf & "Please correct the problem.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dtpShift3StartTime.Focus()
            Return False
        End If

        If Not validator.IsControlValid(txtHostIPAdrs) Then
            BigMessageBox.Show("The IP address of the host computer (cathedral part) must be specified correctly." & vbCrLf & vbCrLf &
                                "Please correct the problem.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            UpdateOptionTabsAndMenu(btnGeneral)
            txtHostIPAdrs.Select()
            Return False
        End If

        If Not validator.IsControlValid(txtHelpLink) Then
            If BigMessageBox.Show("The help screen link as specified is not a valid web address. " &
                                   "Without this address, you will not be able to view context-sensitive help." & vbCrLf & vbCrLf &
                                   "Are you sure that you want to leave this address blank?", "Possible Problem with Help Link", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then
                UpdateOptionTabsAndMenu(btnGeneral)
                txtHelpLink.Select()
                Return False
            End If
        End If

        If rdoUSBBasedBadge.Checked Then
            Dim DeviceID As UInteger = 0
            Dim SerialNumber As String = Nothing
            ' BadgeReaderComPort is changed here, during validation, before any later check can
            ' still return False.
            App.Configuration.BadgeReaderComPort = "USB"

            ' When a USB reader is found, DetectUSBReader returns its device ID through the first
            ' argument, and the decimal form of that ID replaces "USB". Answering Yes when none is
            ' found keeps "USB" and continues.
            If Not BarcodeControl.DetectUSBReader(DeviceID, SerialNumber) Then
                If BigMessageBox.Show("No USB badge reader was detected." + vbNewLine + vbNewLine +
                                       "Would you like to ignore this error and accept the setting?",
                                       "Possible Problem with Help Link", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then
                    UpdateOptionTabsAndMenu(btnGeneral)
                    grpBadgeScanner.Select()
                    Return False
                End If
            Else
                App.Configuration.BadgeReaderComPort = DeviceID.ToString
            End If

        ElseIf rdoCOMBasedBadge.Checked Then

            ' A port must be chosen before the detection call, because DetectReader is given the
            ' combo box text.
            If cboBadgeReaderPort.SelectedIndex = -1 Then
                BigMessageBox.Show("No COM badge reader was selected." + vbNewLine + vbNewLine +
                                    "Please select the appropriate COM port for the badge reader.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                UpdateOptionTabsAndMenu(btnGeneral)
                cboBadgeReaderPort.Select()
                Return False
            End If

            If Not BarcodeControl.DetectReader(cboBadgeReaderPort.Text) Then
                BigMessageBox.Show("No COM badge reader has been detected on the specified serial port (" + cboBadgeReaderPort.Text + ")." + vbNewLine + vbNewLine +
                                   "Please attach the device and try again.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                UpdateOptionTabsAndMenu(btnGeneral)
                cboBadgeReaderPort.Select()
                Return False
            End If
        Else
            BigMessageBox.Show("Neither a USB nor a COM-based badge reader has been selected." + vbNewLine + vbNewLine +
                               "Please select a badge reader type.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            UpdateOptionTabsAndMenu(btnGeneral)
            grpBadgeScanner.Select()
            Return False

        End If


        ' Any one enabled warning rule is enough to make the warning text required, and whitespace
        ' alone counts as missing.
        If cbInsertCharacteristicEnable.Checked OrElse cbSubType1Enable.Checked OrElse cbSubType2Enable.Checked OrElse cbProductGroupEnable.Checked Then
            If String.IsNullOrWhiteSpace(txtCathedralWarningMessage.Text) Then
                BigMessageBox.Show("One or more cathredral warnings have been specified, however no warning message was provided." + vbNewLine + vbNewLine +
                                   "Please specify the warning message text that you would like to be displayed in this event.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                UpdateOptionTabsAndMenu(btnCathedral)
                txtCathedralWarningMessage.Select()
                Return False
            End If
        End If


        ' With AndAlso, the question is asked only when the data source fails validation.
        ' Answering Yes lets evaluation move on to the catalog check, and answering No stops
        ' there.
        If Not validator.IsControlValid(txtSnapShotSQLDataSource) AndAlso
           MessageBox.Show("The database server as specified does not appear to be a valid Sql Server. " &
                           "Without this address, you will not be able to guarantee that inventory information is properly maintained." & vbCrLf & vbCrLf &
                           "Are you sure that you want to leave this address blank?", "Possible Problem with Help Link", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            UpdateOptionTabsAndMenu(btnDatabase)
            txtSnapShotSQLDataSource.Select()
            Return False
        ElseIf Not validator.IsControlValid(txtSnapshotInitialCatalog) AndAlso
               MessageBox.Show("The database name as specified does not appear to be a valid Sql Server database. " &
                               "Without this address, you will not be able to guarantee that inventory information is properly maintained." & vbCrLf & vbCrLf &
                               "Are you sure that you want to leave this address blank?", "Possible Problem with Help Link", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            UpdateOptionTabsAndMenu(btnDatabase)
            txtSnapshotInitialCatalog.Select()
            Return False
        Else
            ' User name and password are required only for SQL login; integrated security skips
            ' both checks.
            If cbSnapshotUseSQLLogin.Checked Then
                If Not validator.IsControlValid(txtSnapshotSQLUser) Then
                    MessageBox.Show("The SQL user name must be specified if SQL authentication will be used." & vbCrLf & vbCrLf & "Please correct the problem.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    UpdateOptionTabsAndMenu(btnDatabase)
                    txtSnapshotSQLUser.Select()
                    Return False
                End If
                If Not validator.IsControlValid(txtSnapshotSQLPassword) Then
                    MessageBox.Show("The SQL user password must be specified if SQL authentication will be used. " & vbCrLf & vbCrLf & "Please correct the problem.", "Problem Shift Times", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    UpdateOptionTabsAndMenu(btnDatabase)
                    txtSnapshotSQLPassword.Select()
                    Return False
                End If
            End If
            ' Any difference between the current connection string and the one captured when the
            ' form opened needs confirmation. Answering Yes saves the untested settings.
            If verifiedConnectionString <> WriteSqlBuilderIntoStructuredConnectionStringBuilder() Then
                If BigMessageBox.Show("You have changed the way the system connects to the SQL database. " &
                                      "However, you have not opened the connection using the new information." & vbCrLf & vbCrLf &
                                      "Are you sure that you want to leave this unchecked?", "Possible Problem with Help Link", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then
                    UpdateOptionTabsAndMenu(btnDatabase)
                    txtSnapShotSQLDataSource.Select()
                    Return False
                End If
            End If
        End If
        Return True
    End Function

End Class
