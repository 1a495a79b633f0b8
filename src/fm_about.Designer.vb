<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_about
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lb_tytul = New System.Windows.Forms.Label()
        Me.lb_wersja = New System.Windows.Forms.Label()
        Me.lb_licencja = New System.Windows.Forms.Label()
        Me.bt_ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lb_tytul
        '
        Me.lb_tytul.AutoSize = True
        Me.lb_tytul.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_tytul.Location = New System.Drawing.Point(20, 20)
        Me.lb_tytul.Name = "lb_tytul"
        Me.lb_tytul.Size = New System.Drawing.Size(230, 16)
        Me.lb_tytul.TabIndex = 0
        Me.lb_tytul.Text = "Usuń kopię baz SQL Insert GT"
        '
        'lb_wersja
        '
        Me.lb_wersja.AutoSize = True
        Me.lb_wersja.Location = New System.Drawing.Point(20, 50)
        Me.lb_wersja.Name = "lb_wersja"
        Me.lb_wersja.Size = New System.Drawing.Size(45, 13)
        Me.lb_wersja.TabIndex = 1
        '
        'lb_licencja
        '
        Me.lb_licencja.AutoSize = True
        Me.lb_licencja.Location = New System.Drawing.Point(20, 75)
        Me.lb_licencja.Name = "lb_licencja"
        Me.lb_licencja.Size = New System.Drawing.Size(52, 13)
        Me.lb_licencja.TabIndex = 2
        '
        'bt_ok
        '
        Me.bt_ok.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bt_ok.Location = New System.Drawing.Point(108, 105)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 23)
        Me.bt_ok.TabIndex = 3
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'fm_about
        '
        Me.AcceptButton = Me.bt_ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_ok
        Me.ClientSize = New System.Drawing.Size(290, 145)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.lb_licencja)
        Me.Controls.Add(Me.lb_wersja)
        Me.Controls.Add(Me.lb_tytul)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_about"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "O programie"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_tytul As System.Windows.Forms.Label
    Friend WithEvents lb_wersja As System.Windows.Forms.Label
    Friend WithEvents lb_licencja As System.Windows.Forms.Label
    Friend WithEvents bt_ok As System.Windows.Forms.Button

End Class
