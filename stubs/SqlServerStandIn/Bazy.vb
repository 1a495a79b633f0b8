' ZASTĘPNIK serwera SQL (stand-in): bazy danych jako pliki i wykonanie poleceń programu UsunKopiiInsertGT.
' Jeden plik w katalogu danych to jedna baza (nazwa pliku = nazwa bazy); "master" jest zawsze.
' Plik: najpierw wiersze "nazwa=wartość" - właściwości rozszerzone bazy (fn_listextendedproperty),
' potem "[tabela]" zaczyna kolejny wiersz tabeli, a po nim wiersze "kolumna=wartość".
' Odłączona baza trafia do podkatalogu "odlaczone", usunięta znika.

' Wynik zapytania: nazwy i typy kolumn ("s" tekst, "i" int, "b" bit) oraz wiersze.
Public Class Tabela
    Public Nazwy As New List(Of String)
    Public Typy As New List(Of String)
    Public Wiersze As New List(Of Object())
End Class

Public Class BladSql
    Inherits Exception
    Public Numer As Integer, Klasa As Byte
    Sub New(ByVal numer As Integer, ByVal klasa As Byte, ByVal opis As String)
        MyBase.New(opis)
        Me.Numer = numer : Me.Klasa = klasa
    End Sub
End Class

Public Class Bazy
    Public Katalog As String, Login As String, Haslo As String
    ' Kolumny typu int w tabelach baz; pozostałe są tekstem.
    Shared ReadOnly KolumnyInt As String() = {"adr_id", "adr_TypAdresu", "pd_TypKsiegowosci"}
    Shared ReadOnly Nazwy As StringComparer = StringComparer.OrdinalIgnoreCase

    Sub New(ByVal katalog As String, ByVal login As String, ByVal haslo As String)
        Me.Katalog = katalog : Me.Login = login : Me.Haslo = haslo
    End Sub

    ' Nazwy baz: master i pliki katalogu danych, w kolejności alfabetycznej.
    Function Lista() As List(Of String)
        Dim wynik As List(Of String) = Directory.GetFiles(Katalog).Select(Function(f) Path.GetFileName(f)).ToList()
        wynik.Sort(Nazwy)
        wynik.Insert(0, "master")
        Return wynik
    End Function

    ' Nazwa bazy tak, jak jest zapisana (porównanie bez wielkości liter), albo Nothing.
    Function Znajdz(ByVal nazwa As String) As String
        Return Lista().FirstOrDefault(Function(b) Nazwy.Equals(b, nazwa))
    End Function

    Function Wczytaj(ByVal baza As String) As Dictionary(Of String, List(Of Dictionary(Of String, Object)))
        Dim tabele As New Dictionary(Of String, List(Of Dictionary(Of String, Object)))(Nazwy)
        Dim wlasciwosci As New List(Of Dictionary(Of String, Object))
        tabele("fn_listextendedproperty") = wlasciwosci
        If Nazwy.Equals(baza, "master") Then Return tabele
        Dim wiersz As Dictionary(Of String, Object) = Nothing
        For Each linia As String In File.ReadAllLines(Path.Combine(Katalog, baza), Encoding.UTF8)
            Dim m As Match = Regex.Match(linia, "^\s*\[(\w+)\]\s*$")
            If m.Success Then
                wiersz = New Dictionary(Of String, Object)(Nazwy)
                If Not tabele.ContainsKey(m.Groups(1).Value) Then tabele(m.Groups(1).Value) = New List(Of Dictionary(Of String, Object))
                tabele(m.Groups(1).Value).Add(wiersz)
            ElseIf linia.Contains("=") Then
                Dim klucz As String = linia.Substring(0, linia.IndexOf("="c)).Trim()
                Dim wartosc As String = linia.Substring(linia.IndexOf("="c) + 1).Trim()
                If wiersz Is Nothing Then
                    wlasciwosci.Add(New Dictionary(Of String, Object)(Nazwy) From {{"name", klucz}, {"value", wartosc}})
                Else
                    wiersz(klucz) = If(KolumnyInt.Contains(klucz, Nazwy), CObj(CInt(wartosc)), wartosc)
                End If
            End If
        Next
        Return tabele
    End Function

    ' Polecenie programu; wynik albo błąd trafia do odpowiedzi, zakończonej DONE (0xFD) lub DONEPROC (0xFE).
    Sub Wykonaj(ByVal sql As String, ByVal parametry As Dictionary(Of String, String), ByVal baza As String, ByVal odp As Tokeny, ByVal koniec As Byte)
        Try
            Dim t As Tabela = Uruchom(sql.Trim(), parametry, baza)
            If t IsNot Nothing Then
                odp.Wynik(t)
                odp.Done(koniec, &H10, &HC1, t.Wiersze.Count)
            Else
                If koniec = &HFE Then odp.Bajty(&H79, 0, 0, 0, 0) ' RETURNSTATUS 0
                odp.Done(koniec, 0, &HE0, 0)
            End If
        Catch ex As BladSql
            odp.Blad(ex.Numer, 1, ex.Klasa, ex.Message)
            odp.Done(koniec, 2, 0, 0)
        End Try
    End Sub

    ' sp_databases, sp_detach_db, DROP DATABASE albo zapytanie; Nothing, gdy polecenie nie zwraca wierszy.
    Function Uruchom(ByVal sql As String, ByVal parametry As Dictionary(Of String, String), ByVal baza As String) As Tabela
        If Regex.IsMatch(sql, "^(EXEC(UTE)?\s+)?sp_databases$", RegexOptions.IgnoreCase) Then
            Dim t As New Tabela
            t.Nazwy.AddRange({"DATABASE_NAME", "DATABASE_SIZE", "REMARKS"})
            t.Typy.AddRange({"s", "i", "s"})
            ' Only master and the files of the data folder are listed, so model, msdb and tempdb,
            ' which SQL Server's sp_databases also returns, never appear here.
            For Each b As String In Lista()
                Dim plik As String = Path.Combine(Katalog, b)
                ' master has no file, so its DATABASE_SIZE is 0 here, while SQL Server gives its
                ' real size; a file's size is rounded up to whole kilobytes, e.g. 1500 bytes give
                ' (1500 + 1023) \ 1024 = 2.
                t.Wiersze.Add({b, If(File.Exists(plik), CInt((New FileInfo(plik).Length + 1023) \ 1024), 0), DBNull.Value})
            Next
            Return t
        End If
        Dim m As Match = Regex.Match(sql, "^EXEC(?:UTE)?\s+(?:master\.dbo\.)?sp_detach_db\s+@dbname\s*=\s*(.+)$", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim nazwa As String = m.Groups(1).Value.Trim()
            nazwa = If(nazwa.StartsWith("@"), If(parametry IsNot Nothing AndAlso parametry.ContainsKey(nazwa), parametry(nazwa), Nothing), CStr(Wartosc(nazwa, Nothing)))
            Dim b As String = If(nazwa Is Nothing, Nothing, Znajdz(nazwa))
            If b Is Nothing Then Throw New BladSql(15010, 16, "The database '" & nazwa & "' does not exist. Supply a valid database name. To see available databases, use sys.databases.")
            If Nazwy.Equals(b, "master") Then Throw New BladSql(7940, 16, "System databases master, model, msdb, and tempdb cannot be detached.")
            Dim odlaczone As String = Path.Combine(Katalog, "odlaczone")
            Directory.CreateDirectory(odlaczone)
            File.Delete(Path.Combine(odlaczone, b))
            File.Move(Path.Combine(Katalog, b), Path.Combine(odlaczone, b))
            Return Nothing
        End If
        m = Regex.Match(sql, "^DROP\s+DATABASE\s+(?:\[((?:[^\]]|\]\])+)\]|(\w+))$", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim nazwa As String = If(m.Groups(1).Success, m.Groups(1).Value.Replace("]]", "]"), m.Groups(2).Value)
            Dim b As String = Znajdz(nazwa)
            If b Is Nothing Then Throw New BladSql(3701, 11, "Cannot drop the database '" & nazwa & "', because it does not exist or you do not have permission.")
            If Nazwy.Equals(b, "master") Then Throw New BladSql(3708, 16, "Cannot drop the database 'master' because it is a system database.")
            File.Delete(Path.Combine(Katalog, b))
            Return Nothing
        End If
        Return Polecenie(sql, Wczytaj(baza))
    End Function

    ' "IF EXISTS(zapytanie) polecenie [else polecenie]" albo "select ...".
    Function Polecenie(ByVal sql As String, ByVal tabele As Dictionary(Of String, List(Of Dictionary(Of String, Object)))) As Tabela
        sql = sql.Trim()
        Dim m As Match = Regex.Match(sql, "^IF\s+EXISTS\s*\(", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim zamkniecie As Integer = Nawias(sql, m.Length - 1)
            Dim galezie As List(Of String) = Podziel(sql.Substring(zamkniecie + 1), "\s+else\s+")
            If Zapytanie(sql.Substring(m.Length, zamkniecie - m.Length), tabele).Wiersze.Count > 0 Then Return Polecenie(galezie(0), tabele)
            Return If(galezie.Count > 1, Polecenie(galezie(1), tabele), Nothing)
        End If
        If Regex.IsMatch(sql, "^select\s", RegexOptions.IgnoreCase) Then Return Zapytanie(sql, tabele)
        ' Only IF EXISTS and select are understood, one statement per text; anything else, such as
        ' UPDATE, gets error 102 here, where SQL Server would run it.
        Throw New BladSql(102, 15, "Incorrect syntax near '" & sql.Split(" "c)(0) & "'.")
    End Function

    ' "select lista [from źródła] [where warunki połączone and]"; źródła łączone iloczynem kartezjańskim.
    Function Zapytanie(ByVal sql As String, ByVal tabele As Dictionary(Of String, List(Of Dictionary(Of String, Object)))) As Tabela
        Dim czesci As List(Of String) = Podziel(Regex.Replace(sql.Trim(), "^select\s+", "", RegexOptions.IgnoreCase), "\s+from\s+")
        Dim wiersze As New List(Of Dictionary(Of String, Object)) From {New Dictionary(Of String, Object)(Nazwy)}
        Dim warunki As New List(Of String)
        If czesci.Count > 1 Then
            Dim zw As List(Of String) = Podziel(czesci(1), "\s+where\s+")
            For Each element As String In Podziel(zw(0), ",")
                Dim nowe As New List(Of Dictionary(Of String, Object))
                For Each lewy In wiersze
                    For Each prawy In Zrodlo(element, tabele)
                        Dim polaczony As New Dictionary(Of String, Object)(lewy, Nazwy)
                        For Each p In prawy
                            ' Same-named columns of two sources are merged and the later source
                            ' wins, and Wartosc drops the prefix in a.id, whereas SQL Server keeps
                            ' such columns apart.
                            polaczony(p.Key) = p.Value
                        Next
                        nowe.Add(polaczony)
                    Next
                Next
                wiersze = nowe
            Next
            If zw.Count > 1 Then warunki = Podziel(zw(1), "\s+and\s+")
        End If
        Dim wynik As New Tabela
        Dim wyrazenia As New List(Of String)
        For Each pozycja As String In Podziel(czesci(0), ",")
            Dim pola As List(Of String) = Podziel(pozycja, "\s+as\s+")
            wyrazenia.Add(pola(0))
            wynik.Nazwy.Add(If(pola.Count > 1, pola(1), If(Regex.IsMatch(pola(0), "^\w+$"), pola(0), "")))
            wynik.Typy.Add(Typ(pola(0)))
        Next
        For Each w In wiersze
            If warunki.All(Function(warunek) Spelniony(warunek, w)) Then wynik.Wiersze.Add(wyrazenia.Select(Function(e) Wartosc(e, w)).ToArray())
        Next
        Return wynik
    End Function

    ' Tabela, funkcja ::fn_listextendedproperty(...) albo "(select ...) as alias".
    Function Zrodlo(ByVal tekst As String, ByVal tabele As Dictionary(Of String, List(Of Dictionary(Of String, Object)))) As List(Of Dictionary(Of String, Object))
        If tekst.StartsWith("(") Then
            Dim t As Tabela = Zapytanie(tekst.Substring(1, Nawias(tekst, 0) - 1), tabele)
            Return t.Wiersze.Select(Function(w) Enumerable.Range(0, w.Length).ToDictionary(Function(i) t.Nazwy(i), Function(i) w(i), Nazwy)).ToList()
        End If
        ' Only the leading name counts: an alias or a JOIN ... ON after it is dropped without an
        ' error, and a database or schema prefix is ignored, so the name is always looked up in
        ' the current database, unlike SQL Server.
        Dim nazwa As String = Regex.Match(tekst, "^(?:::)?(?:\w+\.)*(\w+)").Groups(1).Value
        If Not tabele.ContainsKey(nazwa) Then Throw New BladSql(208, 16, "Invalid object name '" & tekst & "'.")
        Return tabele(nazwa)
    End Function

    Function Spelniony(ByVal warunek As String, ByVal wiersz As Dictionary(Of String, Object)) As Boolean
        ' Only = is understood, joined by and; <, LIKE, OR and NOT, which SQL Server accepts, give
        ' error 102 or 207 here.
        Dim strony As List(Of String) = Podziel(warunek, "\s*=\s*")
        If strony.Count <> 2 Then Throw New BladSql(102, 15, "Incorrect syntax near '" & warunek & "'.")
        ' Porównanie jak w sortowaniu CI (bez wielkości liter).
        Return Nazwy.Equals(CStr(Wartosc(strony(0), wiersz)), CStr(Wartosc(strony(1), wiersz)))
    End Function

    ' Wyrażenia: 'tekst', liczba, NULL, kolumna, cast(x as typ), convert(typ, x).
    Function Wartosc(ByVal e As String, ByVal wiersz As Dictionary(Of String, Object)) As Object
        e = e.Trim()
        Dim m As Match = Regex.Match(e, "^N?'(.*)'$", RegexOptions.Singleline)
        If m.Success Then Return m.Groups(1).Value.Replace("''", "'")
        If Regex.IsMatch(e, "^-?\d+$") Then Return CInt(e)
        If e.ToUpper() = "NULL" Then Return DBNull.Value
        m = Regex.Match(e, "^cast\s*\((.*)\s+as\s+(\w+)\s*\)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then Return Konwertuj(Wartosc(m.Groups(1).Value, wiersz), m.Groups(2).Value)
        m = Regex.Match(e, "^convert\s*\(\s*(\w+)\s*,(.*)\)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then Return Konwertuj(Wartosc(m.Groups(2).Value, wiersz), m.Groups(1).Value)
        m = Regex.Match(e, "^(?:\w+\.)?(\w+)$")
        If m.Success AndAlso wiersz IsNot Nothing AndAlso wiersz.ContainsKey(m.Groups(1).Value) Then Return wiersz(m.Groups(1).Value)
        Throw New BladSql(207, 16, "Invalid column name '" & e & "'.")
    End Function

    Function Konwertuj(ByVal v As Object, ByVal typ As String) As Object
        If IsDBNull(v) Then Return v
        Select Case typ.ToLower()
            Case "bit" : Return CInt(v) <> 0
            Case "int" : Return CInt(v)
            ' Any other type name, even an undefined one, turns the value into text here, where
            ' SQL Server rejects a type it doesn't know.
            Case Else : Return CStr(v)
        End Select
    End Function

    ' Typ kolumny wyniku, znany bez wierszy.
    Function Typ(ByVal e As String) As String
        e = e.Trim()
        Dim m As Match = Regex.Match(e, "^(?:cast\s*\(.*\s+as\s+(\w+)\s*\)|convert\s*\(\s*(\w+)\s*,.*\))$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim docelowy As String = (m.Groups(1).Value & m.Groups(2).Value).ToLower()
        If docelowy = "bit" Then Return "b"
        If docelowy = "int" OrElse Regex.IsMatch(e, "^-?\d+$") OrElse KolumnyInt.Contains(Regex.Replace(e, "^\w+\.", ""), Nazwy) Then Return "i"
        Return "s"
    End Function

    ' Pozycja nawiasu zamykającego ten, który stoi w tekście na miejscu "otwarcie".
    Function Nawias(ByVal tekst As String, ByVal otwarcie As Integer) As Integer
        Dim glebokosc As Integer = 0
        Dim cytat As Boolean = False
        For i As Integer = otwarcie To tekst.Length - 1
            If tekst(i) = "'"c Then cytat = Not cytat
            If Not cytat AndAlso tekst(i) = "("c Then glebokosc += 1
            If Not cytat AndAlso tekst(i) = ")"c Then glebokosc -= 1
            If glebokosc = 0 Then Return i
        Next
        Throw New BladSql(102, 15, "Incorrect syntax near ')'.")
    End Function

    ' Dzieli tekst separatorem (wyrażenie regularne) tylko poza nawiasami i cudzysłowami.
    Function Podziel(ByVal tekst As String, ByVal separator As String) As List(Of String)
        Dim wynik As New List(Of String)
        Dim re As New Regex("\G(?:" & separator & ")", RegexOptions.IgnoreCase)
        Dim glebokosc As Integer = 0, poczatek As Integer = 0, i As Integer = 0
        Dim cytat As Boolean = False
        While i < tekst.Length
            If tekst(i) = "'"c Then cytat = Not cytat
            If Not cytat AndAlso tekst(i) = "("c Then glebokosc += 1
            If Not cytat AndAlso tekst(i) = ")"c Then glebokosc -= 1
            Dim m As Match = re.Match(tekst, i)
            If Not cytat AndAlso glebokosc = 0 AndAlso m.Success AndAlso m.Length > 0 Then
                wynik.Add(tekst.Substring(poczatek, i - poczatek).Trim())
                i += m.Length
                poczatek = i
            Else
                i += 1
            End If
        End While
        wynik.Add(tekst.Substring(poczatek).Trim())
        Return wynik
    End Function

End Class
