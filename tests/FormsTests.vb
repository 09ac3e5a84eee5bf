Imports System.Drawing
Imports System.Windows.Forms
Imports RenleTro.Windows.Forms
Imports Xunit

Public Class FormsTests

    <Fact>
    Public Sub ValidatorRulesAndEventDecideTheButton()
        Dim v As New FormValidator, btn As New Button
        ' Each validation recomputes the button, so btn.Enabled always follows the state of all
        ' rules together.
        AddHandler v.ControlValidated, Sub(c, ok) btn.Enabled = v.AllControlsAreValid()
        Dim name As New TextBox, qty As New TextBox, ip As New TextBox, power As New TextBox, bay As New TextBox, item As New TextBox
        Dim color As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        color.Items.Add("Red")
        v.AddNotBlank(name, Nothing)
        ' Adding the rule writes the default 0 into the text box. That value is below the minimum
        ' of 1, so qty starts out invalid and coloured.
        v.AddInteger(qty, 0, 1, 9999, False, False)
        v.AddIPAddress(ip, "10.0.0.1")
        ' The test shows 31.6 rejected above the 31.5 maximum and 30.125 rejected for its third
        ' decimal, while 30.25 passes.
        v.AddDouble(power, 30, 5, 31.5, 2)
        ' The pattern is not anchored: "B" fails but "B1" passes, since one digit anywhere is
        ' enough.
        v.AddCustomRegEx(bay, Nothing, "[0-9]", False)
        v.AddCustom(item, Nothing, Function(c) c.Text = "A1", True)
        v.AddNotBlank(color, Nothing)
        Assert.Equal("0", qty.Text)
        Assert.False(v.IsControlValid(qty))
        Assert.Equal(FormValidator.InvalidBackColor, qty.BackColor)
        Assert.True(v.IsControlValid(ip))

        name.Text = "   "
        Assert.False(v.IsControlValid(name))
        ' Each assignment validates its own control; the button only turns on after the last one
        ' makes every rule pass.
        name.Text = "x" : qty.Text = "9999" : bay.Text = "B1" : item.Text = "A1" : color.SelectedIndex = 0
        Assert.True(btn.Enabled)
        Assert.Equal(SystemColors.Window, qty.BackColor)

        For Each bad In {"10000", "abc", ""}
            qty.Text = bad
            Assert.False(btn.Enabled, bad)
        Next
        qty.Text = "1"
        For Each bad In {"10.0.0.256", "10.0.1"}
            ip.Text = bad
            Assert.False(v.IsControlValid(ip), bad)
        Next
        ip.Text = "192.168.1.20"
        For Each bad In {"31.6", "30.125", "x"}
            power.Text = bad
            Assert.False(v.IsControlValid(power), bad)
        Next
        power.Text = "30.25"
        bay.Text = "B"
        Assert.False(btn.Enabled)
        bay.Text = "B2"
        item.Text = "A2"
        Assert.False(btn.Enabled)
        ' After removal the item no longer counts, and IsControlValid reports it valid even with
        ' text that failed its rule.
        v.RemoveControl(item)
        Assert.True(v.AllControlsAreValid())
        Assert.True(v.IsControlValid(item))
    End Sub

    <Fact>
    Public Sub ReValidateRunsADependentRuleAgain()
        Dim v As New FormValidator, current As New TextBox, newItem As New TextBox, results As New List(Of Boolean)
        ' The rule reads a text box the validator does not watch, so changing current.Text alone
        ' does not run it again.
        v.AddCustom(newItem, Nothing, Function(c) c.Text <> current.Text, True)
        AddHandler v.ControlValidated, Sub(c, ok) results.Add(ok)
        newItem.Text = "A"
        current.Text = "A"
        Assert.True(v.IsControlValid(newItem))
        v.ReValidateControl(newItem)
        Assert.False(v.IsControlValid(newItem))
        ' The first result comes from typing "A" while current was empty (True); the second comes
        ' from ReValidateControl after current became "A" (False).
        Assert.Equal({True, False}, results)
    End Sub

    <Fact>
    Public Sub WrongEntryGetsTheFocusBack()
        Dim v As New FormValidator, moved As Control = Nothing
        Using f As New Form, a As New TextBox, b As New TextBox With {.Top = 40}
            f.Controls.AddRange({a, b})
            f.Show()
            v.AddInteger(a, Nothing, 1, 9, False, False)
            AddHandler v.MovingFocusToControl, Sub(c) moved = c
            a.Focus()
            b.Focus()
            Assert.Null(moved)
            a.Focus()
            a.Text = "12"
            b.Focus()
            ' The focus change back to a is posted, so messages must be pumped before it can be
            ' seen.
            Application.DoEvents()
            Assert.Same(a, moved)
            Assert.True(a.Focused)
            ' Two invalid fields: the one left gets the focus back once, no endless ping-pong.
            v.AddInteger(b, Nothing, 1, 9, False, False)
            b.Text = "0"
            Dim moves As Integer = 0
            AddHandler v.MovingFocusToControl, Sub(c) moves += 1
            b.Focus()
            ' Twenty rounds of message pumping give any back-and-forth between the two invalid
            ' boxes room to show up in the count.
            For i = 1 To 20 : Application.DoEvents() : Next
            Assert.True(moves = 1 AndAlso a.Focused, moves.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub BigMessageBoxReturnsTheDefaultButtonsResult()
        ' A forms timer ticks on the UI thread, including inside the modal loop of
        ' BigMessageBox.Show. That lets it click the dialog while Show is still waiting.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               Dim f As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                               ' The dialog is taken to be the last open form. With Button2 as
                               ' default on YesNo, its AcceptButton is expected to give No.
                               DirectCast(f.AcceptButton, Button).PerformClick()
                           End Sub
        t.Start()
        Assert.Equal(DialogResult.No, BigMessageBox.Show("Leave it?", "Q", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2))
    End Sub

End Class
