' Switches the main form between its tag-handling modes and parses bay numbers for bay tags.
' SetRunMode is the single entry point for a mode change: it clears the highlight on every menu
' button, lights the chosen one, loads that mode's reason codes and shows its tab. Kill and
' Rewrite need a password first, and Initialize needs either a password (after a duplicate-tag
' lockout) or a station log-on. When a check fails, SetRunMode calls itself with the previous
' button. m_selectedModeButton records the last mode that was accepted.
Imports RenleTro.Windows.Forms.Extensions.ProgressExtension
Imports RenleTro.Windows.Forms.Extensions.NumericUpDownExtension
Imports RenleTro.Windows.Forms.Extensions.ControlExtension
Imports RenleTro.Windows.Forms.Extensions.TextBoxExtension
Imports RenleTro.Windows.Forms.Extensions.ComboBoxExtension
Imports RenleTro.RFID
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.Extensions.ExceptionExtensions
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Logger

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Data Members"
    ''' <summary>
    ''' Each value names a station activity. The mode switch below selects by the buttons' Tag
    ''' strings, not by these values.
    ''' </summary>
    Protected Enum RunModes
        Idle
        TagInitialization
        ReadTags
        RecodeTags
        ReadTagForItemNumber
        KillTags
        ReadTagForKill
        RepairFinishTags
        ReadTagForRepairFinish
        PaintRecodeTag
        EmployeeTagInit
        BayTagInit
        RewriteTags
        ReadTagForRewrite
    End Enum
    ''' <summary>
    ''' Set only at the end of a successful SetRunMode. Refusal paths read it to return to the
    ''' previous mode.
    ''' </summary>
    Dim m_selectedModeButton As System.Windows.Forms.Button
#End Region

#Region "Window Events"
    ''' <summary>
    ''' Tab indices by Tag: Recode 0, Kill 1, InitializeTag 2, RepairTag 3, ReadTag 4, PaintRecode
    ''' 5, EmployeeTagInit 6, BayTagInit 7, RewriteTag 8.
    ''' </summary>
    Private Sub SetRunMode(ByVal selectedButton As System.Windows.Forms.Button)
        btnMenuRecodeTag.BackColor = SystemColors.Control
        btnMenuInitTag.BackColor = SystemColors.Control
        btnMenuRewrite.BackColor = SystemColors.Control
        btnMenuKillTag.BackColor = SystemColors.Control
        btnMenuRepairTag.BackColor = SystemColors.Control
        btnMenuReadTag.BackColor = SystemColors.Control
        btnMenuPaintedRecode.BackColor = SystemColors.Control
        btnMenuEmployeeTag.BackColor = SystemColors.Control
        btnMenuBayTag.BackColor = SystemColors.Control

        ' Leaving Kill mode always switches multi-kill off. If multi-kill was active, shown by a
        ' green button, the single-kill button is disabled first.
        If selectedButton.Tag <> "Kill" Then
            If btnEnableMultiKill.BackColor = Color.LightGreen Then
                btnKillTag.Enabled = False
            End If
            SetMultiKillMode(False, True)
        End If

        If Not selectedButton Is Nothing Then
            selectedButton.BackColor = Color.LightGreen

            ' Only proceed if we did not just press the same button
            If Not m_selectedModeButton Is selectedButton OrElse selectedButton Is btnMenuInitTag Then
                ' Init passes the guard even when it is already selected, so that a duplicate-tag
                ' lockout can still be cleared.
                Select Case CStr(selectedButton.Tag)
                    Case "Recode"
                        LoadModeReasonCodes(cbRecodeReasonCode, "Recode")
                        tbcModes.SelectedIndex = 0
                    Case "PaintRecode"
                        LoadModeReasonCodes(cbPaintReasonCode, "PaintRecode")
                        tbcModes.SelectedIndex = 5
                        GetColorCodesFromMasterTable()
                        LogPaintTag(False)
                    Case "Kill"
                        LoadModeReasonCodes(cbKillReasonCode, "Kill")

                        If Not CheckPassword(App.Configuration.InstalledResourceCode2) Then
                            ' Falling back to a previous Kill would prompt again, so Recode is
                            ' used instead.
                            If CStr(m_selectedModeButton.Tag) = "Kill" Then m_selectedModeButton = btnMenuRecodeTag
                            SetRunMode(m_selectedModeButton)
                            Exit Sub
                        End If
                        tbcModes.SelectedIndex = 1

                        RenleTro.Windows.Forms.BigMessageBox.Show("Killed tags can no longer be read. Please make sure all requirements for killing tags are met before continuing.", "Kill Tags", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                    Case "RepairTag"
                        LoadModeReasonCodes(cbRepairReasonCode, "RepairTag")
                        tbcModes.SelectedIndex = 3
                    Case "RewriteTag"
                        If Not CheckPassword(App.Configuration.InstalledResourceCode2) Then
                            If CStr(m_selectedModeButton.Tag) = "RewriteTag" Then m_selectedModeButton = btnMenuRecodeTag
                            SetRunMode(m_selectedModeButton)
                            Exit Sub
                        End If
                        tbcModes.SelectedIndex = 8
                    Case "InitializeTag"
                        'If we are disabled on duplicate exit routine
                        If App.Configuration.InDuplicateTagDisableState Then
                            ' This clears the lockout and saves the configuration so that it
                            ' persists.
                            If CheckPassword(App.Configuration.InstalledResourceCode) Then
                                App.Configuration.InDuplicateTagDisableState = False
                                App.Configuration.Write()
                                lblTagInitDisabled.Visible = App.Configuration.InDuplicateTagDisableState
                                ' The previous mode is set to ReadTag so that the recursive call
                                ' does not take the "same button" exit below. It reaches the
                                ' reason-code load and the log-on check instead.
                                m_selectedModeButton = btnMenuReadTag
                                SetRunMode(btnMenuInitTag)
                                ' The recursive call has selected Init, or refused it and chosen
                                ' another mode; either way nothing is left to do here.
                                Exit Sub
                            Else
                                ' A refused Init must not stay the previous mode, or the call
                                ' below would ask for the password again.
                                If CStr(m_selectedModeButton.Tag) = "InitializeTag" Then m_selectedModeButton = btnMenuRecodeTag
                                SetRunMode(m_selectedModeButton)
                                Exit Sub
                            End If
                        ElseIf m_selectedModeButton Is selectedButton Then
                            ' Init is already active and not locked, so nothing needs reloading.
                            Exit Sub
                        Else
                            LoadModeReasonCodes(cbInitReasonCode, "Initialize")

                            ' Tag initialization needs a logged-on station. Without one, the mode
                            ' reverts as on a refused password.
                            If m_stationAccess Is Nothing Then
                                RenleTro.Windows.Forms.BigMessageBox.Show("A station log on is required to initialize tags.", "Initialize Tags", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
                                If CStr(m_selectedModeButton.Tag) = "InitializeTag" Then m_selectedModeButton = btnMenuRecodeTag
                                SetRunMode(m_selectedModeButton)
                                Exit Sub
                            End If
                        End If

                        tbcModes.SelectedIndex = 2
                    Case "ReadTag"
                        tbcModes.SelectedIndex = 4
                    Case "EmployeeTagInit"
                        tbcModes.SelectedIndex = 6
                    Case "BayTagInit"
                        tbcModes.SelectedIndex = 7
                End Select

                ' Reached only when every check passed, so a refused mode never becomes the
                ' remembered one.
                m_selectedModeButton = selectedButton
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both arguments are ignored. Each call re-checks every bay-tag control through the validator
    ''' and also requires read/write to be allowed.
    ''' </summary>
    Private Sub UpdateBayWriteTagButton(ByVal ctrl As System.Windows.Forms.Control, ByVal valid As Boolean)
        btnBayWriteTag.Enabled = AllowReadWrite() AndAlso m_bayTagValidator.AllControlsAreValid()
    End Sub

    Private Sub llbHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles llbHelp.Click
        Try
            ' A blank or whitespace link does nothing. Otherwise the shell opens the link with its
            ' default handler.
            If Not String.IsNullOrWhiteSpace(App.Configuration.HelpScreenLink) _
                Then Process.Start(App.Configuration.HelpScreenLink)
        Catch ex As Exception
            ' Failures are logged rather than shown to the user, so a bad link leaves the form
            ' running.
            AppLogger.LogMsg(LogLevel.Error, "Unable to open help screen: {0}", ex.Message)
        End Try
    End Sub
#End Region

End Class

''' <summary>
''' Holds the parts of a bay number entered for a bay tag.
''' </summary>
Public Class CALVENEXBay
    ''' <summary>
    ''' Matches 10 or 5 characters: three uppercase letters or digits followed by 7 or 2 digits.
    ''' Lowercase input does not match.
    ''' </summary>
    Public Const CALVENEXBayTagPattern As String = "^([0-9A-Z]{3}[0-9]{7}|[0-9A-Z]{3}[0-9]{2})$"

    Public Warehouse As String
    Public Aisle As String
    Public Bay As Byte
    Public Shelf As Byte
    ''' <summary>
    ''' Shelf and Slot stay 0 for the 5-character form.
    ''' </summary>
    Public Slot As UInt16

    ''' <summary>
    ''' Reads a bay number typed as the pattern allows: warehouse (1 character), aisle (2), bay (2
    ''' digits), then in the long form shelf (2 digits) and slot (3 digits).
    ''' </summary>
    Public Sub New(ByVal bayNumber As String)
        ' Input is validated before any Substring call, so the fixed offsets below cannot run past
        ' the end. A null input makes Regex.IsMatch throw instead.
        If Not System.Text.RegularExpressions.Regex.IsMatch(bayNumber, CALVENEXBayTagPattern) Then Throw New ArgumentException("Not a bay number: " & bayNumber)
        Warehouse = bayNumber.Substring(0, 1)
        Aisle = bayNumber.Substring(1, 2)
        Bay = CByte(bayNumber.Substring(3, 2))
        ' For example, "W0A0304012" gives Warehouse "W", Aisle "0A", Bay 3, Shelf 4 and Slot 12.
        ' "W0A03" sets only Warehouse "W", Aisle "0A" and Bay 3.
        If bayNumber.Length = 10 Then
            Shelf = CByte(bayNumber.Substring(5, 2))
            Slot = CUShort(bayNumber.Substring(7, 3))
        End If
    End Sub

End Class
