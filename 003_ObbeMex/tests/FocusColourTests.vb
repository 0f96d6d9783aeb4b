''' <summary>
''' Active colours on enter, changed colour or restored colours on leave, and
''' Enter moving the focus on to the next control.
''' </summary>
Public Class FocusColourTests
    <Fact>
    Public Sub MaskedBoxShowsChangeAndGivesValueWithoutMask()
        ' The initializer assigns Mask before Text, so the seven digits fill the seven slots of
        ' 000-0000 and the box starts with a value.
        Dim msk As New SVMaskedTextBox With {.Mask = "000-0000", .Text = "1111111"}
        Dim other As New SVTextBox
        Using f As Form = PF_Show(other, msk)
            msk.Focus()
            Application.DoEvents()
            ' Aqua is the active back colour these tests expect when no ActiveBackColor is set.
            Assert.Equal(Color.Aqua, msk.BackColor)
            PS_Type(msk, "1234567")
            Assert.Equal("123-4567", msk.Text)
            ' MaskedValue drops the hyphen. The Mask check that follows shows that reading it
            ' leaves the mask in place.
            Assert.Equal("1234567", msk.MaskedValue)
            Assert.Equal("000-0000", msk.Mask)
            PS_Key(msk, Keys.Enter)
            Assert.False(msk.Focused)
            ' OrangeRed after leaving is the changed-value colour, because typing replaced the
            ' preset text.
            Assert.Equal(Color.OrangeRed, msk.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub InputManBasedControlsTakeActiveColours()
        Dim chr As New SVCharMask
        Dim dat As New SVDate
        Dim cmb As New SVInputCombo With {.ActiveBackColor = Color.Yellow}
        Dim last As New SVTextBox
        Using f As Form = PF_Show(chr, dat, cmb, last)
            Assert.Equal(Color.Aqua, chr.BackColor)
            PS_Type(chr, "ab")
            PS_Key(chr, Keys.Enter)
            Assert.Equal(Color.OrangeRed, chr.ForeColor)
            ' Enter on the first control moves focus to the next one in the order the controls
            ' were added to the form.
            Assert.True(dat.Focused)
            Assert.Equal(Color.Aqua, dat.BackColor)
            cmb.Focus()
            Application.DoEvents()
            ' Leaving restores dat to SystemColors.Window, and cmb takes its own Yellow instead of
            ' the default Aqua.
            Assert.Equal(SystemColors.Window, dat.BackColor)
            Assert.Equal(Color.Yellow, cmb.BackColor)
            PS_Key(cmb, Keys.Enter)
            Assert.True(last.Focused)
            Assert.Equal(SystemColors.Window, cmb.BackColor)
        End Using
    End Sub

    <Theory>
    <InlineData(GetType(SVCombo), True)>
    <InlineData(GetType(SVCheckBox), True)>
    <InlineData(GetType(SVRadioButton), True)>
    <InlineData(GetType(SVButton), False)>
    Public Sub ColoursRestoredOnLeaveAndEnterMovesFocus(ByVal kind As Type, ByVal entersMove As Boolean)
        ' Each listed type needs a parameterless constructor. CallByName sets ActiveBackColor
        ' late-bound because the variable is typed as Control, which has no such property.
        Dim ctl As Control = CType(Activator.CreateInstance(kind), Control)
        CallByName(ctl, "ActiveBackColor", CallType.Let, Color.Yellow)
        ' Pink is set before the form shows, so it is the colour captured on Enter and expected
        ' back after Leave.
        ctl.BackColor = Color.Pink
        Dim last As New SVTextBox
        Using f As Form = PF_Show(ctl, last)
            Assert.Equal(Color.Yellow, ctl.BackColor)
            PS_Key(ctl, Keys.Enter)
            ' SVButton is the one row where Enter must not move focus.
            Assert.Equal(entersMove, last.Focused)
            ' Focus is moved explicitly so that Leave fires whether or not Enter already moved it.
            last.Focus()
            Application.DoEvents()
            Assert.Equal(Color.Pink, ctl.BackColor)
        End Using
    End Sub
End Class
