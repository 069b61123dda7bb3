' Implements a flat, owner-bordered button as a UserControl made of a picture box and a label that
' fill the control and receive all mouse input. Mouse, focus and key handlers move the button
' between normal, hover and pressed looks through SetMouseOver, SetMouseDown and SetMouseLeave.
' Each of these recolours both children, swaps in a cached variant of the image, sets the border
' flag and repaints. Every click path (child click, Space or Enter, mnemonic, PerformClick) runs
' through clickHandler. clickHandler validates the form, marks the group selection, applies
' DialogResult, raises Click and then restores the look through SetMouseLeave using the keepDown
' flag.
Option Strict On

Imports System.ComponentModel

<DefaultProperty("Text"), DefaultEvent("Click"), ToolboxBitmap(GetType(FlatButton), "FlatButton.bmp"), _
 Designer(GetType(FlatButton.MyTypeDesigner))> _
Partial Public Class FlatButton
    Inherits System.Windows.Forms.UserControl
    Implements IButtonControl

    Private WithEvents theForm As Form

    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Private _backcolor As Color
    Private _backcolorDefault As Color = Color.FromKnownColor(KnownColor.Control)
    Private _backcolorFocus As Color
    Private _backcolorDown As Color
    Private _bordercolor As Color
    Private _bordercolorFocus As Color
    Private _bordercolorDefault As Color
    Private _bordercolorGroupFocus As Color 'color to use when this button is in a GroupBox
    Private _imagemargin As Integer
    Private _showFocus As Boolean
    Private _image As Image
    Private _imageSmooth As Image
    Private _imageRaised As Image
    Private _imageDown As Image
    Private _dialogResult As DialogResult
    Public DefaultBorderColor As Color


    Private _text As String
    ''' <summary>
    ''' Shadows the base Click, so handlers attached to FlatButton.Click fire only from RaiseEvent
    ''' in clickHandler, not from clicks on the control surface itself.
    ''' </summary>
    Public Shadows Event Click As ClickEventHandler
    ''' <summary>
    ''' Chooses BorderColorFocus over BorderColor in Paint; it is true while hovered or pressed.
    ''' </summary>
    Private blueBorder As Boolean = False
    ''' <summary>
    ''' Set just before the post-click SetMouseLeave so that call can keep the hover look instead of
    ''' resetting to normal; cleared by that same call.
    ''' </summary>
    Private keepDown As Boolean = False
    ''' <summary>
    ''' Marks the last clicked FlatButton among its GroupBox siblings; Paint then draws the group
    ''' border over the normal one.
    ''' </summary>
    Private InGroupBox As Boolean = False


    Public Sub New()
        MyBase.New()
        theForm = Me.ParentForm
        InitializeComponent()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        _backcolor = Color.FromKnownColor(KnownColor.Control)
        ' Goes through the property rather than the field so DefaultBorderColor is initialised
        ' too, which the GroupBox reset in clickHandler relies on.
        BorderColor = Color.FromKnownColor(KnownColor.Control)
        _bordercolorFocus = Color.FromArgb(10, 36, 106)

        _backcolorFocus = Color.FromArgb(182, 189, 210)
        _backcolorDown = Color.FromArgb(133, 146, 181)
        _bordercolorGroupFocus = Color.FromKnownColor(KnownColor.ControlDark)
        _imagemargin = 5
        _text = ""
        _showFocus = False
        ' Keeps the button out of tab order until ShowFocus is turned on, since its setter drives
        ' TabStop.
        Me.TabStop = False

        _dialogResult = DialogResult.None

    End Sub


    <DefaultValue(""), Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return Me._text
        End Get
        Set(ByVal Value As String)
            Me._text = Value
            ' The label draws the visible caption, while _text is kept for ProcessMnemonic.
            label.Text = Value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Color), "Control")> _
    Public Overrides Property BackColor() As Color
        Get
            Return Me._backcolor
        End Get
        Set(ByVal Value As Color)
            Me._backcolor = Value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Color), "182, 189, 210")> _
    Public Property BackColorFocus() As Color
        Get
            Return Me._backcolorFocus
        End Get
        Set(ByVal Value As Color)
            Me._backcolorFocus = Value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Color), "133, 146, 181")> _
    Public Property BackColorDown() As Color
        Get
            Return Me._backcolorDown
        End Get
        Set(ByVal Value As Color)
            Me._backcolorDown = Value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Color), "Control")> _
    Public Property BorderColor() As Color
        Get
            Return Me._bordercolor
        End Get
        Set(ByVal Value As Color)
            Me._bordercolor = Value
            ' DefaultBorderColor follows every assignment here and is what clickHandler restores
            ' for group siblings.
            DefaultBorderColor = Value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Color), "10, 36, 106")> _
    Public Property BorderColorFocus() As Color
        Get
            Return Me._bordercolorFocus
        End Get
        Set(ByVal Value As Color)
            Me._bordercolorFocus = Value
            Me.Invalidate()
        End Set
    End Property


    <DefaultValue(5)> _
    Public Property ImageMargin() As Integer
        Get
            Return Me._imagemargin
        End Get
        Set(ByVal Value As Integer)
            Me._imagemargin = Value
            ' Re-runs layout because the picture box width depends on the margin.
            LayOutControls()
        End Set
    End Property

    <DefaultValue(GetType(Image), Nothing)> _
    Public Property Image() As Image
        Get
            Return Me._image
        End Get
        Set(ByVal Value As Image)
            ' Clearing _image first makes the next SetImageSmooth drop the cached smooth image.
            ' Each cached variant is only rebuilt when its field is Nothing, so without this the
            ' old picture would keep showing.
            Me._image = Nothing
            Me._imageRaised = Nothing
            Me._imageDown = Nothing
            SetImageSmooth()
            Me._image = Value
            SetImageSmooth()
            Me.Invalidate()
            ' Layout reads picture.Image, which now holds the new smooth variant, so the picture
            ' column is resized to the new image.
            LayOutControls()
        End Set
    End Property

    ''' <summary>
    ''' MiddleCenter matches the label's designer setting.
    ''' </summary>
    <DefaultValue(ContentAlignment.MiddleCenter)> _
    Public Property TextAlign() As ContentAlignment
        Get
            Return label.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            label.TextAlign = Value
        End Set
    End Property

    <DefaultValue(False)> _
    Public Property ShowFocus() As Boolean
        Get
            Return _showFocus
        End Get
        Set(ByVal Value As Boolean)
            _showFocus = Value
            Me.TabStop = Value
        End Set
    End Property

    <DefaultValue(GetType(Color), "ControlDark")> _
    Public Property BorderColorGroupFocus() As Color
        Get
            Return _bordercolorGroupFocus
        End Get
        Set(ByVal Value As Color)
            _bordercolorGroupFocus = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property DialogResult() As System.Windows.Forms.DialogResult Implements System.Windows.Forms.IButtonControl.DialogResult
        Get
            Return _dialogResult
        End Get
        Set(ByVal Value As System.Windows.Forms.DialogResult)
            _dialogResult = Value
        End Set
    End Property

    Public Sub NotifyDefault(ByVal value As Boolean) Implements System.Windows.Forms.IButtonControl.NotifyDefault

    End Sub

    Public Sub PerformClick() Implements System.Windows.Forms.IButtonControl.PerformClick
        SetMouseOver()
        ' Passing Nothing as EventArgs means Click subscribers can receive a null e from this path
        ' and from the keyboard path.
        clickHandler(Me, Nothing)
        ' clickHandler has already cleared keepDown, so this call takes the reset branch and
        ' returns the button to its normal look.
        SetMouseLeave()
    End Sub

    Private Sub SetMouseOver()
        blueBorder = True
        label.BackColor = _backcolorFocus
        picture.BackColor = _backcolorFocus
        SetImageRaised()
        Me.Invalidate()
    End Sub

    Private Sub SetMouseLeave()
        blueBorder = False
        If keepDown Then
            keepDown = False
            ' After a mouse click the label still has the pressed colour, so the button switches
            ' to the hover look while the pointer is over it. After PerformClick it has the hover
            ' colour and this branch changes nothing visible.
            If label.BackColor.Equals(_backcolorDown) Then SetMouseOver() 'this happens when mouseleave occurs and the button is a member of a Group
        Else
            label.BackColor = _backcolor
            picture.BackColor = _backcolor
            SetImageSmooth()
            Me.Invalidate()
        End If
    End Sub

    Private Sub SetMouseDown()
        blueBorder = True
        label.BackColor = _backcolorDown
        picture.BackColor = _backcolorDown
        SetImageDown()
        Me.Invalidate()
    End Sub

    Private Sub label_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles label.MouseEnter, picture.MouseEnter
        SetMouseOver()
    End Sub

    Private Sub label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles label.MouseDown, picture.MouseDown
        SetMouseDown()
    End Sub

    Private Sub label_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles label.MouseUp, picture.MouseUp

    End Sub

    Private Sub label_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles label.MouseLeave, picture.MouseLeave
        SetMouseLeave()
    End Sub

    Private Sub label_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles label.MouseMove, picture.MouseMove
        ' Dragging back onto the button with the left button held shows the pressed look again;
        ' otherwise it shows hover.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            SetMouseDown()
        Else
            SetMouseOver()
        End If
    End Sub

    Private Sub NewFlatButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        ' Keyboard focus shows the hover look only when ShowFocus is on, but leaving focus always
        ' resets.
        If ShowFocus Then SetMouseOver()
    End Sub

    Private Sub NewFlatButton_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        SetMouseLeave()
    End Sub

    Private Sub NewFlatButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If blueBorder Then
            Using p As New Pen(_bordercolorFocus)
                ' Width-1 and Height-1 are used because a one-pixel pen outline covers one pixel
                ' more than the rectangle size, which would push the right and bottom edges off
                ' the control.
                e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        Else
            Using p As New Pen(_bordercolor)
                e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End If
        ' Drawn after the normal border so the group colour replaces it on the same pixels.
        If InGroupBox Then
            Using p As New Pen(_bordercolorGroupFocus)
                e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End If
    End Sub

    Private Sub LayOutControls()
        picture.Top = 1
        ' The picture box sits inside the one-pixel border on top, left and bottom.
        picture.Height = Me.Height - 2
        picture.Left = 1
        If picture.Image Is Nothing Then
            picture.Width = 0
        Else
            ' For example, a 16 px wide image with a margin of 5 gives a 26 px picture column. On
            ' a 100 px wide button the label then starts at 27 and is 100-27-1 = 72 px wide,
            ' leaving the right border pixel free.
            picture.Width = picture.Image.Width + _imagemargin * 2
        End If
        label.Left = picture.Left + picture.Width
        label.Width = Me.Width - (picture.Left + picture.Width) - 1
    End Sub

    Private Sub NewFlatButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        LayOutControls()
    End Sub

    Private Sub clickHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles picture.Click, label.Click

        ' Runs validation on the form before Click is raised, so the handler sees validated data.
        Me.ParentForm.Validate()

        If TypeOf Me.Parent Is GroupBox Then
            Dim f As Control
            ' This also resets the button itself, then re-marks it below. As a result only the
            ' most recently clicked FlatButton in the GroupBox keeps the group border.
            For Each f In Parent.Controls
                If TypeOf f Is FlatButton Then
                    Dim o As FlatButton = DirectCast(f, FlatButton)
                    o.BorderColor = o.DefaultBorderColor
                    o.InGroupBox = False
                End If
            Next
            InGroupBox = True
        End If
        keepDown = True
        ' DialogResult.None leaves the form's result untouched; any other value is copied to the
        ' form.
        If _dialogResult <> DialogResult.None Then Me.ParentForm.DialogResult = _dialogResult
        RaiseEvent Click(Me, e)

        SetMouseLeave()

    End Sub

    Private Sub NewFlatButton_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        If ShowFocus Then

            Select Case e.KeyChar
                Case " "c, ControlChars.Cr 'if space or enter is pressed then process the click
                    SetMouseDown()
                    ' SetMouseDown runs first so the post-click SetMouseLeave finds the pressed
                    ' colour and leaves the focused button in the hover look.
                    clickHandler(Me, Nothing)
            End Select

        End If

    End Sub

    Private Sub theForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles theForm.KeyPress
    End Sub

    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        ' Only the first "&" in the text counts, and the key is matched without regard to case.
        ' A disabled or hidden button takes no mnemonic.
        Dim where As Integer = _text.IndexOf("&")
        ' The last test requires a character after the ampersand. For example, "&Save" gives where
        ' = 0 and nextCharIs = 'S', which matches 's'. A trailing "&" is never matched.
        If Me.Enabled And Me.Visible And where > -1 And where < _text.Length - 1 Then
            Dim nextCharIs As Char = Me._text.Chars(where + 1)
            If Char.ToLower(nextCharIs) = Char.ToLower(charCode) Then
                Me.PerformClick()
                Return True
            End If
        End If

        Return False

    End Function

    Private Sub SetImageRaised()
        ' The picture is cleared before the variant is built or swapped in, and the raised image
        ' is created once and reused until Image is set again.
        picture.Image = Nothing
        If Not _image Is Nothing Then
            If _imageRaised Is Nothing Then _imageRaised = GetRaisedImage(_image)
        Else
            _imageRaised = Nothing
        End If
        picture.Image = _imageRaised
    End Sub

    Private Sub SetImageSmooth()
        If Not _image Is Nothing Then
            If _imageSmooth Is Nothing Then _imageSmooth = GetSmoothImage(_image)
        Else
            _imageSmooth = Nothing
        End If
        picture.Image = _imageSmooth
    End Sub

    Private Sub SetImageDown()
        picture.Image = Nothing
        If Not _image Is Nothing Then
            If _imageDown Is Nothing Then _imageDown = GetDownImage(_image)
        Else
            _imageDown = Nothing
        End If
        picture.Image = _imageDown
    End Sub

    Private Function GetDownImage(ByVal image As Image) As Image
        ' The pressed look uses the original image unchanged; only the background colour marks the
        ' pressed state.
        Return _image
    End Function

    Private Function GetSmoothImage(ByVal image As Image) As Image
        Dim b As New Bitmap(image)
        Dim i As Integer
        For i = 0 To b.Width - 1
            Dim j As Integer
            For j = 0 To b.Height - 1
                Dim c As Color = b.GetPixel(i, j)
                ' Only fully transparent black pixels are skipped. Every other pixel is rebuilt
                ' from RGB alone, so it becomes opaque with each channel lightened by
                ' TransformColor.
                If Not c.Equals(Color.FromArgb(0, 0, 0, 0)) Then
                    Dim newC As Color = Color.FromArgb(CInt(TransformColor(c.R)), CInt(TransformColor(c.G)), CInt(TransformColor(c.B)))
                    b.SetPixel(i, j, newC)
                End If
            Next
        Next

        Return b
    End Function

    Private Function GetRaisedImage(ByVal image As Image) As Image
        Dim b As New Bitmap(image) 'cast control's image as bitmap
        Dim g As Graphics
        ' The result is two pixels larger in each direction to hold the offset shadow; a 16x16
        ' source gives an 18x18 result.
        Dim result As New Bitmap(b.Width + 2, b.Height + 2)
        Dim i As Integer
        For i = 0 To b.Width - 1
            Dim j As Integer
            For j = 0 To b.Height - 1
                Dim c As Color = b.GetPixel(i, j)
                If c.Equals(Color.FromArgb(0, 0, 0, 0)) Then
                    result.SetPixel(i + 2, j + 2, Color.Transparent)
                Else
                    ' Each visible source pixel becomes a gray shadow pixel shifted down and right
                    ' by two. The original is then drawn on top at 0,0, so the shadow shows only
                    ' along the lower and right edges.
                    result.SetPixel(i + 2, j + 2, Color.Gray)
                End If
            Next
        Next

        g = Graphics.FromImage(result)
        g.DrawImage(image, 0, 0)
        g.Dispose()
        b.Dispose()

        Return result

    End Function

    Private Function TransformColor(ByVal x As Long) As Long
        ' Maps 0..255 onto 76..255 in steps: 0 gives 76, 100 gives 76-2*19+100 = 138, 224 gives
        ' 224 and 255 gives 255. The result never exceeds 255, so FromArgb accepts it, and dark
        ' channels are lifted the most.
        TransformColor = CLng(76 - Int((x + 32) / 64) * 19 + x)
    End Function

    ''' <summary>
    ''' Attached through the Designer attribute on FlatButton to add a design-time verb in the forms
    ''' designer.
    ''' </summary>
    Friend Class MyTypeDesigner
        Inherits System.Windows.Forms.Design.ControlDesigner

        Private verbi As System.ComponentModel.Design.DesignerVerbCollection

        Private Sub OnVerbInformationShow(ByVal sender As Object, ByVal e As EventArgs)
            Dim dBox As New frmAbout()
            dBox.ShowDialog()
        End Sub

        Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection

            Get
                ' The verb collection is built on first request and the same instance is returned
                ' afterwards, so the verb is added only once.
                If verbi Is Nothing Then

                    verbi = New System.ComponentModel.Design.DesignerVerbCollection
                    verbi.Add( _
                        New System.ComponentModel.Design.DesignerVerb( _
                            "About FlatButton", AddressOf Me.OnVerbInformationShow))

                End If

                Return verbi

            End Get

        End Property

    End Class 'MyTypeDesigner

End Class
