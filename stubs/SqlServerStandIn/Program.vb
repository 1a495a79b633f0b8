' ZASTĘPNIK (stand-in) serwera Microsoft SQL Server, nie sam serwer. Mówi tyle protokołu TDS 7.4
' (MS-TDS), ile potrzebuje program UsunKopiiInsertGT: PRELOGIN bez szyfrowania, LOGIN7 z
' autentykacją SQL dla jednego loginu, wsadowe SQL i RPC sp_executesql. Bazy to pliki w katalogu
' danych (patrz Bazy.vb). Autentykacja Windows nie jest odtworzona.
' Użycie: mono SqlServerStandIn.exe KATALOG_DANYCH LOGIN HASŁO [PORT]   (domyślnie port 1433)
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program

    Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.WriteLine("Użycie: SqlServerStandIn.exe KATALOG_DANYCH LOGIN HASŁO [PORT]")
            Environment.Exit(2)
        End If
        Dim serwer As New Bazy(args(0), args(1), args(2))
        Dim port As Integer = If(args.Length > 3, CInt(args(3)), 1433)
        ' Only the loopback address is listened on, so the stub can't be reached from another
        ' machine, while SQL Server can listen on every interface.
        Dim nasluch As New TcpListener(IPAddress.Loopback, port)
        nasluch.Start()
        Console.WriteLine("SqlServerStandIn: 127.0.0.1:" & port & ", dane: " & args(0))
        Do
            Dim klient As TcpClient = nasluch.AcceptTcpClient()
            Dim watek As New Thread(Sub() Obsluz(klient, serwer))
            watek.IsBackground = True
            watek.Start()
        Loop
    End Sub

    ' Jedno połączenie: komunikat klienta, odpowiedź, aż klient się rozłączy.
    Sub Obsluz(ByVal klient As TcpClient, ByVal serwer As Bazy)
        Dim strumien As NetworkStream = klient.GetStream()
        Dim baza As String = "master"
        Dim rozmiar As Integer = 4096
        Try
            Do
                Dim typ As Byte
                Dim dane As Byte() = Czytaj(strumien, typ)
                If dane Is Nothing Then Exit Do
                Dim odp As New Tokeny
                Dim zamknij As Boolean = False
                Select Case typ
                    Case &H12 ' PRELOGIN: wersja 11.0, szyfrowanie NOT_SUP, instancja OK, MARS wyłączony
                        ' This answer is fixed and the client's own PRELOGIN options are never
                        ' read, so a client that requires encryption can't go on, while SQL Server
                        ' can negotiate it.
                        odp.Bajty(0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                  11, 0, 11, &HB8, 0, 0, 2, 0, 0)
                    Case &H10 ' LOGIN7
                        rozmiar = BitConverter.ToInt32(dane, 8)
                        zamknij = Not Zaloguj(dane, serwer, odp, baza, rozmiar)
                    Case &H1 ' SQL batch: ALL_HEADERS, potem tekst UCS-2
                        Dim poczatek As Integer = BitConverter.ToInt32(dane, 0)
                        serwer.Wykonaj(Encoding.Unicode.GetString(dane, poczatek, dane.Length - poczatek), Nothing, baza, odp, &HFD)
                    Case &H3 ' RPC
                        Rpc(dane, serwer, odp, baza)
                    Case Else ' np. ATTENTION
                        odp.Done(&HFD, &H20, 0, 0)
                End Select
                Wyslij(strumien, odp.ToArray(), rozmiar)
                If zamknij Then Exit Do
            Loop
        Catch ex As IOException
        Finally
            klient.Close()
        End Try
    End Sub

    ' Komunikat TDS: pakiety z 8-bajtowym nagłówkiem aż do bitu EOM; bit resetu połączenia pomijany.
    Function Czytaj(ByVal strumien As Stream, ByRef typ As Byte) As Byte()
        Dim wynik As New MemoryStream
        Dim naglowek(7) As Byte
        Do
            If Not CzytajDokladnie(strumien, naglowek, 8) Then Return Nothing
            typ = naglowek(0)
            Dim dlugosc As Integer = naglowek(2) * 256 + naglowek(3) - 8
            Dim tresc(dlugosc - 1) As Byte
            If Not CzytajDokladnie(strumien, tresc, dlugosc) Then Return Nothing
            wynik.Write(tresc, 0, dlugosc)
            If (naglowek(1) And 1) = 1 Then Return wynik.ToArray()
        Loop
    End Function

    Function CzytajDokladnie(ByVal strumien As Stream, ByVal bufor As Byte(), ByVal ile As Integer) As Boolean
        Dim jest As Integer = 0
        While jest < ile
            Dim n As Integer = strumien.Read(bufor, jest, ile - jest)
            If n <= 0 Then Return False
            jest += n
        End While
        Return True
    End Function

    ' Odpowiedź w pakietach typu 4 (tabular result) nie większych niż uzgodniony rozmiar.
    Sub Wyslij(ByVal strumien As Stream, ByVal dane As Byte(), ByVal rozmiar As Integer)
        Dim pozycja As Integer = 0
        Dim numer As Byte = 1
        Do
            Dim ile As Integer = Math.Min(rozmiar - 8, dane.Length - pozycja)
            Dim koniec As Boolean = pozycja + ile = dane.Length
            Dim dlugosc As Integer = ile + 8
            ' Every packet header carries SPID 51 for every connection, whereas SQL Server puts
            ' each session's own SPID there.
            strumien.Write(New Byte() {4, If(koniec, CByte(1), CByte(0)), CByte(dlugosc >> 8), CByte(dlugosc And &HFF), 0, 51, numer, 0}, 0, 8)
            strumien.Write(dane, pozycja, ile)
            pozycja += ile
            numer = CByte((numer + 1) And &HFF)
            If koniec Then Exit Do
        Loop
        strumien.Flush()
    End Sub

    ' LOGIN7: pola zmiennej długości jako (przesunięcie, liczba znaków) od początku komunikatu.
    Function Pole(ByVal dane As Byte(), ByVal miejsce As Integer) As String
        Return Encoding.Unicode.GetString(dane, BitConverter.ToUInt16(dane, miejsce), BitConverter.ToUInt16(dane, miejsce + 2) * 2)
    End Function

    Function Zaloguj(ByVal dane As Byte(), ByVal serwer As Bazy, ByVal odp As Tokeny, ByRef baza As String, ByVal rozmiar As Integer) As Boolean
        Dim uzytkownik As String = Pole(dane, 40)
        ' Hasło: każdy bajt XOR 0xA5, potem zamiana półbajtów.
        Dim haslo(BitConverter.ToUInt16(dane, 46) * 2 - 1) As Byte
        For i As Integer = 0 To haslo.Length - 1
            Dim b As Integer = dane(BitConverter.ToUInt16(dane, 44) + i) Xor &HA5
            haslo(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim zadana As String = Pole(dane, 68)
        If uzytkownik <> serwer.Login OrElse Encoding.Unicode.GetString(haslo) <> serwer.Haslo Then
            odp.Blad(18456, 1, 14, "Login failed for user '" & uzytkownik & "'.")
            odp.Done(&HFD, 2, 0, 0)
            Return False
        End If
        baza = If(zadana = "", "master", serwer.Znajdz(zadana))
        If baza Is Nothing Then
            odp.Blad(4060, 1, 11, "Cannot open database """ & zadana & """ requested by the login. The login failed.")
            odp.Done(&HFD, 2, 0, 0)
            Return False
        End If
        odp.Zmiana(1, baza, "master")
        ' The collation is the same whatever database was opened, where SQL Server reports the
        ' database's own.
        odp.Bajty(&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0) ' collation Latin1_General_CI_AS
        odp.Zmiana(4, rozmiar.ToString(), rozmiar.ToString())
        Dim ack As New Tokeny
        ack.Bajty(1, &H74, 0, 0, 4)
        ' The acknowledgement always names TDS 7.4 and one fixed server version, whatever TDS
        ' version the client sent, unlike SQL Server, which answers with the version both sides
        ' support.
        ack.BVarChar("Microsoft SQL Server")
        ack.Bajty(11, 0, 11, &HB8)
        odp.Token(&HAD, ack)
        odp.Done(&HFD, 0, 0, 0)
        Return True
    End Function

    ' RPC: tylko sp_executesql (ProcID 10): @stmt, @params, potem wartości parametrów.
    Sub Rpc(ByVal dane As Byte(), ByVal serwer As Bazy, ByVal odp As Tokeny, ByVal baza As String)
        Dim r As New BinaryReader(New MemoryStream(dane))
        r.ReadBytes(r.ReadInt32() - 4)
        Dim nazwa As Integer = r.ReadUInt16()
        Dim procedura As String = If(nazwa = &HFFFF, r.ReadUInt16().ToString(), Encoding.Unicode.GetString(r.ReadBytes(nazwa * 2)))
        r.ReadUInt16()
        Dim wartosci As New List(Of String)
        Dim parametry As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        While r.BaseStream.Position < dane.Length
            Dim nazwaParametru As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            Dim typ As Byte = r.ReadByte()
            ' Only NVARCHAR (0xE7) and NCHAR (0xEF) values are accepted; SQL Server takes
            ' parameters of any type.
            If typ <> &HE7 AndAlso typ <> &HEF Then
                odp.Blad(8016, 1, 16, "The stand-in takes only nvarchar parameters.")
                odp.Done(&HFE, 2, 0, 0)
                Return
            End If
            Dim maks As Integer = r.ReadUInt16()
            r.ReadBytes(5)
            Dim bajty As New MemoryStream
            If maks = &HFFFF Then ' PLP: długość całkowita, potem kawałki zakończone zerem
                If r.ReadUInt64() <> &HFFFFFFFFFFFFFFFFUL Then
                    Dim kawalek As Integer = r.ReadInt32()
                    While kawalek > 0
                        bajty.Write(r.ReadBytes(kawalek), 0, kawalek)
                        kawalek = r.ReadInt32()
                    End While
                End If
            Else
                Dim dlugosc As Integer = r.ReadUInt16()
                If dlugosc <> &HFFFF Then bajty.Write(r.ReadBytes(dlugosc), 0, dlugosc)
            End If
            Dim tekst As String = Encoding.Unicode.GetString(bajty.ToArray())
            wartosci.Add(tekst)
            If nazwaParametru <> "" Then parametry(nazwaParametru) = tekst
        End While
        ' The second value, the @params declaration list, is never read, so passed parameters
        ' aren't checked against it as SQL Server's sp_executesql does.
        If (procedura <> "10" AndAlso procedura.ToLower() <> "sp_executesql") OrElse wartosci.Count = 0 Then
            odp.Blad(2812, 62, 16, "Could not find stored procedure '" & procedura & "'.")
            odp.Done(&HFE, 2, 0, 0)
            Return
        End If
        serwer.Wykonaj(wartosci(0), parametry, baza, odp, &HFE)
    End Sub

End Module

' Bufor tokenów odpowiedzi TDS (little-endian).
Public Class Tokeny
    Dim bufor As New MemoryStream
    Dim w As New BinaryWriter(bufor)

    Public Sub Bajty(ByVal ParamArray b() As Integer)
        For Each x As Integer In b
            w.Write(CByte(x))
        Next
    End Sub

    Public Sub Krotki(ByVal x As Integer)
        w.Write(CUShort(x))
    End Sub

    Public Sub Liczba(ByVal x As Integer)
        w.Write(x)
    End Sub

    Public Sub BVarChar(ByVal s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarChar(ByVal s As String)
        Krotki(s.Length)
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Token o zmiennej długości: typ, USHORT długość, treść.
    Public Sub Token(ByVal typ As Byte, ByVal tresc As Tokeny)
        Dim t As Byte() = tresc.ToArray()
        w.Write(typ)
        Krotki(t.Length)
        w.Write(t)
    End Sub

    Public Sub Zmiana(ByVal typ As Byte, ByVal nowa As String, ByVal stara As String)
        Dim t As New Tokeny
        t.Bajty(typ)
        t.BVarChar(nowa)
        t.BVarChar(stara)
        Token(&HE3, t)
    End Sub

    Public Sub Blad(ByVal numer As Integer, ByVal stan As Byte, ByVal klasa As Byte, ByVal opis As String)
        Dim t As New Tokeny
        t.Liczba(numer)
        t.Bajty(stan, klasa)
        t.UsVarChar(opis)
        t.BVarChar("SqlServerStandIn")
        t.BVarChar("")
        t.Liczba(1)
        Token(&HAA, t)
    End Sub

    ' DONE (0xFD) albo DONEPROC (0xFE): status, polecenie, liczba wierszy (8 bajtów).
    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal polecenie As Integer, ByVal wiersze As Long)
        w.Write(token)
        Krotki(status)
        Krotki(polecenie)
        w.Write(wiersze)
    End Sub

    ' COLMETADATA i ROW: typ "s" nvarchar(4000), "i" int, "b" bit; wszystkie dopuszczają NULL.
    Public Sub Wynik(ByVal tabela As Tabela)
        w.Write(CByte(&H81))
        Krotki(tabela.Nazwy.Count)
        For i As Integer = 0 To tabela.Nazwy.Count - 1
            Liczba(0)
            Krotki(1)
            Select Case tabela.Typy(i)
                Case "i" : Bajty(&H26, 4)
                Case "b" : Bajty(&H68, 1)
                Case Else : Bajty(&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34)
            End Select
            BVarChar(tabela.Nazwy(i))
        Next
        For Each wiersz As Object() In tabela.Wiersze
            w.Write(CByte(&HD1))
            For i As Integer = 0 To wiersz.Length - 1
                Dim v As Object = wiersz(i)
                If IsDBNull(v) Then
                    If tabela.Typy(i) = "s" Then Krotki(&HFFFF) Else Bajty(0)
                ElseIf tabela.Typy(i) = "i" Then
                    Bajty(4) : Liczba(CInt(v))
                ElseIf tabela.Typy(i) = "b" Then
                    Bajty(1, If(CBool(v), 1, 0))
                Else
                    Krotki(CStr(v).Length * 2)
                    w.Write(Encoding.Unicode.GetBytes(CStr(v)))
                End If
            Next
        Next
    End Sub

    Public Function ToArray() As Byte()
        w.Flush()
        Return bufor.ToArray()
    End Function
End Class
