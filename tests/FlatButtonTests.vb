Imports System.ComponentModel.Design
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FlatButtonTests

    ''' <summary>
    ''' Looks up a non-public instance method by name on the target's runtime type and calls it.
    ''' This reaches the protected On… and Process… members, which the tests drive in place of real
    ''' mouse and key input. It returns Nothing for Subs.
    ''' </summary>
    Private Shared Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Gives the buttons a parent, as they would have in use; the form is only shown where a test
    ''' calls Show or ShowDialog itself.
    ''' </summary>
    Private Shared Function OnForm(ByVal ParamArray buttons As FlatButton()) As Form
        Dim f As New Form
        f.Controls.AddRange(buttons)
        Return f
    End Function

    ''' <summary>
    ''' Renders the whole button and reads its top-left pixel, where the border is expected, so
    ''' border colors can be compared by ARGB.
    ''' </summary>
    Private Shared Function Border(ByVal b As FlatButton) As Color
        Dim bmp As New Bitmap(b.Width, b.Height)
        b.DrawToBitmap(bmp, New Rectangle(0, 0, b.Width, b.Height))
        Return bmp.GetPixel(0, 0)
    End Function

    ''' <summary>
    ''' Records the sender of every Click, so a test can check both how many clicks fired and that
    ''' the FlatButton, not one of its children, was the sender.
    ''' </summary>
    Private Shared Function Clicks(ByVal b As FlatButton) As List(Of Object)
        Dim seen As New List(Of Object)
        AddHandler b.Click, Sub(sender, e) seen.Add(sender)
        Return seen
    End Function

    <Fact>
    Public Sub TextShowsInTheLabelWithItsAlignmentAndABorder()
        Dim b As New FlatButton With {.Text = "Hello", .TextAlign = ContentAlignment.MiddleLeft, .BorderColor = Color.Red}
        OnForm(b)
        ' The children are found by their Name, "label" and "picture".
        Dim label = DirectCast(b.Controls("label"), Label)
        Assert.Equal("Hello", label.Text)
        Assert.Equal(ContentAlignment.MiddleLeft, label.TextAlign)
        Assert.Equal(Color.Red.ToArgb(), Border(b).ToArgb())
    End Sub

    <Fact>
    Public Sub ImageIsLightenedAtRestRaisedOnHoverAndPlainWhenPressed()
        Dim icon As New Bitmap(16, 16)
        Using g = Graphics.FromImage(icon)
            g.Clear(Color.FromArgb(255, 0, 100))
        End Using
        ' The icon is solid (255, 0, 100) except for one fully transparent corner pixel.
        icon.SetPixel(15, 15, Color.FromArgb(0, 0, 0, 0))
        Dim b As New FlatButton With {.Image = icon, .ImageMargin = 4}
        OnForm(b)
        Dim picture = DirectCast(b.Controls("picture"), PictureBox)
        Dim smooth = DirectCast(picture.Image, Bitmap)
        ' At rest the picture shows a lightened copy: (255, 0, 100) is expected to become (255,
        ' 76, 138), while the transparent pixel stays all zero.
        Assert.Equal(Color.FromArgb(255, 76, 138).ToArgb(), smooth.GetPixel(5, 5).ToArgb())
        Assert.Equal(0, smooth.GetPixel(15, 15).ToArgb())
        ' A width of 24 is the 16-pixel image plus the 4-pixel ImageMargin on each side; the label
        ' then starts one pixel further, at 25.
        Assert.Equal(24, picture.Width)
        Assert.Equal(25, b.Controls("label").Left)

        Invoke(picture, "OnMouseEnter", EventArgs.Empty)
        Dim raised = DirectCast(picture.Image, Bitmap)
        ' On hover the image grows by 2 to 18×18. Pixel (5,5) keeps the original color, (17,16) is
        ' gray and the far corner (17,17) stays transparent.
        Assert.Equal(New Size(18, 18), raised.Size)
        Assert.Equal(icon.GetPixel(5, 5).ToArgb(), raised.GetPixel(5, 5).ToArgb())
        Assert.Equal(Color.Gray.ToArgb(), raised.GetPixel(17, 16).ToArgb())
        Assert.Equal(0, raised.GetPixel(17, 17).A)

        Invoke(picture, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        ' Pressing shows the very Image object the caller set.
        Assert.Same(icon, picture.Image)
    End Sub

    <Fact>
    Public Sub ANewImageDropsTheOldImagesCachedVersions()
        Dim b As New FlatButton With {.Image = New Bitmap(16, 16)}
        Dim picture = DirectCast(b.Controls("picture"), PictureBox)
        Invoke(picture, "OnMouseEnter", EventArgs.Empty)
        Invoke(picture, "OnMouseLeave", EventArgs.Empty)
        Dim icon As New Bitmap(8, 8)
        icon.SetPixel(1, 1, Color.White)
        b.Image = icon
        ' After a hover and a leave with the old 16×16 image, the new 8×8 image must show at its
        ' own size. Its white pixel reads -1, since white stays white when lightened.
        Assert.Equal(New Size(8, 8), picture.Image.Size)
        Assert.Equal(-1, DirectCast(picture.Image, Bitmap).GetPixel(1, 1).ToArgb())
        Invoke(picture, "OnMouseEnter", EventArgs.Empty)
        ' A second hover yields 10×10, so the raised copy is built from the new image and not
        ' reused from the old one.
        Assert.Equal(New Size(10, 10), picture.Image.Size)
    End Sub

    <Fact>
    Public Sub MouseStatesChangeBackAndBorderColors()
        Dim b As New FlatButton With {.BackColor = Color.White, .BorderColor = Color.Black}
        OnForm(b)
        Dim label = b.Controls("label")
        ' Entering gives the hover back color and border. Moving with the left button held counts
        ' as pressed, moving with no button returns to hover, and leaving restores the colors set
        ' on the button.
        Invoke(label, "OnMouseEnter", EventArgs.Empty)
        Assert.Equal(b.BackColorFocus, label.BackColor)
        Assert.Equal(b.BorderColorFocus.ToArgb(), Border(b).ToArgb())
        Invoke(label, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0))
        Assert.Equal(b.BackColorDown, label.BackColor)
        Invoke(label, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
        Assert.Equal(b.BackColorFocus, label.BackColor)
        Invoke(label, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Equal(b.BackColorDown, label.BackColor)
        Invoke(label, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal(Color.White, label.BackColor)
        Assert.Equal(Color.Black.ToArgb(), Border(b).ToArgb())
    End Sub

    <Fact>
    Public Sub ClickingTheLabelOrPictureRaisesClickAndLeavesTheHoverLook()
        Dim b As New FlatButton
        OnForm(b)
        Dim seen = Clicks(b)
        Dim label = b.Controls("label")
        ' Pressing and clicking the label, then clicking the picture, each raise Click once with
        ' the FlatButton as sender. After the click the label keeps the hover color, not the
        ' pressed one.
        Invoke(label, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Invoke(label, "OnClick", EventArgs.Empty)
        Invoke(b.Controls("picture"), "OnClick", EventArgs.Empty)
        Assert.Equal(New Object() {b, b}, seen)
        Assert.Equal(b.BackColorFocus, label.BackColor)
    End Sub

    <Fact>
    Public Sub TheGroupBorderMovesToTheButtonClickedLast()
        Dim first As New FlatButton With {.BorderColor = Color.Black}
        Dim second As New FlatButton With {.Left = 120}
        Dim box As New GroupBox
        ' Both buttons sit in one GroupBox, where the clicked button is expected to show the group
        ' focus border.
        box.Controls.AddRange(New Control() {first, second})
        Dim f As New Form
        f.Controls.Add(box)

        Invoke(first.Controls("label"), "OnClick", EventArgs.Empty)
        Assert.Equal(first.BorderColorGroupFocus.ToArgb(), Border(first).ToArgb())
        Invoke(second.Controls("label"), "OnClick", EventArgs.Empty)
        ' Clicking the second button restores the first one's own black border. The second button,
        ' never given a BorderColor, reports the Control color yet draws the group focus color.
        Assert.Equal(Color.Black.ToArgb(), Border(first).ToArgb())
        Assert.Equal(Color.FromKnownColor(KnownColor.Control), second.BorderColor)
        Assert.Equal(second.BorderColorGroupFocus.ToArgb(), Border(second).ToArgb())
    End Sub

    <Fact>
    Public Sub EscOnAModalFormClicksItsCancelButtonAndClosesWithItsDialogResult()
        Dim b As New FlatButton With {.DialogResult = DialogResult.Abort}
        Dim f = OnForm(b)
        f.CancelButton = b
        Dim seen = Clicks(b)
        ' Runs once the modal loop has started and sends Escape through the form's dialog key
        ' handling. If the key set no DialogResult, the form is closed here so a failing test ends
        ' instead of blocking in ShowDialog.
        AddHandler f.Shown, Sub()
                                Invoke(f, "ProcessDialogKey", Keys.Escape)
                                If f.DialogResult = DialogResult.None Then f.Close()
                            End Sub
        ' Escape is expected to click the cancel button once and to close the form with that
        ' button's Abort result.
        Assert.Equal(DialogResult.Abort, f.ShowDialog())
        Assert.Equal(1, seen.Count)
    End Sub

    <Fact>
    Public Sub SpaceAndEnterClickOnlyWithShowFocus()
        Dim b As New FlatButton
        Dim f = OnForm(b)
        Dim seen = Clicks(b)
        ' Without ShowFocus the button is no tab stop and Space does not click it.
        Invoke(b, "OnKeyPress", New KeyPressEventArgs(" "c))
        Assert.False(b.TabStop)
        Assert.Empty(seen)

        b.ShowFocus = True
        Assert.True(b.TabStop)
        ' With ShowFocus, Space and Enter each click but other characters do not, which gives the
        ' count of 2.
        Invoke(b, "OnKeyPress", New KeyPressEventArgs(" "c))
        Invoke(b, "OnKeyPress", New KeyPressEventArgs(ControlChars.Cr))
        Invoke(b, "OnKeyPress", New KeyPressEventArgs("x"c))
        Assert.Equal(2, seen.Count)

        ' The form is shown so Focus can take effect; keyboard focus is expected to give the label
        ' the hover back color.
        f.Show()
        b.Focus()
        Assert.Equal(b.BackColorFocus, b.Controls("label").BackColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub AltAndTheLetterAfterTheAmpersandClickTheButton()
        Dim save As New FlatButton With {.Text = "&Save"}
        Dim trailing As New FlatButton With {.Text = "Save&", .Left = 120}
        Dim f = OnForm(trailing, save)
        f.Show()
        Dim seen = Clicks(save)
        ' No button answers x. The &Save button answers both s and S, giving two clicks.
        Assert.Equal(False, Invoke(f, "ProcessMnemonic", "x"c))
        Assert.Equal(True, Invoke(f, "ProcessMnemonic", "s"c))
        Assert.Equal(True, Invoke(f, "ProcessMnemonic", "S"c))
        Assert.Equal(2, seen.Count)
        ' An ampersand with no letter after it sets no mnemonic.
        Assert.Equal(False, Invoke(trailing, "ProcessMnemonic", "s"c))
        ' A disabled or hidden button does not answer its mnemonic, and the click count stays at
        ' 2.
        save.Enabled = False
        Assert.Equal(False, Invoke(f, "ProcessMnemonic", "s"c))
        save.Enabled = True
        save.Visible = False
        Assert.Equal(False, Invoke(f, "ProcessMnemonic", "s"c))
        Assert.Equal(2, seen.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub TheDesignerVerbOpensTheAboutDialog()
        ' A DesignSurface hosting a Form supplies the designer host, and CreateComponent attaches
        ' FlatButton's designer, whose first verb is checked.
        Dim surface As New DesignSurface(GetType(Form))
        Dim host = DirectCast(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
        Dim b = DirectCast(host.CreateComponent(GetType(FlatButton)), FlatButton)
        Dim verb = host.GetDesigner(b).Verbs(0)
        Assert.Equal("About FlatButton", verb.Text)

        Dim about As String = Nothing
        Dim closedWith As DialogResult
        ' verb.Invoke blocks inside a modal dialog. This WinForms timer fires on the same thread
        ' every 100 ms and waits until a form named frmAbout is open.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms("frmAbout")
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   ' The test reads the dialog's title and label, then clicks OK
                                   ' through its label. If no DialogResult was set, it closes the
                                   ' dialog itself so verb.Invoke can return.
                                   about = dialog.Text & " " & dialog.Controls("lblAbout").Text
                                   Invoke(dialog.Controls("btnOK").Controls("label"), "OnClick", EventArgs.Empty)
                                   closedWith = dialog.DialogResult
                                   If closedWith = DialogResult.None Then dialog.Close()
                               End Sub
        timer.Start()
        verb.Invoke()
        ' The title and the assembly version are expected in the text, and OK is expected as the
        ' result.
        Assert.Contains("About FlatButton", about)
        Assert.Contains(GetType(FlatButton).Assembly.GetName().Version.ToString(), about)
        Assert.Equal(DialogResult.OK, closedWith)
    End Sub

    <Fact>
    Public Sub TheToolboxShowsTheEmbeddedBitmap()
        ' Reads the ToolboxBitmapAttribute on FlatButton and checks that it yields a 16×16 image.
        Dim toolbox = DirectCast(Attribute.GetCustomAttribute(GetType(FlatButton), GetType(ToolboxBitmapAttribute)), ToolboxBitmapAttribute)
        Assert.Equal(New Size(16, 16), toolbox.GetImage(GetType(FlatButton)).Size)
    End Sub

End Class
