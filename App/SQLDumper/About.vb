Namespace SQLDumper
''' <summary>
''' Shows the program's title, version and copyright from the assembly attributes.
''' </summary>
Public Class About
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbl_title As System.Windows.Forms.Label
    Friend WithEvents lbl_version As System.Windows.Forms.Label
    Friend WithEvents lbl_copyright As System.Windows.Forms.Label
    Friend WithEvents btn_ok As System.Windows.Forms.Button

    ''' <summary>
    ''' Controls are created and placed in code at fixed pixel positions, so moving one means
    ''' adjusting the others and ClientSize too.
    ''' </summary>
    Public Sub New()
        ' The title font is a bold copy of the form's own font.
        lbl_title = New Label With {.Location = New Point(12, 12), .AutoSize = True, .Font = New Font(Me.Font, FontStyle.Bold)}
        lbl_version = New Label With {.Location = New Point(12, 40), .AutoSize = True}
        lbl_copyright = New Label With {.Location = New Point(12, 64), .AutoSize = True}
        btn_ok = New Button With {.Location = New Point(197, 96), .Text = "OK", .DialogResult = DialogResult.OK}
        Me.Controls.AddRange(New Control() {lbl_title, lbl_version, lbl_copyright, btn_ok})
        Me.Text = "About " & My.Application.Info.Title
        Me.ClientSize = New Size(284, 131)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        ' With AcceptButton set, pressing Enter clicks btn_ok.
        Me.AcceptButton = btn_ok
    End Sub

    ''' <summary>
    ''' The labels are filled on Load, not in the constructor.
    ''' </summary>
    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbl_title.Text = My.Application.Info.Title
        lbl_version.Text = "Version " & Functions.Version()
        lbl_copyright.Text = My.Application.Info.Copyright
    End Sub

    ''' <summary>
    ''' Closing here is needed when the form is opened with Show, because a button's DialogResult
    ''' closes the form by itself only under ShowDialog.
    ''' </summary>
    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        Me.Close()
    End Sub
End Class
End Namespace
