<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.sqlauth = New System.Windows.Forms.CheckBox()
        Me.grid_sql = New System.Windows.Forms.DataGridView()
        Me.Button_anuluj = New System.Windows.Forms.Button()
        Me.Button_generuj = New System.Windows.Forms.Button()
        Me.Button_zaloguj = New System.Windows.Forms.Button()
        Me.sqlsrv = New System.Windows.Forms.TextBox()
        Me.sqllogin = New System.Windows.Forms.TextBox()
        Me.Label_srv = New System.Windows.Forms.Label()
        Me.Label_login = New System.Windows.Forms.Label()
        Me.Label_passwd = New System.Windows.Forms.Label()
        Me.sqlpasswd = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FunkcjeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WyjdźToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OProgramieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tx_kopia_z_wersji = New System.Windows.Forms.TextBox()
        Me.tx_wersja = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.bt_Zaznacz = New System.Windows.Forms.Button()
        Me.pg1 = New System.Windows.Forms.ProgressBar()
        Me.rb_usun = New System.Windows.Forms.RadioButton()
        Me.rb_odlacz = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.grid_sql, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'sqlauth
        '
        Me.sqlauth.AutoSize = True
        Me.sqlauth.Location = New System.Drawing.Point(116, 72)
        Me.sqlauth.Name = "sqlauth"
        Me.sqlauth.Size = New System.Drawing.Size(135, 17)
        Me.sqlauth.TabIndex = 2
        Me.sqlauth.Text = "&Autentykacja Windows"
        Me.sqlauth.UseVisualStyleBackColor = True
        '
        'grid_sql
        '
        Me.grid_sql.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grid_sql.Location = New System.Drawing.Point(31, 204)
        Me.grid_sql.Name = "grid_sql"
        Me.grid_sql.Size = New System.Drawing.Size(638, 266)
        Me.grid_sql.TabIndex = 15
        '
        'Button_anuluj
        '
        Me.Button_anuluj.Location = New System.Drawing.Point(557, 486)
        Me.Button_anuluj.Name = "Button_anuluj"
        Me.Button_anuluj.Size = New System.Drawing.Size(105, 23)
        Me.Button_anuluj.TabIndex = 19
        Me.Button_anuluj.Text = "&Wyjdź"
        Me.Button_anuluj.UseVisualStyleBackColor = True
        '
        'Button_generuj
        '
        Me.Button_generuj.Location = New System.Drawing.Point(276, 486)
        Me.Button_generuj.Name = "Button_generuj"
        Me.Button_generuj.Size = New System.Drawing.Size(105, 23)
        Me.Button_generuj.TabIndex = 18
        Me.Button_generuj.Text = "&Usuń bazy"
        Me.Button_generuj.UseVisualStyleBackColor = True
        '
        'Button_zaloguj
        '
        Me.Button_zaloguj.Location = New System.Drawing.Point(116, 159)
        Me.Button_zaloguj.Name = "Button_zaloguj"
        Me.Button_zaloguj.Size = New System.Drawing.Size(122, 23)
        Me.Button_zaloguj.TabIndex = 7
        Me.Button_zaloguj.Text = "&Zaloguj do serwera"
        Me.Button_zaloguj.UseVisualStyleBackColor = True
        '
        'sqlsrv
        '
        Me.sqlsrv.Location = New System.Drawing.Point(116, 41)
        Me.sqlsrv.Name = "sqlsrv"
        Me.sqlsrv.Size = New System.Drawing.Size(229, 20)
        Me.sqlsrv.TabIndex = 1
        '
        'sqllogin
        '
        Me.sqllogin.Location = New System.Drawing.Point(116, 95)
        Me.sqllogin.Name = "sqllogin"
        Me.sqllogin.Size = New System.Drawing.Size(135, 20)
        Me.sqllogin.TabIndex = 4
        '
        'Label_srv
        '
        Me.Label_srv.AutoSize = True
        Me.Label_srv.Location = New System.Drawing.Point(35, 48)
        Me.Label_srv.Name = "Label_srv"
        Me.Label_srv.Size = New System.Drawing.Size(67, 13)
        Me.Label_srv.TabIndex = 0
        Me.Label_srv.Text = "&Serwer SQL:"
        '
        'Label_login
        '
        Me.Label_login.AutoSize = True
        Me.Label_login.Location = New System.Drawing.Point(35, 102)
        Me.Label_login.Name = "Label_login"
        Me.Label_login.Size = New System.Drawing.Size(36, 13)
        Me.Label_login.TabIndex = 3
        Me.Label_login.Text = "&Login:"
        '
        'Label_passwd
        '
        Me.Label_passwd.AutoSize = True
        Me.Label_passwd.Location = New System.Drawing.Point(35, 128)
        Me.Label_passwd.Name = "Label_passwd"
        Me.Label_passwd.Size = New System.Drawing.Size(39, 13)
        Me.Label_passwd.TabIndex = 5
        Me.Label_passwd.Text = "&Hasło:"
        '
        'sqlpasswd
        '
        Me.sqlpasswd.Location = New System.Drawing.Point(116, 121)
        Me.sqlpasswd.Name = "sqlpasswd"
        Me.sqlpasswd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.sqlpasswd.Size = New System.Drawing.Size(135, 20)
        Me.sqlpasswd.TabIndex = 6
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FunkcjeToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(710, 24)
        Me.MenuStrip1.TabIndex = 20
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FunkcjeToolStripMenuItem
        '
        Me.FunkcjeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WyjdźToolStripMenuItem})
        Me.FunkcjeToolStripMenuItem.Name = "FunkcjeToolStripMenuItem"
        Me.FunkcjeToolStripMenuItem.Size = New System.Drawing.Size(60, 20)
        Me.FunkcjeToolStripMenuItem.Text = "&Funkcje"
        '
        'WyjdźToolStripMenuItem
        '
        Me.WyjdźToolStripMenuItem.Name = "WyjdźToolStripMenuItem"
        Me.WyjdźToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.WyjdźToolStripMenuItem.Text = "&Wyjdź"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OProgramieToolStripMenuItem})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "&Pomoc"
        '
        'OProgramieToolStripMenuItem
        '
        Me.OProgramieToolStripMenuItem.Name = "OProgramieToolStripMenuItem"
        Me.OProgramieToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OProgramieToolStripMenuItem.Text = "&O programie"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'tx_kopia_z_wersji
        '
        Me.tx_kopia_z_wersji.Location = New System.Drawing.Point(538, 99)
        Me.tx_kopia_z_wersji.Name = "tx_kopia_z_wersji"
        Me.tx_kopia_z_wersji.Size = New System.Drawing.Size(131, 20)
        Me.tx_kopia_z_wersji.TabIndex = 11
        '
        'tx_wersja
        '
        Me.tx_wersja.Location = New System.Drawing.Point(538, 125)
        Me.tx_wersja.Name = "tx_wersja"
        Me.tx_wersja.Size = New System.Drawing.Size(131, 20)
        Me.tx_wersja.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(390, 102)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "W &nazwie ""kopia z wersji"" :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(390, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "O w&ersji:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(390, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(272, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Automatyczne zaznaczanie podmiotów"
        '
        'bt_Zaznacz
        '
        Me.bt_Zaznacz.Location = New System.Drawing.Point(465, 159)
        Me.bt_Zaznacz.Name = "bt_Zaznacz"
        Me.bt_Zaznacz.Size = New System.Drawing.Size(122, 23)
        Me.bt_Zaznacz.TabIndex = 14
        Me.bt_Zaznacz.Text = "&Zaznacz automatem"
        Me.bt_Zaznacz.UseVisualStyleBackColor = True
        '
        'pg1
        '
        Me.pg1.Location = New System.Drawing.Point(38, 188)
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(307, 10)
        Me.pg1.Step = 1
        Me.pg1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pg1.TabIndex = 8
        Me.pg1.Visible = False
        '
        'rb_usun
        '
        Me.rb_usun.AutoSize = True
        Me.rb_usun.Location = New System.Drawing.Point(116, 476)
        Me.rb_usun.Name = "rb_usun"
        Me.rb_usun.Size = New System.Drawing.Size(99, 17)
        Me.rb_usun.TabIndex = 16
        Me.rb_usun.TabStop = True
        Me.rb_usun.Text = "&Usuń bazy SQL"
        Me.rb_usun.UseVisualStyleBackColor = True
        '
        'rb_odlacz
        '
        Me.rb_odlacz.AutoSize = True
        Me.rb_odlacz.Location = New System.Drawing.Point(116, 499)
        Me.rb_odlacz.Name = "rb_odlacz"
        Me.rb_odlacz.Size = New System.Drawing.Size(109, 17)
        Me.rb_odlacz.TabIndex = 17
        Me.rb_odlacz.TabStop = True
        Me.rb_odlacz.Text = "&Odłącz bazy SQL"
        Me.rb_odlacz.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(390, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(247, 18)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Jan Nowak, Nowak Software 2011"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(710, 528)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.rb_odlacz)
        Me.Controls.Add(Me.rb_usun)
        Me.Controls.Add(Me.pg1)
        Me.Controls.Add(Me.bt_Zaznacz)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tx_wersja)
        Me.Controls.Add(Me.tx_kopia_z_wersji)
        Me.Controls.Add(Me.sqlauth)
        Me.Controls.Add(Me.grid_sql)
        Me.Controls.Add(Me.Button_anuluj)
        Me.Controls.Add(Me.Button_generuj)
        Me.Controls.Add(Me.Button_zaloguj)
        Me.Controls.Add(Me.sqlsrv)
        Me.Controls.Add(Me.sqllogin)
        Me.Controls.Add(Me.Label_srv)
        Me.Controls.Add(Me.Label_login)
        Me.Controls.Add(Me.Label_passwd)
        Me.Controls.Add(Me.sqlpasswd)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Usuń kopię baz SQL Insert GT"
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer))
        CType(Me.grid_sql, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(false)
        Me.MenuStrip1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents sqlauth As System.Windows.Forms.CheckBox
    Friend WithEvents grid_sql As System.Windows.Forms.DataGridView
    Friend WithEvents Button_anuluj As System.Windows.Forms.Button
    Friend WithEvents Button_generuj As System.Windows.Forms.Button
    Friend WithEvents Button_zaloguj As System.Windows.Forms.Button
    Friend WithEvents sqlsrv As System.Windows.Forms.TextBox
    Friend WithEvents sqllogin As System.Windows.Forms.TextBox
    Friend WithEvents Label_srv As System.Windows.Forms.Label
    Friend WithEvents Label_login As System.Windows.Forms.Label
    Friend WithEvents Label_passwd As System.Windows.Forms.Label
    Friend WithEvents sqlpasswd As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FunkcjeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WyjdźToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PomocToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OProgramieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tx_kopia_z_wersji As System.Windows.Forms.TextBox
    Friend WithEvents tx_wersja As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bt_Zaznacz As System.Windows.Forms.Button
    Friend WithEvents rb_usun As System.Windows.Forms.RadioButton
    Friend WithEvents rb_odlacz As System.Windows.Forms.RadioButton
    Public WithEvents pg1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
