Partial Class FlatButton
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents label As System.Windows.Forms.Label
    Friend WithEvents picture As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.label = New System.Windows.Forms.Label
        Me.picture = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'label
        '
        Me.label.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.label.BackColor = System.Drawing.Color.Transparent
        Me.label.Location = New System.Drawing.Point(1, 1)
        Me.label.Name = "label"
        Me.label.Size = New System.Drawing.Size(98, 48)
        Me.label.TabIndex = 1
        Me.label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picture
        '
        Me.picture.BackColor = System.Drawing.Color.Transparent
        Me.picture.Location = New System.Drawing.Point(8, 16)
        Me.picture.Name = "picture"
        Me.picture.Size = New System.Drawing.Size(16, 16)
        Me.picture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picture.TabIndex = 2
        Me.picture.TabStop = False
        '
        'FlatButton
        '
        Me.Controls.Add(Me.picture)
        Me.Controls.Add(Me.label)
        Me.Name = "FlatButton"
        Me.Size = New System.Drawing.Size(100, 50)
        Me.ResumeLayout(False)

    End Sub

End Class
