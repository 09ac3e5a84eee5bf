Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Windows.Forms

    ''' <summary>
    ''' Checks the input controls of a form. Each control given gets one rule; the rule runs when the
    ''' control is added, when its text changes and when it is left. An invalid control is shown with
    ''' a coloured background, and ControlValidated tells the form, which then enables or disables
    ''' its buttons (AllControlsAreValid). A control left with a wrong (non-blank) entry gets the
    ''' focus back; MovingFocusToControl comes first, so the form can show the page that holds it.
    ''' With SelectAllOnEnter a text box's text is selected when it is entered, so that a new scan or
    ''' entry replaces it. InitialValue, when not Nothing, is written into the control.
    ''' </summary>
    Public Class FormValidator

        Public Delegate Function CustomValidator(ByVal Ctrl As Control) As Boolean
        Public Delegate Sub ControlValidatedEventHandler(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        Public Delegate Sub MovingFocusToControlEventHandler(ByVal Ctrl As Control)

        ''' <summary>Raised after every check of a control with its result.</summary>
        Public Event ControlValidated As ControlValidatedEventHandler
        ''' <summary>Raised just before the focus is sent back to a control that was left invalid.</summary>
        Public Event MovingFocusToControl As MovingFocusToControlEventHandler

        Public Shared ReadOnly InvalidBackColor As Color = Color.MistyRose

        Private Class Entry
            Public Rule As CustomValidator
            Public SelectAllOnEnter As Boolean
            Public BackColor As Color
            Public IsValid As Boolean
        End Class

        Private ReadOnly mEntries As New Dictionary(Of Control, Entry)
        ' The control the focus is being sent back to; no other refocus starts meanwhile.
        Private mRefocusing As Control

        ''' <summary>The text must not be blank.</summary>
        Public Sub AddNotBlank(ByVal Ctrl As Control, ByVal InitialValue As Object)
            Add(Ctrl, InitialValue, Function(c) c.Text.Trim() <> "", False)
        End Sub

        ''' <summary>A whole number from MinValue to MaxValue (blank passes only with AllowBlank).</summary>
        Public Sub AddInteger(ByVal Ctrl As Control, ByVal InitialValue As Object, ByVal MinValue As Integer, ByVal MaxValue As Integer,
                              ByVal AllowBlank As Boolean, ByVal SelectAllOnEnter As Boolean)
            Add(Ctrl, InitialValue,
                Function(c)
                    Dim v As Integer
                    If c.Text.Trim() = "" Then Return AllowBlank
                    Return Integer.TryParse(c.Text.Trim(), v) AndAlso v >= MinValue AndAlso v <= MaxValue
                End Function, SelectAllOnEnter)
        End Sub

        ''' <summary>A number from MinValue to MaxValue with at most DecimalPlaces digits after the point.</summary>
        Public Sub AddDouble(ByVal Ctrl As Control, ByVal InitialValue As Object, ByVal MinValue As Double, ByVal MaxValue As Double,
                             ByVal DecimalPlaces As Integer)
            Add(Ctrl, InitialValue,
                Function(c)
                    Dim v As Double, t As String = c.Text.Trim()
                    Dim point As Integer = t.IndexOf(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, StringComparison.Ordinal)
                    If point >= 0 AndAlso t.Length - point - 1 > DecimalPlaces Then Return False
                    Return Double.TryParse(t, v) AndAlso v >= MinValue AndAlso v <= MaxValue
                End Function, False)
        End Sub

        ''' <summary>An IPv4 address in dotted form (four numbers 0 to 255).</summary>
        Public Sub AddIPAddress(ByVal Ctrl As Control, ByVal InitialValue As Object)
            Add(Ctrl, InitialValue,
                Function(c)
                    Dim t As String = c.Text.Trim()
                    Return Regex.IsMatch(t, "^\d{1,3}(\.\d{1,3}){3}$") AndAlso t.Split("."c).All(Function(p) CInt(p) <= 255)
                End Function, False)
        End Sub

        ''' <summary>The text must contain a match of the regular expression Pattern.</summary>
        Public Sub AddCustomRegEx(ByVal Ctrl As Control, ByVal InitialValue As Object, ByVal Pattern As String, ByVal SelectAllOnEnter As Boolean)
            Dim re As New Regex(Pattern)
            Add(Ctrl, InitialValue, Function(c) re.IsMatch(c.Text), SelectAllOnEnter)
        End Sub

        ''' <summary>The function decides; it may look the entry up and show what it found.</summary>
        Public Sub AddCustom(ByVal Ctrl As Control, ByVal InitialValue As Object, ByVal Validator As CustomValidator, ByVal SelectAllOnEnter As Boolean)
            Add(Ctrl, InitialValue, Validator, SelectAllOnEnter)
        End Sub

        ''' <summary>Stops checking the control and clears its mark. A control not added is ignored.</summary>
        Public Sub RemoveControl(ByVal Ctrl As Control)
            Dim e As Entry = Nothing
            If Not mEntries.TryGetValue(Ctrl, e) Then Return
            mEntries.Remove(Ctrl)
            RemoveHandler Ctrl.TextChanged, AddressOf Control_Changed
            RemoveHandler Ctrl.Leave, AddressOf Control_Leave
            RemoveHandler Ctrl.Enter, AddressOf Control_Enter
            If TypeOf Ctrl Is ComboBox Then RemoveHandler DirectCast(Ctrl, ComboBox).SelectedIndexChanged, AddressOf Control_Changed
            Ctrl.BackColor = e.BackColor
        End Sub

        ''' <summary>The result of the control's last check; True for a control without a rule.</summary>
        Public Function IsControlValid(ByVal Ctrl As Control) As Boolean
            Dim e As Entry = Nothing
            Return Not mEntries.TryGetValue(Ctrl, e) OrElse e.IsValid
        End Function

        Public Function AllControlsAreValid() As Boolean
            Return mEntries.Values.All(Function(e) e.IsValid)
        End Function

        ''' <summary>Checks the control again (for a rule that depends on another control).</summary>
        Public Sub ReValidateControl(ByVal Ctrl As Control)
            Validate(Ctrl)
        End Sub

        Private Sub Add(ByVal Ctrl As Control, ByVal InitialValue As Object, ByVal Rule As CustomValidator, ByVal SelectAllOnEnter As Boolean)
            RemoveControl(Ctrl)
            mEntries(Ctrl) = New Entry With {.Rule = Rule, .SelectAllOnEnter = SelectAllOnEnter, .BackColor = Ctrl.BackColor}
            AddHandler Ctrl.TextChanged, AddressOf Control_Changed
            AddHandler Ctrl.Leave, AddressOf Control_Leave
            AddHandler Ctrl.Enter, AddressOf Control_Enter
            ' Under Mono choosing a list item does not raise TextChanged.
            If TypeOf Ctrl Is ComboBox Then AddHandler DirectCast(Ctrl, ComboBox).SelectedIndexChanged, AddressOf Control_Changed
            If InitialValue IsNot Nothing Then Ctrl.Text = CStr(InitialValue)
            Validate(Ctrl)
        End Sub

        Private Function Validate(ByVal Ctrl As Control) As Boolean
            Dim e As Entry = Nothing
            If Not mEntries.TryGetValue(Ctrl, e) Then Return True
            Dim ok As Boolean = e.Rule(Ctrl)
            ' The rule may have removed the control (or added it again) meanwhile.
            If Not mEntries.TryGetValue(Ctrl, e) Then Return ok
            e.IsValid = ok
            Ctrl.BackColor = If(ok, e.BackColor, InvalidBackColor)
            RaiseEvent ControlValidated(Ctrl, ok)
            Return ok
        End Function

        Private Sub Control_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Validate(DirectCast(sender, Control))
        End Sub

        Private Sub Control_Leave(ByVal sender As Object, ByVal e As EventArgs)
            Dim c As Control = DirectCast(sender, Control)
            If Validate(c) OrElse c.Text.Trim() = "" OrElse Not c.IsHandleCreated OrElse mRefocusing IsNot Nothing Then Return
            RaiseEvent MovingFocusToControl(c)
            mRefocusing = c
            ' Focus is not moved inside Leave itself (WinForms forbids it); it goes back once the change is done.
            c.BeginInvoke(New MethodInvoker(Sub()
                                                If Not c.IsDisposed Then c.Focus()
                                                mRefocusing = Nothing
                                            End Sub))
        End Sub

        Private Sub Control_Enter(ByVal sender As Object, ByVal e As EventArgs)
            Dim t As TextBoxBase = TryCast(sender, TextBoxBase)
            If t IsNot Nothing AndAlso mEntries(t).SelectAllOnEnter Then t.BeginInvoke(New MethodInvoker(AddressOf t.SelectAll))
        End Sub

    End Class

End Namespace
