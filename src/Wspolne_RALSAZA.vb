Imports System.Data.SqlClient
Imports System.Xml
''' <summary>
''' Shared helpers for a Windows Forms program that works with SQL Server and the Sfera COM layer.
''' The SQL helpers report failures through blad, which shows the text built by blad_opis. blad_opis
''' maps Sfera COM error codes to Polish messages and, for the seat-limit code, lists the computers
''' that hold sessions. tbl_insident_max_id chains sql_select, sql_exec and a stored procedure on
''' one connection and transaction. ReadLicense decodes each licence line with PassDeCodeLic and
''' writes Form1's shared licence fields, so those fields hold licence data only after it has run.
''' The other members are standalone helpers for dates, periods, grid copying, XML lookup and
''' strings.
''' </summary>
Public Class Wspolne_RALSAZA
    ''' <summary>
    ''' Shared, writable array of 22 Short values; changing an element changes it for every caller
    ''' in the process.
    ''' </summary>
    Public Shared relacja_dok_typ_fl_grupy As Short() = New Short() {-1, 10, 4, 10, 4, 11, 5, _
                                                                    -1, -1, 12, 13, 12, _
                                                                    13, 12, 7, 9, 8, _
                                                                    -1, -1, -1, -1, 6}


    Sub New()
    End Sub

    ''' <summary>
    ''' Shows the text built by blad_opis in a critical message box titled with Form1.reg_proj, with
    ''' underscores turned to spaces. A Nothing description shows nothing at all, which is how
    ''' sql_select stays silent when its bladstr is Nothing.
    ''' </summary>
    Public Shared Sub blad(ByVal opis_par As String, Optional ByVal ex As Exception = Nothing, Optional ByVal mycon As SqlConnection = Nothing, Optional ByVal db As String = Nothing)
        If opis_par Is Nothing Then Exit Sub

        MsgBox(blad_opis(opis_par, ex, mycon, db), MsgBoxStyle.Critical, Form1.reg_proj.Replace("_", " ").Trim)

    End Sub


    Public Shared Function blad_opis(ByVal opis_par As String, Optional ByVal ex As Exception = Nothing, Optional ByVal mycon As SqlConnection = Nothing, Optional ByVal db As String = Nothing) As String
        Dim strtmp As String = ""
        Dim ExcOpis As String = ""
        Dim ExcOpisPokazacTresc As Boolean = True
        ' The Sfera code table applies only when the exception is exactly a COMException whose
        ' Source contains INSERT in any letter case; any other exception skips to the plain
        ' description below. When ex is Nothing, AndAlso keeps ex.Source from being read.
        If (Not ex Is Nothing) AndAlso (ex.Source.ToUpper.Contains("INSERT") And ex.GetType.ToString = "System.Runtime.InteropServices.COMException") Then
            Dim excom As System.Runtime.InteropServices.COMException = ex
            ' ErrorCode holds the HRESULT as a signed Integer, so the codes appear as negative
            ' numbers. The first Case that matches supplies the Polish text, and %1 or %2
            ' placeholders are left as written.
            Select Case excom.ErrorCode
                Case -2147023174
                    ExcOpis = "Zamknięto lub utracono połączenie z Subiektem GT."
                Case -2147217636
                    ExcOpis = "Zapis spowodowałby naruszenie integralności danych."
                Case -2147217635
                    ExcOpis = "Dostęp zabroniony"
                Case -2147217634
                    ExcOpis = "Operacja nie powiodła się. Należy ponowić próbę."
                Case -2147217628
                    ExcOpis = "Dokument pochodzi z zablokowanego okresu. Nie można go modyfikować."
                Case -2147217618
                    ExcOpis = "Okres jest zablokowany."
                Case -2147217617
                    ExcOpis = "Brak bieżącego rekordu."
                Case -2147217608
                    ExcOpis = "Nie można nadać identyfikatora."
                Case -2147217599
                    ExcOpis = "Błąd bazy danych. Nie udało się rozpocząć transakcji."
                Case -2147217598
                    ExcOpis = "Błąd bazy danych. Nie udało się zatwierdzić transakcji."
                Case -2147217592
                    ExcOpis = "Parametr nie został odnaleziony."
                Case -2147217657
                    ExcOpis = "Błąd połączenia. Program zakończy działanie."
                Case -2147217653
                    ExcOpis = "Nie można odczytać informacji o licencji. Informacje są nieprawidłowe."
                Case -2147217651
                    ExcOpis = "Data instalacji jest niezgodna z ustawieniami systemowymi. Skoryguj datę systemową."
                Case -2147217650
                    ExcOpis = "Program nie obsługuje podmiotu."
                Case -2147217649
                    ExcOpis = "Kod rozszerzający został już wykorzystany."
                Case -2147217648
                    ExcOpis = "Nie ma drukarki w systemie."
                Case -2147217647
                    ExcOpis = "Nie wybrano żadnej drukarki."
                Case -2147217645
                    ExcOpis = "Znaleziono niepoprawny numer licencji. Nie odpowiada informacjom rejestracyjnym."
                Case -2147217642
                    ExcOpis = "Dostęp zabroniony. Użytkownik %1 nie ma prawa do podmiotu %2."
                Case -2147217641
                    ExcOpis = "Baza danych jest w wersji BETA. Poprawnie mogą z nią działać tylko wersje BETA programów."
                Case -2147217640
                    ExcOpis = "Wersja bazy danych jest nowsza od wersji programu. Dalsza praca nie jest możliwa."
                Case -2147217638
                    ExcOpis = "Dane zostały zmienione w tle."
                Case -2147217636
                    ExcOpis = "Zapis spowodowałby naruszenie integralności danych. Więcej informacji na ten temat w pomocy, w rozdziale Problemy techniczne."
                Case -2147217635
                    ExcOpis = "Dostęp zabroniony."
                Case -2147217634
                    ExcOpis = "Operacja nie powiodła się. Należy ponowić próbę."
                Case -2147217633
                    ExcOpis = "Zapis danych nie powiódł się. Proszę spróbować jeszcze raz."
                Case -2147217628
                    ExcOpis = "Dokument pochodzi z zablokowanego okresu. Nie można go modyfikować."
                Case -2147217627
                    ExcOpis = "Dokument unieważniony może być edytowany w ograniczonym zakresie."
                Case -2147217618
                    ExcOpis = "Okres jest zablokowany."
                Case -2147217617
                    ExcOpis = "Brak bieżącego rekordu."
                Case -2147217577
                    ExcOpis = "Brak danych adresowych kontrahenta."
                Case -2147217568
                    ExcOpis = "Brak towaru w magazynie."
                Case -2147217567
                    ExcOpis = "Dokument nie może zostać usunięty, ponieważ dostawy dla niektórych pozycji zostały zmodyfikowane."
                Case -2147217566
                    ExcOpis = "Dokument został usunięty z danych."
                Case -2147217565
                    ExcOpis = "Nie można przeprowadzić inwentaryzacji. Jest wykonywana przez operatora %1 na stacji %2"
                Case -2147217564
                    ExcOpis = "Okres jest zablokowany."
                Case -2147217563
                    ExcOpis = "Nie wybrano kontrahenta."
                Case -2147217562
                    ExcOpis = "Nie wybrano magazynu docelowego."
                Case -2147217561
                    ExcOpis = "Brak zdefiniowanej drukarki fiskalnej."
                Case -2147217560
                    ExcOpis = "Nie udało się zainicjować obsługi wydruków fiskalnych."
                Case -2147217559
                    ExcOpis = "Nie udało się zafiskalizować dokumentu."
                Case -2147217542
                    ExcOpis = "Dokument %1 został unieważniony. Nie można wystawić faktury do tego dokumentu."
                Case -2147217542
                    ExcOpis = "Dokument %1 został unieważniony. Nie można wystawić faktury do tego dokumentu."
                Case -2147217541
                    ExcOpis = "Dokument %1 został unieważniony. Nie można go korygować."
                Case -2147217540
                    ExcOpis = "Dokument wywołał już skutek magazynowy."
                Case -2147217539
                    ExcOpis = "Dla dokumentu został już cofnięty skutek magazynowy."
                Case -2147217538
                    ExcOpis = "Dokument został już unieważniony."
                Case -2147217537
                    ExcOpis = "Ten typ dokumentu nie wywołuje skutku magazynowego."
                Case -2147217536
                    ExcOpis = "Dla tego typu dokumentu nie można wycofać skutku magazynowego."
                Case -2147217534
                    ExcOpis = "Kontrola wartości dokumentu. Wartość netto dokumentu jest mniejsza niż %1."
                Case -2147217533
                    ExcOpis = "Kontrola wartości dokumentu. Wartość brutto dokumentu jest mniejsza niż %1."
                Case -2147217532
                    ExcOpis = "Kontrola wartości dokumentu. Wartość netto w stawce %1 jest mniejsza niż %2."
                Case -2147217531
                    ExcOpis = "Data otrzymania dokumentu nie może być wcześniejsza niż data wystawienia."
                Case -2147217530
                    ExcOpis = "Data sprzedaży nie może być późniejsza niż data wystawienia dokumentu."
                Case -2147217527
                    ExcOpis = "Podany numer jest niepoprawny."
                Case -2147217526
                    ExcOpis = "Należy podać numer oryginalnego dokumentu."
                Case -2147217524
                    ExcOpis = "Wprowadzona kwota zapłacono kartą jest większa od wartości do zapłaty."
                Case -2147217104
                    ExcOpis = "Kwoty Wn i Ma na niektórych pozycjach mają jednocześnie wartości różne od zera."
                Case -2147217103
                    ExcOpis = "Dekret nie bilansuje się."
                Case -2147217102
                    ExcOpis = "Kwoty Wn i Ma na niektórych pozycjach mają jednocześnie wartości równe zero."
                Case -2147216929
                    ExcOpis = "Nie masz uprawnień do wystawiania dokumentów KP."
                Case -2147216928
                    ExcOpis = "Nie masz uprawnień do wystawiania dokumentów KW. "
                Case -2147216943
                    ExcOpis = "Brak uprawnień do sprzedaży poniżej minimalnej marży. Proszę skorygować zaznaczone pozycje i zapisać dokument."
                Case -2147216527
                    ExcOpis = "Nie masz uprawnień do wystawiania dokumentów wpłata bankowa."
                Case -2147216526
                    ExcOpis = "Nie masz uprawnień do wystawiania dokumentów wypłata bankowa."
                Case -2147216597
                    ExcOpis = "Wybrany użytkownik nie znajduje się w bazie danych podmiotu."
                Case -2147217101
                    ExcOpis = "Niektóre grupy na dekrecie nie bilansują się."
                Case -2147217638
                    ExcOpis = "Dane zostały zmienione w tle."
                Case -2147216599
                    ExcOpis = "Nieudana próba zalogowania do serwera."
                Case -2147216600
                    ExcOpis = "Nie można nawiązać połączenia z bazą danych podmiotu."
                Case -2147216598
                    ExcOpis = "Struktura bazy danych jest nieprawidłowa."
                Case -2147216597
                    ExcOpis = "Wybrany użytkownik nie znajduje się w bazie danych podmiotu."
                Case -2147216594
                    ExcOpis = "Istnieje już użytkownik o danym identyfikatorze."
                Case -2147216590
                    ExcOpis = "Wartość z poza dozwolonego zakresu."
                Case -2147216566
                    ExcOpis = "Brak Sfery dla danego typu dokumentu."
                Case -2147216706
                    ExcOpis = "Zostało osiągnięte ograniczenie licencji Sfery na liczbę stanowisk."
                    ' For the seat-limit code, the list of computers holding Sfera sessions is
                    ' appended when a connection and a database name are given.
                    ' ExcOpisPokazacTresc is then cleared, so the caller's description and
                    ' ex.Message are left out.
                    If (Not mycon Is Nothing) And (Not String.IsNullOrEmpty(db)) And (Not db Is Nothing) Then
                        ExcOpis += vbNewLine & vbNewLine & lic_sfera_sgt_wykorzystane(mycon, db)
                        ExcOpisPokazacTresc = False
                    End If
                Case -2147216423
                    ExcOpis = "Nie można zapisać danych kontrahenta. Użytkownik nie ma uprawnień do planu kont."
                Case -2147216255
                    ExcOpis = "Brak uprawnień do zmiany flagi własnej."
                Case -2147216254
                    ExcOpis = "Brak flagi własnej o podanej nazwie."
                Case -2147216214
                    ExcOpis = "Dla kontrahenta zablokowanego nie można wystawić dokumentu."
                Case -2147216192
                    ExcOpis = "Istnieje już kontrahent o podanym numerze NIP."
                Case -2147216138
                    ExcOpis = "Nieprawidłowe ustawienia strony kodowej w systemie. Do prawidłowej pracy programu niezbędna jest domyślnie ustawiona w opcjach regionalnych strona 1250 ANSI - Europa środkowa."
                Case -2147216137
                    ExcOpis = "Konfiguracja opcji regionalnych w systemie jest nieprawidłowa, co uniemożliwia poprawną pracę programu. W celu naprawy tego problemu należy wybrać w ustawieniach regionalnych język inny niż język polski, a następnie przywrócić ustawienia dla języka polskiego (pamiętając o każdorazowym zatwierdzeniu wyboru przyciskiem OK lub Zastosuj)."
                ' Codes without an entry fall back to the COM exception's own message.
                Case Else
                    ExcOpis = excom.Message
            End Select
            ' The Sfera header line comes first; opis_par and ex.Message follow unless the
            ' seat-limit case suppressed them.
            strtmp = "Błąd Sfera GT: " + ExcOpis + vbNewLine
        End If


        ' Example: a non-COM exception with opis_par "Read failed" yields "Read failed", then a
        ' new line with "Opis błędu: " and the exception message, and no Sfera header.
        If ExcOpisPokazacTresc Then
            strtmp += opis_par
            If Not ex Is Nothing Then
                strtmp += vbNewLine + "Opis błędu: " & ex.Message
            End If
        End If

        blad_opis = strtmp

    End Function
    ''' <summary>
    ''' Returns a header line followed by one computer name per line. When the query fails, it
    ''' returns the header plus an error note instead.
    ''' </summary>
    Public Shared Function lic_sfera_sgt_wykorzystane(ByVal myconnection As SqlConnection, ByVal db As String) As String
        Dim strtmp As String = "Licencje sfery wykorzystane na komputerach: " + vbNewLine
        Dim dt01 As New DataTable
        ' The computer name is the trimmed hostname text between the first '@' and the first '#',
        ' and prgid is up to 10 characters after the first '%'. Only hostnames longer than 40
        ' characters whose trimmed end is %31 are counted, and GROUP BY lists each distinct
        ' hostname once.
        Dim sql As String = "SELECT SUBSTRING (LTRIM (RTRIM (hostname)), CHARINDEX ('@',LTRIM (RTRIM (hostname)))+1,CHARINDEX ('#',LTRIM (RTRIM (hostname)))-CHARINDEX ('@',LTRIM (RTRIM (hostname)))-1) as 'komputer', SUBSTRING (LTRIM (RTRIM (hostname)), CHARINDEX ('%',LTRIM (RTRIM (hostname)))+1,10) as prgid "
        ' db is embedded in a string literal, so str2sql doubles any quotes in it.
        sql += "FROM master.dbo.sysprocesses WHERE dbid=db_id('" + str2sql(db) + "') AND LEN (LTRIM (RTRIM (hostname)))>40 AND RIGHT (RTRIM (hostname),3)='%31' GROUP BY hostname"
        If sql_select(myconnection, True, dt01, sql, "Błąd sprawdzania licencji Sfery") Then
            For Each dr01 As DataRow In dt01.Rows
                strtmp += dr01("komputer") + vbNewLine
            Next
        Else
            strtmp += "Błąd pobierania danych o licencji"
        End If

        lic_sfera_sgt_wykorzystane = strtmp
    End Function

    ''' <summary>
    ''' Runs a SELECT into a fresh DataTable and hands it back through dt only after Fill succeeds,
    ''' so on failure the caller's table is left as it was. dotychczasowy_wynik is the caller's
    ''' running success flag: it is returned unchanged on success and forced to False on a Fill
    ''' error, so a chain of calls ends False if any step failed. An open failure returns False
    ''' directly.
    ''' </summary>
    Public Shared Function sql_select(ByVal myconnection As SqlConnection, ByVal dotychczasowy_wynik As Boolean, ByRef dt As DataTable, ByVal sql As String, Optional ByVal bladstr As String = "Błąd odczytu danych z bazy SQL.", Optional ByVal trans As SqlTransaction = Nothing) As Boolean
        Dim mycon01 As SqlConnection = myconnection
        Dim myreadcommand01 As SqlDataAdapter = Nothing
        Dim dt01 As New DataTable

        ' Opens the connection when needed and leaves it open afterwards. tbl_insident_max_id's
        ' stored procedure call runs on a connection opened here.
        If mycon01.State <> ConnectionState.Open Then
            Try
                mycon01.Open()
            Catch ex As Exception
                ' A Nothing bladstr suppresses the message box here. blad also ignores Nothing, so
                ' a Nothing bladstr keeps the whole method silent.
                If Not bladstr Is Nothing Then
                    Wspolne_RALSAZA.blad(bladstr, ex)
                End If
                Return False
            End Try
        End If

        myreadcommand01 = New SqlDataAdapter(sql, mycon01)
        ' The timeout is in seconds, so 1500 allows 25 minutes per query.
        myreadcommand01.SelectCommand.CommandTimeout = 1500
        ' While a local transaction is open on the connection, SqlClient requires each command to
        ' carry it, hence the optional trans.
        If Not trans Is Nothing Then
            myreadcommand01.SelectCommand.Transaction = trans
        End If

        Try
            myreadcommand01.Fill(dt01)
            dt = dt01
        Catch ex As Exception
            Wspolne_RALSAZA.blad(bladstr, ex)
            dotychczasowy_wynik = False
        End Try
        myreadcommand01.Dispose()
        Return dotychczasowy_wynik
    End Function

    ''' <summary>
    ''' Executes each script entry in order on one command, skipping entries that are blank after
    ''' trimming. The first failing entry throws out of the loop, so later entries never run while
    ''' earlier ones stay applied unless the caller rolls back trans. The failure is shown via blad
    ''' and the result becomes False; a Nothing entry throws on Trim and is reported the same way.
    ''' The return value follows the running-flag rule of sql_select.
    ''' </summary>
    Public Shared Function sql_exec(ByVal myconn As SqlConnection, ByVal dotychczasowy_wynik As Boolean, ByVal sql() As String, Optional ByVal blad_opis As String = "Błąd wykonania skryptu SQL.", Optional ByVal trans As SqlTransaction = Nothing) As Boolean
        Dim mycommand01 As New SqlCommand
        Try
            ' Unlike sql_select, a failure to open is caught by the same handler and reported.
            ' Inside this method blad_opis is the message parameter, which hides the shared
            ' function of that name.
            If myconn.State <> ConnectionState.Open Then myconn.Open()
            mycommand01.Connection = myconn
            mycommand01.CommandTimeout = 1500
            mycommand01.CommandType = CommandType.Text
            If Not trans Is Nothing Then
                mycommand01.Transaction = trans
            End If

            Dim i As Integer
            For i = 0 To sql.Length - 1
                If Not String.IsNullOrEmpty(sql(i).Trim) Then
                    mycommand01.CommandText = sql(i).Trim
                    mycommand01.ExecuteNonQuery()
                End If
            Next

        Catch ex As Exception
            Wspolne_RALSAZA.blad(blad_opis, ex)
            dotychczasowy_wynik = False
        End Try
        mycommand01.Dispose()
        Return dotychczasowy_wynik
    End Function

    ''' <summary>
    ''' Single-statement form of the method above, with the same flag, timeout and transaction
    ''' rules. A blank statement does nothing and returns the incoming flag; a Nothing statement
    ''' throws on Trim and returns False.
    ''' </summary>
    Public Shared Function sql_exec(ByVal myconn As SqlConnection, ByVal dotychczasowy_wynik As Boolean, ByVal sql As String, Optional ByVal blad_opis As String = "Błąd wykonania skryptu SQL.", Optional ByVal trans As SqlTransaction = Nothing) As Boolean
        Dim mycommand01 As New SqlCommand
        Try
            If myconn.State <> ConnectionState.Open Then myconn.Open()
            mycommand01.Connection = myconn
            mycommand01.CommandTimeout = 1500
            mycommand01.CommandType = CommandType.Text
            If Not trans Is Nothing Then
                mycommand01.Transaction = trans
            End If

            If Not String.IsNullOrEmpty(sql.Trim) Then
                mycommand01.CommandText = sql.Trim
                mycommand01.ExecuteNonQuery()
            End If

        Catch ex As Exception
            Wspolne_RALSAZA.blad(blad_opis, ex)
            dotychczasowy_wynik = False
        End Try
        mycommand01.Dispose()
        Return dotychczasowy_wynik
    End Function


    Public Shared Function tbl_insident_max_id(ByVal myconn As SqlConnection, ByVal tabela As String, ByVal ile As Integer, Optional ByVal trans As SqlTransaction = Nothing) As Integer
        Dim mycommand As New SqlCommand
        Dim dt01 As New DataTable
        ' The lookup also opens the connection if it was closed. If the lookup fails, its message
        ' is shown, the insert is skipped and the procedure call below still runs.
        If sql_select(myconn, True, dt01, "SELECT ido_nazwa FROM [dbo].[ins_ident] WHERE ido_nazwa='" + str2sql(tabela.Trim) + "'", "Bład sprawdzania istnienia wpisu w tabeli ID", trans) Then
            If dt01.Rows.Count = 0 Then
                Dim sql0 As String = "INSERT INTO [dbo].[ins_ident] (ido_wartosc, ido_nazwa, ido_minIdValue) VALUES (1, '" + str2sql(tabela.Trim) + "', 0)"
                ' A failed insert is reported by sql_exec, and control continues to the procedure
                ' call.
                sql_exec(myconn, True, sql0, "Bład dodawania wpisu w tabeli ID", trans)
            End If
        End If

        Try
            mycommand.Connection = myconn
            mycommand.CommandTimeout = 1000
            mycommand.Parameters.Add("@nazwa", SqlDbType.VarChar).Value = tabela.Trim
            mycommand.Parameters.Item("@nazwa").Direction = ParameterDirection.Input
            mycommand.Parameters.Add("@liczba", SqlDbType.Int).Value = ile
            mycommand.Parameters.Item("@liczba").Direction = ParameterDirection.Input
            mycommand.Parameters.Add("@wynik", SqlDbType.Int)
            mycommand.Parameters.Item("@wynik").Direction = ParameterDirection.Output
            mycommand.CommandType = CommandType.StoredProcedure
            mycommand.CommandText = "spIdentyfikator"
            If Not trans Is Nothing Then
                mycommand.Transaction = trans
            End If

            ' The value returned by ExecuteScalar is discarded; the result is read from the output
            ' parameter once the procedure has completed.
            mycommand.ExecuteScalar()
            ' CInt on a DBNull output throws, which lands in the Catch and yields -1.
            tbl_insident_max_id = CInt(mycommand.Parameters.Item("@wynik").Value)

        Catch ex As Exception
            blad("Błąd uzyskania ID dla tabeli: " + tabela, ex)
            tbl_insident_max_id = -1
        End Try
        mycommand.Dispose()

    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a T-SQL string literal; for example,
    ''' it's becomes it''s. A Nothing argument throws.
    ''' </summary>
    Public Shared Function str2sql(ByVal str As String) As String
        str2sql = str.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Output layouts for dt2str; each member's format is chosen in the Select Case there.
    ''' </summary>
    Public Enum Daty2StrEnum
        Dt2StrPolska = 0
        Dt2StrSQLAmerykanski = 1
        Dt2StrEPP = 2
        Dt2StrSQL = 3
        Dt2StrNimiecki = 4
    End Enum

    ''' <summary>
    ''' Formats a date passed as an Object, so callers can pass database fields directly. Returns an
    ''' empty string for DBNull, Nothing, non-DateTime values and dates not after 1900/01/01.
    ''' </summary>
    Public Shared Function dt2str(ByVal dt As Object, Optional ByVal sposob As Daty2StrEnum = Daty2StrEnum.Dt2StrPolska) As String
        Dim strtmp As String = ""
        If Not IsDBNull(dt) Then
            ' Example for a DateTime with month 3 and day 5: Dt2StrPolska gives yyyy/03/05, with
            ' '/' replaced by the current culture's date separator. Dt2StrEPP gives
            ' yyyy0305000000. Dt2StrSQL gives 'yyyy/03/05' with quotes and literal slashes.
            ' Dt2StrNimiecki gives 05.03.yy.
            If ((Not IsNothing(dt)) And dt > CDate("1900/01/01")) AndAlso dt.GetType.ToString = "System.DateTime" Then
                Dim dt1 As Date = CDate(dt)
                Select Case sposob
                    Case Daty2StrEnum.Dt2StrPolska
                        strtmp = dt1.ToString("yyyy/MM/dd")
                    Case Daty2StrEnum.Dt2StrSQLAmerykanski
                        strtmp = dt1.ToString("MM/dd/yyyy")
                    Case Daty2StrEnum.Dt2StrEPP
                        strtmp = dt1.ToString("yyyyMMdd") + "000000"
                    Case Daty2StrEnum.Dt2StrSQL
                        strtmp = "'" + dt1.Year.ToString("0000") + "/" + dt1.Month.ToString("00") + "/" + dt1.Day.ToString("00") + "'"
                    Case Daty2StrEnum.Dt2StrNimiecki
                        strtmp = dt1.ToString("dd.MM.yy")
                    ' A value outside the enum yields an empty string.
                    Case Else
                End Select
            End If
        End If
        Return strtmp
    End Function

    ''' <summary>
    ''' Returns True when any comma-separated entry of NIPstr matches the adr_NIP of the single
    ''' adr__Ewid row with adr_typAdresu 8, after both sides drop dashes and spaces. For example,
    ''' "12-34, 99" matches a stored "1234". No row, more than one row, a read error or input of one
    ''' character or less gives False.
    ''' </summary>
    Public Shared Function SprawdzNip(ByVal myconn As SqlConnection, ByVal NIPstr As String) As Boolean
        Dim ret As Boolean = False
        Dim strarray() As String
        Dim dt01 As New DataTable
        Dim i As Integer

        If NIPstr.Trim.Length > 1 Then
            strarray = NIPstr.Split(",")
            If sql_select(myconn, True, dt01, "SELECT adr_NIP FROM dbo.adr__Ewid WHERE adr_typAdresu=8", "Błąd odczytu danych NIPu") Then
                If dt01.Rows.Count = 1 Then
                    For i = 0 To strarray.Length - 1
                        If strarray(i).Trim.Replace("-", "").Replace(" ", "") = dt01.Rows.Item(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", "") Then
                            ret = True
                        End If
                    Next
                End If
            End If
        End If
        dt01.Dispose()
        Return ret
    End Function

    'Makra wewnętrzne - do wykonania w Sfera
    Public Shared Function PassDeCode(ByVal ps As String) As String
        Dim c As Char
        Dim x1, x2, x3, x2_, x3_ As Byte
        Dim j, i As Short
        Dim ln As Byte
        Dim r01 As Random = New Random

        ' Reverses PassCode. The code difference of the first two characters is the plain length.
        ' After that, each plain character comes from a pair as (first - 32) + (second - 32).
        ' Input shorter than 3 characters, or too short to hold that many pairs, yields an empty
        ' string, and padding pairs past the stated length are ignored.
        If ps.Length < 3 Then Return ""

        PassDeCode = ""
        ' CByte throws to the caller if the second header character's code is below the first's.
        ln = CByte(Asc(ps.Substring(1, 1)) - Asc(ps.Substring(0, 1)))

        i = 2
        If ps.Length < ln * 2 + 2 Then Return ""
        Do While PassDeCode.Length < ln
            x2 = Asc(ps.Substring(i, 1))
            x3 = Asc(ps.Substring(i + 1, 1))
            x3_ = x3 - 32
            ' Example: the pair with codes 57 and 72 gives (57 - 32) + (72 - 32) = 65, the letter
            ' A.
            x1 = (x2 - 32) + x3_
            PassDeCode &= Chr(x1)
            i = i + 2
        Loop
    End Function
    ''' <summary>
    ''' Encodes up to 250 characters as a 2-character length header plus two characters per input
    ''' character. Short input is padded with random letters to 20 characters, so equal inputs give
    ''' different output on each call.
    ''' </summary>
    Public Shared Function PassCode(ByVal ps As String) As String
        Dim c As Char
        Dim x1, x2, x3, x2_, x3_ As Byte
        Dim j, i As Short
        Dim ln As Byte
        Dim ps01 As String
        Dim r01 As Random = New Random

        If ps.Length > 250 Then
            ps01 = ps.Substring(0, 250)
        Else
            ps01 = ps
        End If
        ' The upper bound of Next is exclusive, so the header base is a code from 65 to 69. The
        ' second header character is the base plus the unpadded length, and PassDeCode reads the
        ' length back as their difference.
        ln = r01.Next(65, 70)
        PassCode = Chr(ln) + Chr(ln + ps01.Length)

        ' Padding is added after the header is built, so the decoder stops before it. The random
        ' letters run from A to Y because 90 is excluded.
        Do While ps01.Length < 20
            ps01 &= Chr(r01.Next(65, 90))
        Loop

        For i = 0 To ps01.Length - 1
            x1 = CByte(Asc(ps01.Substring(i, 1)))
            ' The random offset x3_ is drawn from a range that depends on the character's code,
            ' which keeps 32 + x1 - x3_ at 32 or above. The second character stores 32 + x3_.
            ' Example: A (65) with offset 40 gives codes 57 and 72, which PassDeCode turns back
            ' into 65.
            If x1 < 32 Then
                x3_ = 0
            End If
            If x1 >= 32 And x1 < 65 Then
                x3_ = r01.Next(0, 30)
            End If
            If x1 >= 65 And x1 < 90 Then
                x3_ = r01.Next(33, 57)
            End If
            If x1 >= 90 Then
                x3_ = r01.Next(65, 90)
            End If

            x2 = 32 + x1 - x3_
            x3 = 32 + x3_

            PassCode &= Chr(x2)
            PassCode &= Chr(x3)
        Next
    End Function
    ''' <summary>
    ''' Concatenates the hexadecimal code of each character with no separator. Hex adds no leading
    ''' zero, so a code below 16 gives a single digit, while Hex2Str reads fixed pairs.
    ''' </summary>
    Public Shared Function Str2Hex(ByVal str As String) As String
        Str2Hex = ""
        For i As Integer = 0 To str.Length - 1
            Str2Hex += Hex(Asc(str.Substring(i, 1)))
        Next
    End Function
    Public Shared Function Hex2Str(ByVal str As String) As String
        Dim har As Char
        Dim sery As Integer = 0
        Dim ch1 As String
        Dim ch As Byte
        Dim tmps As String = ""

        ' Returns an empty string unless every character is a hex digit, checked after
        ' upper-casing. It then turns each two-digit pair into one character. An odd final digit
        ' is never read, so a 5-digit input yields two characters; empty input yields an empty
        ' string.
        sery = 0
        For Each har In str.ToUpper
            If ((Asc(har) >= 48 And Asc(har) <= 57) Or (Asc(har) >= 65 And Asc(har) <= 70)) = False Then
                sery = -1
                Exit For
            End If
        Next

        If sery = 0 Then
            Try
                While sery < str.Length - 1
                    ch1 = str.Substring(sery, 2)
                    ch = Byte.Parse(ch1, System.Globalization.NumberStyles.HexNumber)
                    sery += 2
                    tmps = tmps + Chr(ch)
                End While
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return ""
        End If

        Return tmps
    End Function
    ''' <summary>
    ''' Validates the licence and loads its data into Form1's shared fields. It returns False, after
    ''' showing a message, when the file is unreadable, belongs to another program or carries too
    ''' low a permission version. Without a licence file it switches to demo mode and succeeds.
    ''' </summary>
    Public Shared Function ReadLicense(Optional ByVal pth As String = "") As Boolean
        Dim datp, datw As String
        Dim val1 As Integer
        Dim k1w As DateTime
        Dim tsr As String
        Dim val2, val3 As Integer
        Dim dem As String
        Dim rejestr() As String
        Dim rejestrok As Boolean
        Dim key, val6 As String
        Dim val4 As String
        Dim val5 As Integer
        Dim dem2 As Boolean
        Dim ps1 As String
        Dim str1 As String
        Dim ver1 As String
        Dim ver2 As Integer
        Dim plik As String

        ' The result starts as success; only the two checks at the end turn it to False.
        ReadLicense = True
        plik = ""
        rejestrok = False
        If pth.Trim = "" Then
            Try
                ' The default file is license.lic in the folder of the running executable, taken
                ' from the command line with quotes removed. A path over 250 characters, or any
                ' error, leaves plik empty. File.Exists treats an empty path as missing, so the
                ' program then runs in demo mode.
                plik = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(System.Environment.GetCommandLineArgs(0).Replace("""", ""))) + "\license.lic"
                If plik.Length > 250 Then plik = ""
            Catch ex As Exception
            End Try
        Else
            plik = pth.Trim
        End If

        If System.IO.File.Exists(plik) Then
            'czytanie danych z licencji
            rejestr = System.IO.File.ReadAllLines(plik, System.Text.Encoding.GetEncoding(1250))

            ' Lines are read as Windows-1250 text, and each is decoded in place with
            ' PassDeCodeLic. A line that fails its length check becomes empty, which the length
            ' checks below reject.
            For val1 = 0 To rejestr.Length - 1
                rejestr(val1) = PassDeCodeLic(rejestr(val1))
            Next


            If rejestr.Length >= 4 Then
                If rejestr(0).Length >= 8 Then
                    ' A first line starting with TRGTv2 in a file of exactly seven lines uses the
                    ' newer layout; every other file is read with the older layout below.
                    If Left(rejestr(0), 6) = "TRGTv2" And rejestr.Length = 7 Then
                        If rejestr(0).Length = 14 And rejestr(1).Length = 13 And rejestr(2).Length >= 2 And rejestr(3).Length >= 5 Then
                            key = rejestr(0).Substring(6, 4)
                            ver1 = rejestr(0).Substring(10, 4)
                            datp = rejestr(1).Substring(0, 8)
                            datw = rejestr(1).Substring(8, 5)
                            dem = rejestr(2).Substring(0, 1)
                            val4 = rejestr(2).Substring(1, 1)
                            val6 = rejestr(6).Substring(0, 4)
                            ' IsNumeric accepts more than plain digits, so the CUInt conversions
                            ' sit inside a Try. A failed conversion is swallowed and leaves
                            ' rejestrok False.
                            If IsNumeric(key) And IsNumeric(ver1) And IsNumeric(datw) And IsNumeric(dem) And IsNumeric(val4) And IsNumeric(datp) And IsNumeric(val6) Then
                                Try
                                    val1 = CUInt(key)
                                    ver2 = CUInt(ver1)
                                    val2 = CUInt(datw)
                                    val3 = CUInt(dem)
                                    val5 = CUInt(val4)
                                    ' The date is stored day-month-year. Swapping the first two
                                    ' pairs turns digits ddMMyyyy into text MM/dd/yyyy, which
                                    ' CType then parses.
                                    k1w = CType(datp.Substring(2, 2) + "/" + datp.Substring(0, 2) + "/" + datp.Substring(4, 4), Date)
                                    ' Form1 fields are filled, and rejestrok set, only when the
                                    ' key equals Form1.ProgramNumer. A licence for another program
                                    ' ends in the error message below.
                                    If val1 = Form1.ProgramNumer Then
                                        Form1.licnazwa = Left(rejestr(3).Trim, 100)
                                        Form1.oknip = Left(rejestr(2).Substring(2).Trim, 50)
                                        Form1.Login_Serwis = Left(rejestr(5).Substring(9).Trim.ToUpper, 20)
                                        rejestrok = True
                                        Form1.Licencja_Numer = val2
                                        ' Any non-zero digit means True, for both the demo flag
                                        ' and the service-insert flag.
                                        Form1.demo = CType(IIf(val3 = 0, False, True), Boolean)
                                        Form1.SerwisInsert = CType(IIf(val5 = 0, False, True), Boolean)
                                        Form1.demodata = k1w
                                        Form1.Haslo_Serwis = Left(rejestr(6).Substring(5).Trim.ToUpper, 50)
                                        Form1.Master_Haslo_Serwis = Left(rejestr(4).Trim, 50)
                                        datp = rejestr(5).Substring(0, 8)
                                        Form1.Data_Waznosci_Hasla = CType(datp.Substring(2, 2) + "/" + datp.Substring(0, 2) + "/" + datp.Substring(4, 4), Date)
                                        Form1.Liczba_Stanowisk = CUInt(val6)

                                    End If
                                Catch
                                End Try
                            End If
                        End If
                    Else
                        'stara metoda licencjnowania
                        If rejestr(0).Length = 8 And rejestr(1).Length = 13 And rejestr(2).Length > 2 And rejestr(3).Length = 50 Then
                            key = rejestr(0).Substring(0, 4)
                            ver1 = rejestr(0).Substring(4, 4)
                            datp = rejestr(1).Substring(0, 8)
                            datw = rejestr(1).Substring(8, 5)
                            dem = rejestr(2).Substring(0, 1)
                            val4 = rejestr(2).Substring(1, 1)
                            If IsNumeric(key) And IsNumeric(ver1) And IsNumeric(datw) And IsNumeric(dem) And IsNumeric(val4) And IsNumeric(datp) Then
                                Try
                                    val1 = CUInt(key)
                                    ver2 = CUInt(ver1)
                                    val2 = CUInt(datw)
                                    val3 = CUInt(dem)
                                    val5 = CUInt(val4)
                                    k1w = CType(datp.Substring(2, 2) + "/" + datp.Substring(0, 2) + "/" + datp.Substring(4, 4), Date)
                                    If val1 = Form1.ProgramNumer Then
                                        Form1.licnazwa = rejestr(3).Substring(0, 40).Trim
                                        Form1.oknip = rejestr(2).Substring(2).Trim
                                        Form1.Login_Serwis = rejestr(3).Substring(40, 10).Trim.ToUpper
                                        rejestrok = True
                                        Form1.Licencja_Numer = val2
                                        Form1.demo = CType(IIf(val3 = 0, False, True), Boolean)
                                        Form1.SerwisInsert = CType(IIf(val5 = 0, False, True), Boolean)
                                        Form1.demodata = k1w
                                    End If
                                Catch
                                End Try
                            End If
                        End If
                    End If

                End If
            End If
        Else
            ' Without a licence file the program runs in demo mode. ver2 is set to the current
            ' required version, so the version check passes.
            rejestrok = True
            Form1.demo = True
            ver2 = Form1.WersjaUprawenien
        End If

        If rejestrok Then
            ' Demo mode skips the version check; a full licence whose version is below
            ' Form1.WersjaUprawenien fails.
            If Not Form1.demo And ver2 < Form1.WersjaUprawenien Then
                blad("Wersja uprawnień zbyt niska aby uruchomić program. Należy wykupić upgrade programu.")
                ReadLicense = False
            End If
        Else
            blad("Błędny plik licencji lub nie od tego programu !")
            ReadLicense = False
        End If

        If ReadLicense Then
            ' On success the licence version replaces Form1.WersjaUprawenien.
            Form1.WersjaUprawenien = ver2
        End If

    End Function
    Public Shared Function PassDeCodeLic(ByVal ps As String) As String
        Dim c As Char
        Dim x1, x2, x3, x2_, x3_ As Byte
        Dim j, i As Short
        Dim ln As Byte
        Dim r01 As Random = New Random

        ' Licence-line form of PassDeCode with a 4-character header. The first character is a
        ' base, and the next three give the length as hundreds, units and tens in that order, each
        ' as its code minus the base's code. Example: base A followed by A, B, C gives 0 * 100 + 2
        ' * 10 + 1 = 21 characters.
        If ps.Length < 4 Then Return ""

        PassDeCodeLic = ""
        x2 = Asc(ps.Substring(0, 1))
        x1 = Asc(ps.Substring(1, 1)) - x2
        x3 = Asc(ps.Substring(3, 1)) - x2
        x2_ = Asc(ps.Substring(2, 1)) - x2
        ln = x1 * 100 + x3 * 10 + x2_

        i = 4
        ' Input too short to hold ln pairs after the header yields an empty string; each pair is
        ' decoded as in PassDeCode.
        If ps.Length < ln * 2 + 4 Then Return ""
        Do While PassDeCodeLic.Length < ln
            x2 = Asc(ps.Substring(i, 1))
            x3 = Asc(ps.Substring(i + 1, 1))
            x3_ = x3 - 32
            x1 = (x2 - 32) + x3_
            PassDeCodeLic &= Chr(x1)
            i = i + 2
        Loop
    End Function
    ''' <summary>
    ''' Copies the whole grid, with header text, to the clipboard as both Unicode and ANSI text. It
    ''' then restores the grid's selection mode, multi-select setting, current cell and any column
    ''' formats it changed. It returns False only on an ExternalException, the type raised by
    ''' clipboard failures; other exceptions reach the caller.
    ''' </summary>
    Public Shared Function kopiuj_grid_do_schowka(ByVal grid As DataGridView, Optional ByVal z_formatowaniem As Boolean = False) As Boolean
        Dim objectCopy As System.Windows.Forms.DataObject = Nothing
        Dim oldcell As System.Windows.Forms.DataGridViewCell
        Dim multiselect As Boolean
        Dim selectmode As System.Windows.Forms.DataGridViewSelectionMode
        Dim kol As System.Windows.Forms.DataGridViewColumn
        Dim i As Integer = 0
        Dim selrow As Boolean
        Dim j As Integer
        Dim tmps1 As String = ""
        Dim tmps2 As String = ""
        Dim nrkol(), formatkol() As String
        Dim ret As Boolean = True

        formatkol = Nothing
        nrkol = Nothing
        i = 0

        Try
            If Not grid.CurrentCell Is Nothing Then
                oldcell = grid.CurrentCell
            Else
                oldcell = Nothing
            End If

            multiselect = grid.MultiSelect
            selectmode = grid.SelectionMode
            ' Full-row mode is set before SelectAll so the selection fills SelectedRows, which the
            ' copy step tests.
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            ' Without z_formatowaniem, visible integer and Decimal columns are copied with format
            ' 0.00, and their own formats are kept in nrkol and formatkol to be put back later.
            ' For example, an integer 5 is copied as 5.00, using the current culture's decimal
            ' separator.
            If Not z_formatowaniem Then
                'Zapamietuje format komórek
                j = 0
                For Each kol In grid.Columns
                    If kol.Visible And (kol.ValueType.ToString.Contains("System.Int") Or kol.ValueType.ToString = "System.Decimal") Then
                        j = j + 1
                        Array.Resize(nrkol, j)
                        Array.Resize(formatkol, j)
                        nrkol(j - 1) = kol.Name
                        formatkol(j - 1) = kol.DefaultCellStyle.Format
                        kol.DefaultCellStyle.Format = "0.00"
                    End If
                Next
            End If

            grid.MultiSelect = True

            grid.SelectAll()

            If grid.SelectedRows.Count > 0 Then
                grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
                ' GetClipboardContent builds its data from the selected cells, so both GetData
                ' calls read the same selection in two text formats.
                tmps1 = grid.GetClipboardContent.GetData(DataFormats.UnicodeText)
                tmps2 = grid.GetClipboardContent.GetData(DataFormats.Text)
                objectCopy = New DataObject(DataFormats.UnicodeText, tmps1)
                objectCopy.SetData(DataFormats.Text, tmps2)
                Clipboard.SetDataObject(objectCopy)
            End If

            ' Formats are restored by column name, in the same order they were saved.
            If Not z_formatowaniem AndAlso nrkol IsNot Nothing Then
                For i = 0 To nrkol.Length - 1
                    grid.Columns(nrkol(i)).DefaultCellStyle.Format = formatkol(i)
                Next
            End If

            grid.ClearSelection()

            grid.MultiSelect = multiselect
            grid.SelectionMode = selectmode

            If Not oldcell Is Nothing Then
                grid.CurrentCell = oldcell
            End If

            ret = True

            grid.Focus()
            ' DoEvents lets pending window messages, such as the repaint after the selection
            ' changes, run before the method returns.
            Application.DoEvents()
        Catch ex1 As Runtime.InteropServices.ExternalException
            ret = False
        End Try

        kopiuj_grid_do_schowka = ret

    End Function
    ''' <summary>
    ''' Returns the InnerText of the first direct child whose name equals co, ignoring case;
    ''' grandchildren are not searched. It returns an empty string when xml is Nothing, no child
    ''' matches or any exception occurs, including a Nothing co.
    ''' </summary>
    Public Shared Function FindDataXml(ByVal xml As XmlNode, ByVal co As String) As String
        FindDataXml = ""
        Dim xx As XmlNode
        Try
            If Not xml Is Nothing Then
                If xml.ChildNodes.Count >= 1 Then
                    Dim i As Integer
                    For i = 0 To xml.ChildNodes.Count - 1
                        xx = xml.ChildNodes(i)
                        If xx.Name.ToUpper = co.ToUpper Then
                            FindDataXml = xx.InnerText
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Does the same search as FindDataXml but returns the child node itself, or Nothing when none
    ''' matches, so calls can be chained to walk nested elements.
    ''' </summary>
    Public Shared Function FindDataSubXml(ByVal xml As XmlNode, ByVal co As String) As XmlNode
        Dim i As Integer
        FindDataSubXml = Nothing
        Try
            If Not xml Is Nothing Then
                If xml.ChildNodes.Count >= 1 Then

                    For i = 0 To xml.ChildNodes.Count - 1
                        If xml.ChildNodes(i).Name.ToUpper = co.ToUpper Then
                            FindDataSubXml = xml.ChildNodes(i)
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns the trimmed text after the first case-insensitive occurrence of OptStr, up to the
    ''' next semicolon or the end of the string. For example, ConStr "Server=a;Database=b" with
    ''' OptStr "database=" gives "b". No match gives an empty string.
    ''' </summary>
    Public Shared Function InitStringValue(ByVal ConStr As String, ByVal OptStr As String) As String
        Dim poz As Integer
        InitStringValue = ""

        poz = ConStr.IndexOf(OptStr, System.StringComparison.OrdinalIgnoreCase)

        If poz >= 0 And ConStr.Length >= poz + OptStr.Length Then
            Dim serv As String = ConStr.Substring(poz + OptStr.Length)
            poz = serv.IndexOf(";")
            If poz >= 0 Then
                InitStringValue = Microsoft.VisualBasic.Left(serv, poz)
            Else
                InitStringValue = serv
            End If
        End If
        InitStringValue = InitStringValue.Trim
    End Function
    ''' <summary>
    ''' Shows tekst in tooltp below obj. The x position is the control's horizontal centre, and y is
    ''' its top plus one and a half heights, which is half a height under its bottom edge. Both are
    ''' in the parent's coordinates, matching obj.Location. With PodzielSlowa, each non-blank word
    ''' goes on its own line, with carriage returns and line feeds counted as spaces.
    ''' </summary>
    Public Shared Sub TipShowUni(ByVal obj As Control, ByVal tooltp As ToolTip, ByVal tekst As String, Optional ByVal PodzielSlowa As Boolean = False)
        Dim nd As String = tekst
        Dim tab() As String
        Dim s, s2 As String
        Dim i As Integer
        If PodzielSlowa Then
            nd = tekst.Replace(vbCr, " ").Replace(vbLf, " ")
            tab = nd.Split(" ")
            nd = ""
            For Each s In tab
                If Not String.IsNullOrEmpty(s.Trim) Then
                    nd = nd & s + vbNewLine
                End If
            Next
        End If
        ' The first call shows the tip for 1 ms, and the second shows it again at the same spot
        ' for 5000 ms.
        tooltp.Show(nd, obj.Parent, CInt(obj.Location.X + obj.Size.Width / 2), CInt(obj.Location.Y + 1.5 * obj.Size.Height), 1)
        tooltp.Show(nd, obj.Parent, CInt(obj.Location.X + obj.Size.Width / 2), CInt(obj.Location.Y + 1.5 * obj.Size.Height), 5000)
    End Sub

    ''' <summary>
    ''' Returns True only when the last character is a period, comma, semicolon or hyphen, the same
    ''' set StrSplitWhiteCharacters breaks after. Empty input gives False, and whitespace does not
    ''' count.
    ''' </summary>
    Public Shared Function StrIsLastCharWhite(ByVal strText As String) As Boolean
        Dim i As Integer = 0
        StrIsLastCharWhite = False
        Dim c As Char
        If strText.Length >= 1 Then
            c = Microsoft.VisualBasic.Right(strText, 1)
            If (c = "." Or c = "," Or c = ";" Or c = "-") Then
                StrIsLastCharWhite = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Splits on whitespace, then breaks each word after every period, comma, semicolon or hyphen,
    ''' keeping the mark on the left piece. The rest of each word is always added, so a word ending
    ''' in a mark adds an empty piece: "a,b c." gives "a,", "b", "c." and "".
    ''' </summary>
    Public Shared Function StrSplitWhiteCharacters(ByVal strTmp As String) As String()
        Dim alist As New Generic.List(Of String)
        Dim a0() As String
        Dim s2 As String
        Dim s3 As String
        Dim i, j As Integer
        Dim c As Char
        ' An empty separator array makes Split break on any whitespace character; runs of spaces
        ' give empty entries, which the length check below skips.
        a0 = strTmp.Split(New Char() {})
        alist.Clear()
        For i = 0 To a0.Length - 1
            s2 = a0(i).Trim
            If s2.Length > 0 Then
                j = 0
                s3 = ""
                While j <= s2.Length - 1
                    c = s2.Chars(j)
                    s3 += c
                    If (c = "." Or c = "," Or c = ";" Or c = "-") Then
                        alist.Add(s3)
                        s3 = ""
                    End If
                    j += 1
                End While
                alist.Add(s3)
            End If
        Next
        ' Input with no words returns one empty string rather than an empty array.
        If alist.Count = 0 Then alist.Add("")
        StrSplitWhiteCharacters = alist.ToArray
    End Function

    ''' <summary>
    ''' One period produced by PodajOkresy: Id is its position in the result, DataOd and DataDo are
    ''' its inclusive bounds and Nazwa is its label.
    ''' </summary>
    Structure OkresyStructure
        Dim Id As Integer
        Dim DataOd As DateTime
        Dim DataDo As DateTime
        Dim Nazwa As String
    End Structure

    ''' <summary>
    ''' Period lengths for PodajOkresy. Weeks end on Sunday; the other lengths end at the end of the
    ''' calendar month, quarter, half-year or year.
    ''' </summary>
    Enum OkresyEnum
        Dzien
        Tydzien
        Miesiac
        Kwartal
        PolRocze
        Rok
    End Enum

    ''' <summary>
    ''' Cuts the range from DataOd to DataDo into consecutive periods of the chosen length. Each
    ''' period ends at its natural end, except that the first starts at DataOd and the last is
    ''' clipped to DataDo. Returns Nothing when DataDo is before DataOd; equal dates give one
    ''' period.
    ''' </summary>
    Shared Function PodajOkresy(ByVal DataOd As DateTime, ByVal DataDo As DateTime, ByVal Przedzial As OkresyEnum) As OkresyStructure()
        Dim Od, Odtym As DateTime
        Dim Lp As Integer
        Dim TablicaOkresow(), Zwroc(), NowaData As OkresyStructure
        Dim d, m, y As Integer

        ReDim TablicaOkresow(-1)

        If DataDo < DataOd Then
            Return Nothing
        End If
        Od = DataOd
        ' Starting Odtym one day before DataOd makes the loop run at least once.
        Odtym = DataOd.AddDays(-1)
        Lp = 0

        While Odtym < DataDo

            Select Case Przedzial
                Case OkresyEnum.Dzien
                    Odtym = Od
                    NowaData.Nazwa = dt2str(Odtym, Daty2StrEnum.Dt2StrPolska)
                Case OkresyEnum.Tydzien
                    If Od.DayOfWeek = DayOfWeek.Sunday Then
                        Odtym = Od
                    Else
                        ' DayOfWeek counts Sunday as 0, so 7 minus it moves to the coming Sunday;
                        ' a Wednesday (3) gets 4 days added.
                        Odtym = Od.AddDays(7 - Od.DayOfWeek)
                    End If
                    NowaData.Nazwa = dt2str(Od, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(Odtym, Daty2StrEnum.Dt2StrPolska)
                Case OkresyEnum.Miesiac
                    Odtym = New DateTime(Od.Year, Od.Month, DateTime.DaysInMonth(Od.Year, Od.Month))
                    NowaData.Nazwa = Od.Year.ToString & "." & Od.Month.ToString("00")
                Case OkresyEnum.Kwartal
                    If Od.Month >= 1 And Od.Month <= 3 Then
                        Odtym = New DateTime(Od.Year, 3, 31)
                        NowaData.Nazwa = "I kw. " & Od.Year.ToString("0000")
                    End If
                    If Od.Month >= 4 And Od.Month <= 6 Then
                        Odtym = New DateTime(Od.Year, 6, 30)
                        NowaData.Nazwa = "II kw. " & Od.Year.ToString("0000")
                    End If
                    If Od.Month >= 7 And Od.Month <= 9 Then
                        Odtym = New DateTime(Od.Year, 9, 30)
                        NowaData.Nazwa = "III kw. " & Od.Year.ToString("0000")
                    End If
                    If Od.Month >= 10 And Od.Month <= 12 Then
                        Odtym = New DateTime(Od.Year, 12, 31)
                        NowaData.Nazwa = "IV kw. " & Od.Year.ToString("0000")
                    End If
                Case OkresyEnum.PolRocze
                    If Od.Month <= 6 Then
                        Odtym = New DateTime(Od.Year, 6, 30)
                        NowaData.Nazwa = "I pol." & Od.Year.ToString
                    Else
                        Odtym = New DateTime(Od.Year, 12, 31)
                        NowaData.Nazwa = "II pol." & Od.Year.ToString
                    End If
                Case OkresyEnum.Rok
                    Odtym = New DateTime(Od.Year, 12, 31)
                    NowaData.Nazwa = "Rok " & Od.Year.ToString
            End Select

            ' Clipping keeps the last period inside the range, and once Odtym reaches DataDo the
            ' loop ends.
            If Odtym > DataDo Then Odtym = DataDo

            ReDim Preserve TablicaOkresow(Lp)
            TablicaOkresow(Lp).Id = Lp
            TablicaOkresow(Lp).DataOd = Od
            TablicaOkresow(Lp).DataDo = Odtym
            TablicaOkresow(Lp).Nazwa = NowaData.Nazwa
            Lp += 1
            ' Each period starts the day after the previous one ends, so the periods leave no gaps
            ' and do not overlap.
            Od = Odtym.AddDays(1)

        End While

        Return TablicaOkresow

    End Function

End Class
