''' <summary>
''' Fills the about label with a title line and the version of FlatButton's assembly.
''' </summary>
Public Class frmAbout

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        lblAbout.Text = "FlatButton, a flat Windows Forms button" & ControlChars.CrLf & _
            "Version " & GetType(FlatButton).Assembly.GetName().Version.ToString()
    End Sub

End Class
