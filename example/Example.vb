' A short example: one form that holds FlatButtons, so each of their jobs can be tried by hand.
Module Example

    ''' <summary>
    ''' Builds a form with a Save button, a group of three choice buttons and a Close button, then
    ''' shows it modally and prints its result once it closes.
    ''' </summary>
    Sub Main()
        Dim form As New Form
        form.Text = "FlatButton example"
        form.ClientSize = New Size(360, 200)

        ' A small disk drawn in code, so the example needs no image file.
        Dim icon As New Bitmap(16, 16)
        ' The Graphics is disposed once drawing ends, but the bitmap stays in use as the Save
        ' button's Image.
        Dim g As Graphics = Graphics.FromImage(icon)
        g.FillEllipse(Brushes.SteelBlue, 1, 1, 14, 14)
        g.Dispose()

        Dim save As New FlatButton
        ' The ampersand makes Alt+S click this button.
        save.Text = "&Save"
        save.Image = icon
        ' ShowFocus also makes the button a tab stop that Space and Enter can click.
        save.ShowFocus = True
        save.BorderColor = Color.Black
        save.SetBounds(12, 12, 100, 32)
        AddHandler save.Click, AddressOf Save_Click

        Dim group As New GroupBox
        group.Text = "Choose one"
        group.SetBounds(12, 56, 336, 70)
        Dim name As String
        Dim left As Integer = 12
        ' Each pass moves left by the 96-pixel width plus a 12-pixel gap, so the choices start at
        ' 12, 120 and 228.
        For Each name In New String() {"Red", "Green", "Blue"}
            Dim choice As New FlatButton
            choice.Text = name
            choice.SetBounds(left, 24, 96, 32)
            AddHandler choice.Click, AddressOf Choice_Click
            group.Controls.Add(choice)
            left += 108
        Next

        Dim close As New FlatButton
        close.Text = "Close"
        close.BorderColor = Color.Black
        close.SetBounds(248, 150, 100, 32)

        form.Controls.Add(save)
        form.Controls.Add(group)
        form.Controls.Add(close)
        form.CancelButton = close

        Console.WriteLine("The form closed with " & form.ShowDialog().ToString())
    End Sub

    Private Sub Save_Click(ByVal sender As Object, ByVal e As EventArgs)
        Console.WriteLine("Save clicked")
    End Sub

    Private Sub Choice_Click(ByVal sender As Object, ByVal e As EventArgs)
        Console.WriteLine("Chosen: " & DirectCast(sender, FlatButton).Text)
    End Sub

End Module
