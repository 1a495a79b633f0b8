' Helpers that drive Form1 the way a user does: find a control by name, click it, answer dialogs.
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Pomocnik

    ' Opens the main window, with archiw.xml looked up under the given ProgramFiles folder.
    Function Otworz(Optional ByVal programFiles As String = Nothing) As Form1
        Environment.SetEnvironmentVariable("ProgramFiles", If(programFiles, NowyKatalog()))
        Dim f As New Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Function K(Of T As Control)(ByVal f As Form, ByVal nazwa As String) As T
        Return CType(f.Controls.Find(nazwa, True)(0), T)
    End Function

    Function NowyKatalog() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "usunkopii-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' Runs a user action; every dialog that it opens is read (caption, message, labels) and
    ' answered with the button of the given result (a message box, whose buttons Mono draws late, by that result).
    Function ZOknami(ByVal akcja As Action, Optional ByVal odpowiedz As DialogResult = DialogResult.OK) As List(Of String)
        Dim teksty As New List(Of String)
        Dim obsluzone As New HashSet(Of Form)
        Dim zegar As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler zegar.Tick, Sub()
                                   For Each okno As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not okno.Modal OrElse Not okno.Visible OrElse obsluzone.Contains(okno) Then Continue For
                                       obsluzone.Add(okno)
                                       Dim pole As FieldInfo = okno.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       teksty.Add(okno.Text & vbLf & If(pole Is Nothing, "", CStr(pole.GetValue(okno))) & vbLf &
                                                  String.Join(vbLf, okno.Controls.OfType(Of Label)().Select(Function(l) l.Text)))
                                       Dim przycisk As Button = okno.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = odpowiedz)
                                       If przycisk Is Nothing Then okno.DialogResult = odpowiedz Else przycisk.PerformClick()
                                   Next
                               End Sub
        zegar.Start()
        Try
            akcja()
        Finally
            zegar.Stop()
            zegar.Dispose()
        End Try
        Return teksty
    End Function

    ' The text of the balloon tip that Form1 shows, or "" when none is shown.
    Function Podpowiedz(ByVal f As Form1) As String
        Dim tip As Object = f.GetType().GetProperty("ToolTip1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        Dim okno As Control = CType(GetType(ToolTip).GetField("tooltip_window", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tip), Control)
        Return If(okno.Visible, okno.Text, "")
    End Function

    ' Starts the SQL Server stand-in on a free loopback port over a data folder; returns "127.0.0.1,PORT".
    Function Serwer(ByVal dane As String, ByVal login As String, ByVal haslo As String) As String
        Dim wolny As New TcpListener(IPAddress.Loopback, 0)
        wolny.Start()
        Dim port As Integer = CType(wolny.LocalEndpoint, IPEndPoint).Port
        wolny.Stop()
        Dim watek As New Thread(Sub() SqlServerStandIn.Program.Main({dane, login, haslo, port.ToString()}))
        watek.IsBackground = True
        watek.Start()
        For proba As Integer = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
        Return "127.0.0.1," & port
    End Function

    ' A database file for the stand-in: the suite's properties (when nazwa is given) and one firm.
    Sub Baza(ByVal dane As String, ByVal plik As String, ByVal nazwa As String, ByVal wersja As String, Optional ByVal firma As String = "ABC Sp. z o.o.")
        File.WriteAllText(Path.Combine(dane, plik), If(nazwa Is Nothing, "wer=" & wersja & vbLf,
            "inspdm=true" & vbLf & "nazwa=" & nazwa & vbLf & "wer=" & wersja & vbLf &
            "[adr__Ewid]" & vbLf & "adr_id=1" & vbLf & "adr_TypAdresu=1" & vbLf & "adr_NazwaPelna=adres korespondencyjny" & vbLf &
            "[adr__Ewid]" & vbLf & "adr_id=1" & vbLf & "adr_TypAdresu=8" & vbLf & "adr_Nazwa=ABC" & vbLf & "adr_NazwaPelna=" & firma & vbLf &
            "adr_Adres=ul. Polna 1" & vbLf & "adr_Kod=00-001" & vbLf & "adr_Miejscowosc=Warszawa" & vbLf & "adr_NIP=5250000000" & vbLf &
            "[pd__podmiot]" & vbLf & "pd_licEmail=biuro@abc.example" & vbLf & "pd_NIPUE=" & vbLf & "pd_TypKsiegowosci=1" & vbLf))
    End Sub

    ' Fills the login fields and presses "Zaloguj do serwera"; returns the dialogs it showed.
    Function Zaloguj(ByVal f As Form1, ByVal serwer As String, ByVal login As String, ByVal haslo As String) As List(Of String)
        K(Of TextBox)(f, "sqlsrv").Text = serwer
        K(Of TextBox)(f, "sqllogin").Text = login
        K(Of TextBox)(f, "sqlpasswd").Text = haslo
        Return ZOknami(Sub() K(Of Button)(f, "Button_zaloguj").PerformClick())
    End Function

    ' The listed rows as "Nazwa bazy|Nazwa podmiotu|Wersja bazy|ticked".
    Function Wiersze(ByVal f As Form1) As List(Of String)
        Return K(Of DataGridView)(f, "grid_sql").Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|",
            {"nazwa_podmiotu", "adr_NazwaPelna", "pd_Wersja", "Zaznacz"}.Select(Function(c) CStr(r.Cells(c).Value)))).ToList()
    End Function

End Module
