' Jobs 1, 2, 3, 6, 8 and 10: the window, its login fields, the action choice, the about box and the vendor's page.
Public Class Form1Testy

    <Fact>
    Public Sub Start_OpensWithIconAndDetachChosen()
        ' With no folder given, Otworz points ProgramFiles at a fresh empty directory, so no
        ' archiw.xml is found and the window shows its defaults: detach chosen and the button
        ' labelled to match.
        Using f As Form1 = Otworz()
            Assert.True(f.Visible)
            Assert.NotNull(f.Icon)
            Assert.True(K(Of RadioButton)(f, "rb_odlacz").Checked)
            Assert.Equal("Odłącz &bazy", K(Of Button)(f, "Button_generuj").Text)
        End Using
    End Sub

    ''' <summary>
    ''' Writes archiw.xml under a new ProgramFiles folder at InsERT\InsERT GT. The xml argument
    ''' starts inside auth_mode and supplies its closing tag and the rest, so each caller shapes the
    ''' file. Nothing writes no file at all.
    ''' </summary>
    Private Function ZPliku(ByVal xml As String) As Form1
        Dim katalog As String = NowyKatalog()
        If xml IsNot Nothing Then
            Directory.CreateDirectory(Path.Combine(katalog, "InsERT", "InsERT GT"))
            File.WriteAllText(Path.Combine(katalog, "InsERT", "InsERT GT", "archiw.xml"),
                "<archiw><sql_server>SERWER\GT</sql_server><auth_mode>" & xml & "</archiw>")
        End If
        Return Otworz(katalog)
    End Function

    ''' <summary>
    ''' Joins server, login, password and the Windows-auth box with "|", so
    ''' "SERWER\GT|adm|a\b|False" reads as server SERWER\GT, login adm, password a\b, box unticked.
    ''' </summary>
    Private Function Pola(ByVal f As Form1) As String
        Return K(Of TextBox)(f, "sqlsrv").Text & "|" & K(Of TextBox)(f, "sqllogin").Text & "|" & K(Of TextBox)(f, "sqlpasswd").Text & "|" & K(Of CheckBox)(f, "sqlauth").Checked
    End Function

    <Fact>
    Public Sub ArchiwXml_FillsLoginByItsMode()
        Using f As Form1 = ZPliku("WINDOWS</auth_mode><sql_login encrypted=""0""></sql_login>")
            Assert.Equal("SERWER\GT|||True", Pola(f))
            Assert.False(K(Of TextBox)(f, "sqllogin").Enabled)
        End Using
        ' With encrypted="0" the text splits at its first backslash: "adm\a\b" gives login adm and
        ' password a\b.
        Using f As Form1 = ZPliku("MIXED</auth_mode><sql_login encrypted=""0"">adm\a\b</sql_login>")
            Assert.Equal("SERWER\GT|adm|a\b|False", Pola(f))
        End Using
        ' An encrypted login leaves every field empty, the server too, which matches the
        ' missing-file case below.
        Using f As Form1 = ZPliku("MIXED</auth_mode><sql_login encrypted=""1"">adm\x1y2</sql_login>")
            Assert.Equal("|||False", Pola(f))
        End Using
        Using f As Form1 = ZPliku(Nothing)
            Assert.Equal("|||False", Pola(f))
        End Using
    End Sub

    <Fact>
    Public Sub WindowsAuthentication_DisablesLoginAndPassword()
        Using f As Form1 = Otworz()
            Dim auth As CheckBox = K(Of CheckBox)(f, "sqlauth")
            ' Setting Checked in code raises the change handler, so both directions of the toggle
            ' are checked.
            auth.Checked = True
            Assert.False(K(Of TextBox)(f, "sqllogin").Enabled)
            Assert.False(K(Of TextBox)(f, "sqlpasswd").Enabled)
            auth.Checked = False
            Assert.True(K(Of TextBox)(f, "sqllogin").Enabled)
            Assert.True(K(Of TextBox)(f, "sqlpasswd").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ActionChoice_SetsButtonText()
        Using f As Form1 = Otworz()
            ' PerformClick on a radio button ticks it. The button caption follows the chosen
            ' action, with & marking its access key.
            K(Of RadioButton)(f, "rb_usun").PerformClick()
            Assert.Equal("Usuń &bazy", K(Of Button)(f, "Button_generuj").Text)
            K(Of RadioButton)(f, "rb_odlacz").PerformClick()
            Assert.Equal("Odłącz &bazy", K(Of Button)(f, "Button_generuj").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AboutMenu_ShowsVersionAndCloses()
        Using f As Form1 = Otworz()
            Dim pomoc As ToolStripMenuItem = CType(f.MainMenuStrip.Items("PomocToolStripMenuItem"), ToolStripMenuItem)
            ' ZOknami clicks About while a timer reads each modal dialog and answers it, so this
            ' call returns once the box is closed.
            Dim okna As List(Of String) = ZOknami(Sub() pomoc.DropDownItems("OProgramieToolStripMenuItem").PerformClick())
            Assert.Single(okna)
            Assert.Contains("O programie", okna(0))
            Assert.Contains(Form1.reg_proj_Wersja, okna(0))
            Assert.Contains(Form1.licnazwa, okna(0))
            Assert.False(Application.OpenForms.OfType(Of fm_about)().Any())
        End Using
    End Sub

    <Fact>
    Public Sub RedLabel_HandsVendorsPageToBrowser()
        ' A stand-in xdg-open first on PATH records the address it is given.
        Dim katalog As String = NowyKatalog()
        Dim zapis As String = Path.Combine(katalog, "adres")
        ' The script writes its first argument to the file zapis.
        File.WriteAllText(Path.Combine(katalog, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > '" & zapis & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(katalog, "xdg-open") & """").WaitForExit()
        Dim sciezka As String = Environment.GetEnvironmentVariable("PATH")
        ' Prepending the folder makes this xdg-open win the lookup. The Finally restores PATH for
        ' later tests.
        Environment.SetEnvironmentVariable("PATH", katalog & ":" & sciezka)
        Try
            Using f As Form1 = Otworz()
                ' Label exposes no public click, so the protected OnClick is invoked through
                ' reflection.
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(K(Of Label)(f, "Label4"), {EventArgs.Empty})
                ' The browser runs as its own process, so this polls up to 50 × 100 ms = 5 s for a
                ' non-empty record.
                For proba As Integer = 1 To 50
                    If File.Exists(zapis) AndAlso File.ReadAllText(zapis) <> "" Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                ' Trim drops the newline that echo appends.
                Assert.Equal("http://www.vendor.example", File.ReadAllText(zapis).Trim())
            End Using
        Finally
            Environment.SetEnvironmentVariable("PATH", sciezka)
        End Try
    End Sub

End Class
