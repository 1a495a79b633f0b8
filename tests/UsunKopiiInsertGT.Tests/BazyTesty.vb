' Jobs 4, 5 and 7 against the SQL Server stand-in: list the suite's databases, mark the copies,
' detach or drop them.
Public Class BazyTesty

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own data folder and
    ''' databases made in the constructor, and a drop or detach in one test never shows in another.
    ''' </summary>
    Private ReadOnly dane As String = NowyKatalog()
    Private ReadOnly serwerSql As String

    Public Sub New()
        Baza(dane, "ABC", "Firma ABC", "1.40")
        Baza(dane, "ABC_k130", "Firma ABC kopia z wersji 1.30", "1.30")
        Baza(dane, "ABC_k135", "Firma ABC kopia z wersji 1.35", "1.35")
        ' ABC_k120 is given version 1.40 although its name says 1.20, so the pattern ^1\.3 in the
        ' marking test leaves it unticked while the 1.30 and 1.35 copies are ticked.
        Baza(dane, "ABC_k120", "Firma ABC kopia z wersji 1.20", "1.40")
        Baza(dane, "XYZ_k130", "Firma XYZ kopia z wersji 1.30", "1.30", "XYZ S.A.")
        Baza(dane, "Magazyn", Nothing, "2.0")
        ' The passing tests sign in with the login and password given here; any other password
        ' makes the server answer Login failed for user, as the second test expects.
        serwerSql = Serwer(dane, "sa", "Haslo123")
    End Sub

    <Fact>
    Public Sub Login_ListsOnlyTheSuitesDatabases()
        Using f As Form1 = Otworz()
            Assert.Empty(Zaloguj(f, serwerSql, "sa", "Haslo123"))
            ' Each expected row joins four values with |, the last being the tick that the marking
            ' test reads at index 3; Magazyn, made without a name, is not among them.
            Assert.Equal({"Firma ABC|ABC Sp. z o.o.|1.40|False", "Firma ABC kopia z wersji 1.20|ABC Sp. z o.o.|1.40|False",
                          "Firma ABC kopia z wersji 1.30|ABC Sp. z o.o.|1.30|False", "Firma ABC kopia z wersji 1.35|ABC Sp. z o.o.|1.35|False",
                          "Firma XYZ kopia z wersji 1.30|XYZ S.A.|1.30|False"}, Wiersze(f))
            Dim grid As DataGridView = K(Of DataGridView)(f, "grid_sql")
            Assert.IsType(Of DataGridViewCheckBoxColumn)(grid.Columns("Zaznacz"))
            Assert.Equal("Odłącz|Nazwa bazy|Nazwa podmiotu|Wersja bazy", String.Join("|",
                grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.HeaderText)))
            ' Choosing drop renames the tick column's header from Odłącz to Usuń.
            K(Of RadioButton)(f, "rb_usun").PerformClick()
            Assert.Equal("Usuń", grid.Columns("Zaznacz").HeaderText)
        End Using
    End Sub

    <Fact>
    Public Sub Login_WithoutServerWrongPasswordOrWindowsAuth_ListsNothing()
        Using f As Form1 = Otworz()
            Assert.Empty(Zaloguj(f, "", "sa", "Haslo123"))
            Assert.Equal("Uzupełnij dane do logowania", Podpowiedz(f))
            Dim okna As List(Of String) = Zaloguj(f, serwerSql, "sa", "zle")
            Assert.Single(okna)
            Assert.Contains("Błąd pobierania listy podmiotów", okna(0))
            Assert.Contains("Login failed for user 'sa'", okna(0))
            ' With the sqlauth box ticked and both fields empty, listing still fails with one
            ' message and leaves the grid empty, so the action button then has nothing to do.
            K(Of CheckBox)(f, "sqlauth").Checked = True
            okna = Zaloguj(f, serwerSql, "", "")
            Assert.Single(okna)
            Assert.Contains("Błąd pobierania listy podmiotów", okna(0))
            Assert.Empty(Wiersze(f))
            K(Of Button)(f, "Button_generuj").PerformClick()
            Assert.Equal("Nie ma co robić....", Podpowiedz(f))
        End Using
    End Sub

    <Fact>
    Public Sub MarkAutomatically_TicksCopiesMatchingBothPatterns()
        Using f As Form1 = Otworz()
            K(Of Button)(f, "bt_Zaznacz").PerformClick()
            Assert.Equal("Najpierw muszą być podmioty....", Podpowiedz(f))
            Zaloguj(f, serwerSql, "sa", "Haslo123")
            K(Of TextBox)(f, "tx_kopia_z_wersji").Text = "ABC"
            K(Of TextBox)(f, "tx_wersja").Text = "^1\.3"
            K(Of Button)(f, "bt_Zaznacz").PerformClick()
            ' Only rows 2 and 3, the ABC copies at 1.30 and 1.35, are ticked: the 1.20 copy
            ' carries version 1.40, and the XYZ row has no ABC.
            Assert.Equal({"False", "False", "True", "True", "False"}, Wiersze(f).Select(Function(w) w.Split("|"c)(3)))
            ' An invalid pattern is reported and leaves the ticks as they were.
            K(Of TextBox)(f, "tx_kopia_z_wersji").Text = "ABC("
            K(Of Button)(f, "bt_Zaznacz").PerformClick()
            Assert.StartsWith("Błędny wzorzec", Podpowiedz(f))
            Assert.Equal({"False", "False", "True", "True", "False"}, Wiersze(f).Select(Function(w) w.Split("|"c)(3)))
        End Using
    End Sub

    ' Lists, marks every copy, then presses the action button and answers Yes.
    Private Function Wykonaj(ByVal f As Form1, ByVal usun As Boolean, Optional ByVal wTleUsunieta As String = Nothing) As List(Of String)
        Zaloguj(f, serwerSql, "sa", "Haslo123")
        K(Of RadioButton)(f, If(usun, "rb_usun", "rb_odlacz")).PerformClick()
        K(Of TextBox)(f, "tx_kopia_z_wersji").Text = "ABC"
        K(Of Button)(f, "bt_Zaznacz").PerformClick()
        ' Deleting the file after marking keeps its row ticked, so the program still asks the
        ' server to drop or detach a database that is already gone.
        If wTleUsunieta IsNot Nothing Then File.Delete(Path.Combine(dane, wTleUsunieta))
        Return ZOknami(Sub() K(Of Button)(f, "Button_generuj").PerformClick(), DialogResult.Yes)
    End Function

    <Fact>
    Public Sub Detach_RemovesTickedDatabasesAndKeepsTheirFiles()
        Using f As Form1 = Otworz()
            Dim okna As List(Of String) = Wykonaj(f, False)
            Assert.Single(okna)
            ' Only the confirmation appears; the three ABC copies end up in the odlaczone folder,
            ' where the server's detach moves them, while the ABC database itself and the XYZ copy
            ' stay listed.
            Assert.Contains("Czy na pewno usunąć/odłączyć zaznaczone podmioty ?", okna(0))
            Assert.Equal({"Firma ABC|ABC Sp. z o.o.|1.40|False", "Firma XYZ kopia z wersji 1.30|XYZ S.A.|1.30|False"}, Wiersze(f))
            Assert.Equal({"ABC_k120", "ABC_k130", "ABC_k135"}, Directory.GetFiles(Path.Combine(dane, "odlaczone")).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
            Assert.False(File.Exists(Path.Combine(dane, "ABC_k130")))
        End Using
    End Sub

    <Fact>
    Public Sub Drop_DeletesTickedDatabases_ReportingOneThatIsGone()
        Using f As Form1 = Otworz()
            Dim okna As List(Of String) = Wykonaj(f, True, "ABC_k130")
            ' The first window is the confirmation and the second the failed drop of ABC_k130,
            ' which the server reports as error 3701 because its file is gone; the other two
            ' copies are still dropped.
            Assert.Equal(2, okna.Count)
            Assert.Contains("Błąd usunięcia/odłączenia podmiotu: Firma ABC kopia z wersji 1.30", okna(1))
            Assert.Contains("Cannot drop the database 'ABC_k130'", okna(1))
            Assert.Equal({"Firma ABC|ABC Sp. z o.o.|1.40|False", "Firma XYZ kopia z wersji 1.30|XYZ S.A.|1.30|False"}, Wiersze(f))
            Assert.Equal({"ABC", "Magazyn", "XYZ_k130"}, Directory.GetFiles(dane).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
            Assert.False(Directory.Exists(Path.Combine(dane, "odlaczone")))
            ' A password changed after listing: the failed connection is reported and nothing is dropped.
            K(Of TextBox)(f, "tx_kopia_z_wersji").Text = "XYZ"
            K(Of Button)(f, "bt_Zaznacz").PerformClick()
            K(Of TextBox)(f, "sqlpasswd").Text = "zle"
            okna = ZOknami(Sub() K(Of Button)(f, "Button_generuj").PerformClick(), DialogResult.Yes)
            ' As above, the confirmation comes first, so the login failure is the second window.
            Assert.Contains("Login failed for user 'sa'", okna(1))
            Assert.True(File.Exists(Path.Combine(dane, "XYZ_k130")))
        End Using
    End Sub

End Class
