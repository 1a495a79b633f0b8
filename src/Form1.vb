' Lists the databases on a SQL Server instance that carry the extended property inspdm set to
' true, and lets the user tick some of them and then drop or detach them. Form1_Load pre-fills the
' server and credentials from an archiw.xml settings file through set_param_xml. Button_login
' checks the fields and calls podmiot_list, which builds the podmioty table one database at a
' time, and then ustaw_grida binds and formats the grid. bt_Zaznacz ticks rows by two regular
' expressions. Button_generuj runs DROP DATABASE or sp_detach_db for each ticked row and then
' calls Button_login again to reload the list. The rb_odlacz and rb_usun radio buttons choose
' between detaching and dropping, and they relabel the grid column and the action button.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>
''' All the handlers share the podmioty table, which holds one row per listed database. podmiot_list
''' replaces the whole table object, and the grid, the selection code and the drop/detach code all
''' read from it.
''' </summary>
Public Class Form1

    ' Nazwa projektu w rejestrze
    Public Const reg_proj As String = "Zestawienie Sprzedaży dla Subiekta GT"
    ' Lista podmiotów
    Dim podmioty As New DataTable

    Public Shared reg_proj_Wersja As String = "1.0d 26.07.2011"
    Public Shared oknip As String = ""
    Public Shared licnazwa As String = "Wszystkie firmy"
    Public Shared demo As Boolean = False
    Public Shared Licencja_Numer As Integer = 0
    Public Shared WersjaUprawenien As Integer = 100
    Public Shared demodata As Date
    Public Shared Data_Waznosci_Hasla As Date
    Public Shared Liczba_Stanowisk As Integer
    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String
    Public Shared Master_Haslo_Serwis As String
    Public Shared ProgramNumer As Byte = 14

    ' Podpowiedź
    Sub tipshow(ByVal obj As Control, ByVal tekst As String)
        ' The tip is placed horizontally centred on the control and half a control height below
        ' it. For a control at X=100, Y=20 that is 80 wide and 24 high, the tip appears at 140,
        ' 56. The coordinates are taken relative to the form, so this placement is only right for
        ' controls placed directly on the form. The 1 ms call is replaced at once by the second
        ' call, which keeps the tip up for 5 seconds.
        ToolTip1.Show(tekst, Me, obj.Location.X + (obj.Size.Width / 2), obj.Location.Y + 1.5 * obj.Size.Height, 1)
        ToolTip1.Show(tekst, Me, obj.Location.X + (obj.Size.Width / 2), obj.Location.Y + 1.5 * obj.Size.Height, 5000)
    End Sub
    ' Załaduj listę podmiotow
    Private Function podmiot_list(ByVal pokazblad As Boolean, ByVal srvn As String, ByVal srvl As String, ByVal srvh As String) As Boolean
        ' A fresh table is made for each database so that a failed or empty query never leaves
        ' rows from the previous database behind.
        Dim licencja_insert_tab As New DataTable
        Dim dbs As New DataTable

        ' Every exit path resets the cursor, including the early return when the database list
        ' cannot be fetched.
        Me.Cursor = Cursors.WaitCursor

        ' Łączenie sie z serwerem i pobranie listy baz
        Dim c As New SqlConnection("server=" & srvn.Trim & ";" & _
                                   IIf(srvl.Trim = "winauth", "Integrated Security=SSPI", "uid=" & srvl.Trim & ";pwd=" & srvh.Trim) & _
                                   ";Connection Timeout=0;database=" & "")
        ' Rows are cleared before any query runs, so a failed login leaves an empty list and never
        ' a stale one.
        podmioty.Clear()
        ' The connection string names no database, so sp_databases runs in the login's default
        ' database. Fill opens the closed connection itself and closes it again when it is done.
        Dim zapd As New SqlDataAdapter("sp_databases", c)
        ' A CommandTimeout of 0 lets the query run without a limit, and Connection Timeout=0 in
        ' the string makes the connection wait indefinitely.
        zapd.SelectCommand.CommandTimeout = 0
        Try
            zapd.Fill(dbs)
        Catch ex As Exception
            If pokazblad Then MsgBox("Błąd pobierania listy podmiotów. Opis błędu: " & ex.Message, MsgBoxStyle.Information, "Informacja")
            Me.Cursor = Cursors.Default
            Return False
        End Try
        c.Close() : c.Dispose() : zapd.Dispose()
        Me.Refresh()
        pg1.Visible = True
        pg1.Value = 100
        pg1.Value = 0
        pg1.Update()
        Me.Update()
        Me.Refresh()
        pg1.Refresh()
        Dim poczatek_tabeli As Boolean = True
        Dim counter As Integer = 0
        Dim maxcount As Integer = dbs.Rows.Count
        pg1.Value = 0
        For Each tab_row As DataRow In dbs.Rows ' Dla każdej bazy
            ' The value is truncated to a whole percentage from the count of databases done so
            ' far. With 4 databases the bar shows 0, 25, 50 and 75. An empty list never enters the
            ' loop, so the division by zero cannot happen.
            pg1.Value = Int(counter / maxcount * 100)
            pg1.Show()
            pg1.Update()
            pg1.Refresh()
            counter = counter + 1
            licencja_insert_tab = New DataTable
            ' Łączenie sie z SQL i pobranie wersji
            c = New SqlConnection("server=" & srvn.Trim & ";" & _
                                       IIf(srvl.Trim = "winauth", "Integrated Security=SSPI", "uid=" & srvl.Trim & ";pwd=" & srvh.Trim) & _
                                       ";Connection Timeout=0;database=" & tab_row.Item(0).ToString.Trim)
            ' When the database has the inspdm property, the query returns its name property, its
            ' wer property as pd_Wersja, and the address with adr_id 1 and adr_TypAdresu 8.
            ' Otherwise it returns one placeholder row with pd_Wersja '0.00'. Both branches give
            ' the same columns in the same order.
            zapd = New SqlDataAdapter("IF EXISTS(SELECT name, value FROM ::fn_listextendedproperty( NULL, NULL, NULL, NULL, NULL, NULL, NULL ) WHERE name = 'inspdm' and convert(sysname, value) = 'true' ) select pd_licEmail, cast (0 as bit) as Zaznacz, nazwa_podmiotu, adr_Nazwa, adr_NazwaPelna, adr_Adres, adr_Kod, adr_Miejscowosc, pd_NIPUE, adr_nip, pd_TypKsiegowosci, CONVERT(sysname, value) as pd_Wersja from ::fn_listextendedproperty( NULL, NULL, NULL, NULL, NULL, NULL, NULL ),adr__Ewid, pd__podmiot, (select CONVERT(sysname, value) as nazwa_podmiotu from ::fn_listextendedproperty( NULL, NULL, NULL, NULL, NULL, NULL, NULL ) where name='nazwa') as nz  where adr_id=1 and adr_TypAdresu=8 and name='wer' else select '' as pd_licEmail, cast (0 as bit) as Zaznacz, '' as nazwa_podmiotu, '' as adr_Nazwa, '' as adr_NazwaPelna, '' as adr_Adres, '' as adr_Kod, '' as adr_Miejscowosc, '' as pd_NIPUE, '' as adr_nip, 0 as pd_TypKsiegowosci, '0.00' as pd_Wersja", c)
            Dim blad As Boolean = False
            zapd.SelectCommand.CommandTimeout = 0
            Try
                zapd.Fill(licencja_insert_tab)
            Catch ex As Exception
                blad = True
            End Try
            ' Each database gets its own connection string and so its own pool. Clearing the pool
            ' closes the pooled connection, which would otherwise keep a session open in that
            ' database and make a later DROP DATABASE or detach fail.
            zapd.Dispose() : SqlConnection.ClearPool(c) : c.Dispose()
            If Not blad And licencja_insert_tab.Rows.Count >= 1 Then
                ' The '0.00' value marks the placeholder row from the else branch, so databases
                ' without the property are skipped.
                If Not licencja_insert_tab.Rows(0).Item("pd_Wersja").ToString.Trim = "0.00" Then
                    If poczatek_tabeli Then
                        ' The first qualifying database's whole result table becomes podmioty and
                        ' sets its columns. Later rows are copied by position through ItemArray,
                        ' so every result must keep this column order. Because the object is
                        ' replaced, ustaw_grida has to rebind the grid.
                        podmioty = licencja_insert_tab
                        poczatek_tabeli = False
                    Else
                        Try
                            Dim row As DataRow = podmioty.NewRow
                            ' For every database after the first one, only the first result row is
                            ' copied.
                            row.ItemArray = licencja_insert_tab.Rows(0).ItemArray
                            podmioty.Rows.Add(row)
                        Catch ex As Exception
                            blad = True
                        End Try
                    End If
                    ' The pd_licEmail column is overwritten with the SQL database name from
                    ' sp_databases. Button_generuj_Click drops or detaches by this column, not by
                    ' nazwa_podmiotu, so it must hold the real database name. A row that could not
                    ' be copied is left out, and the previous row keeps its name.
                    If Not blad Then podmioty.Rows(podmioty.Rows.Count - 1)("pd_licEmail") = tab_row.Item(0)
                End If
            End If
            licencja_insert_tab.Dispose()
        Next
        pg1.Hide() : Me.pg1.Refresh()
        Me.Cursor = Cursors.Default
        ' True is returned even when no database qualified, so callers must also check
        ' podmioty.Rows.Count.
        Return True
    End Function

    ' Ustaw wyświetlanie grida
    Private Sub ustaw_grida()
        ' The grid is rebound on every load because podmiot_list replaces the podmioty object, not
        ' just its rows.
        grid_sql.DataSource = podmioty
        grid_sql.AllowUserToAddRows = False
        grid_sql.AllowUserToDeleteRows = False
        grid_sql.AllowUserToResizeColumns = False
        grid_sql.AllowUserToResizeRows = False
        ' Zaznacz is the only column the user can edit, and its header follows the chosen action.
        grid_sql.Columns("Zaznacz").ReadOnly = False
        grid_sql.Columns("Zaznacz").Visible = True
        grid_sql.Columns("Zaznacz").Width = 50
        If rb_odlacz.Checked = True Then
            grid_sql.Columns("Zaznacz").HeaderText = "Odłącz"
        Else
            grid_sql.Columns("Zaznacz").HeaderText = "Usuń"
        End If
        grid_sql.Columns("pd_licEmail").ReadOnly = True
        ' This column is hidden but must stay in the table, because it holds the real database
        ' name used by Button_generuj.
        grid_sql.Columns("pd_licEmail").Visible = False
        grid_sql.Columns("nazwa_podmiotu").ReadOnly = True
        grid_sql.Columns("nazwa_podmiotu").Visible = True
        grid_sql.Columns("nazwa_podmiotu").HeaderText = "Nazwa bazy"
        grid_sql.Columns("nazwa_podmiotu").Width = 270
        grid_sql.Columns("adr_NazwaPelna").ReadOnly = True
        grid_sql.Columns("adr_NazwaPelna").Visible = True
        grid_sql.Columns("adr_NazwaPelna").HeaderText = "Nazwa podmiotu"
        grid_sql.Columns("adr_NazwaPelna").Width = 167
        grid_sql.Columns("adr_Nazwa").ReadOnly = True
        grid_sql.Columns("adr_Nazwa").Visible = False
        grid_sql.Columns("adr_Adres").ReadOnly = True
        grid_sql.Columns("adr_Adres").Visible = False
        grid_sql.Columns("adr_Kod").ReadOnly = True
        grid_sql.Columns("adr_Kod").Visible = False
        grid_sql.Columns("adr_Miejscowosc").ReadOnly = True
        grid_sql.Columns("adr_Miejscowosc").Visible = False
        grid_sql.Columns("pd_NIPUE").ReadOnly = True
        grid_sql.Columns("pd_NIPUE").Visible = False
        grid_sql.Columns("adr_nip").ReadOnly = True
        grid_sql.Columns("adr_nip").Visible = False
        grid_sql.Columns("pd_TypKsiegowosci").ReadOnly = True
        grid_sql.Columns("pd_TypKsiegowosci").Visible = False
        grid_sql.Columns("pd_Wersja").ReadOnly = True
        grid_sql.Columns("pd_Wersja").Visible = True
        grid_sql.Columns("pd_Wersja").HeaderText = "Wersja bazy"
        grid_sql.Columns("pd_Wersja").Width = 90
    End Sub

    Private Sub mnu_oprg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OProgramieToolStripMenuItem.Click
        Dim fm As New fm_about
        fm.init(False)
        fm.Dispose()
    End Sub

    ''' <summary>
    ''' The End statement stops the program at once, without the form's normal closing steps.
    ''' </summary>
    Private Sub mnu_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WyjdźToolStripMenuItem.Click
        End
    End Sub
    Private Sub UsuńBazyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub ZaznaczBazyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub Button_zaloguj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_zaloguj.Click
        Button_login()
    End Sub
    Private Sub Button_login()
        ' Zaloguj
        Dim sqlwin_temp As String = "winauth"
        ' A server is always required. A login is required only for SQL authentication, and the
        ' password may be empty.
        If sqlsrv.Text.Trim.Length < 1 Or (sqllogin.Text.Trim.Length < 1 And sqlwin = False) Then
            tipshow(Button_zaloguj, "Uzupełnij dane do logowania")
            Exit Sub
        End If
        ' The text "winauth" is passed as the login to select integrated security, so a SQL login
        ' with exactly that name would also be treated as Windows authentication.
        If Not sqlwin Then
            sqlwin_temp = sqllogin.Text.Trim
        End If
        ' This method is also called after every drop/detach run, so it is the single place where
        ' the list is refreshed.
        If Me.podmiot_list(True, sqlsrv.Text.Trim, sqlwin_temp, sqlpasswd.Text.Trim) And podmioty.Rows.Count > 0 Then
            ustaw_grida()
        Else
            podmioty.Clear()
        End If
        pg1.Focus()
        pg1.Value = 0
        pg1.Update()
        pg1.Value = 100
        pg1.Refresh()
        pg1.Update()
        ' The progress bar is hidden on both the success path and the failure path.
        pg1.Visible = False
        pg1.Value = 100
        pg1.Refresh()
        pg1.Update()
        pg1.Hide()
        pg1.Update()
        pg1.Refresh()
        pg1.Hide()
        pg1.SendToBack()
        Me.Update()
        grid_sql.Focus()
    End Sub
    ' Ustaw czy będziemy się autentykować tak czy siak
    Dim sqlwin As Boolean
    ''' <summary>
    ''' sqlwin only changes here. The other handlers read sqlauth.Checked directly, so both follow
    ''' the checkbox.
    ''' </summary>
    Private Sub sqlauth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sqlauth.CheckedChanged
        If sqlauth.CheckState = CheckState.Unchecked Then
            sqllogin.Enabled = True
            sqlpasswd.Enabled = True
            sqlwin = False
        Else
            sqllogin.Enabled = False
            sqlpasswd.Enabled = False
            sqlwin = True
        End If
    End Sub

    Private Sub Button_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_anuluj.Click
        End
    End Sub
    Private Sub Button_generuj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_generuj.Click
        ' An empty list covers both cases: no login yet, and a login that found no qualifying
        ' database.
        If podmioty.Rows.Count = 0 Then
            tipshow(Button_generuj, "Nie ma co robić....")
            Exit Sub
        End If
        If MsgBox("Czy na pewno usunąć/odłączyć zaznaczone podmioty ?", MsgBoxStyle.DefaultButton2 _
                                Or MsgBoxStyle.YesNo, "Pytanie") = MsgBoxResult.Yes Then
            ' Usuwanie lub odłączanie zaznaczonych baz
            Dim counter As Integer = 0
            Dim maxcount As Integer = podmioty.Rows.Count
            pg1.Value = 0
            pg1.Show()
            ' One connection, with no database named, is opened for the whole run and shared by
            ' every ticked row.
            Dim c As New SqlConnection("server=" & sqlsrv.Text.Trim & ";" & _
                                                IIf(sqlauth.Checked, "Integrated Security=SSPI", "uid=" & sqllogin.Text.Trim & ";pwd=" & sqlpasswd.Text.Trim) & _
           ";Connection Timeout=0;database=" & "")
            Try
                c.Open()
            Catch ex As Exception
                MsgBox("Błąd połączenia z serwerem. Opis błędu: " & ex.Message, MsgBoxStyle.Information, "Informacja")
                c.Dispose() : pg1.Hide()
                Exit Sub
            End Try
            Dim com As New SqlCommand
            com.Connection = c
            For Each tab_row As DataRow In podmioty.Rows ' Dla każdej bazy
                pg1.Value = Int(counter / maxcount * 100)
                pg1.Update()
                pg1.Show()
                counter = counter + 1
                ' Zaznacz is a bit column, so it reads as a Boolean. bt_Zaznacz writes 0 or 1 into
                ' it, and those values are converted.
                If tab_row("Zaznacz") Then ' Tylko zaznaczone
                    Try
                        com.Parameters.Clear()
                        If rb_odlacz.Checked Then
                            ' sp_detach_db takes the name as a parameter, so no quoting is needed
                            ' on this path.
                            com.CommandText = "EXEC master.dbo.sp_detach_db @dbname = @nazwa_bazy"
                            ' The lookup "pd_LicEmail" finds pd_licEmail because DataRow column
                            ' names are matched without regard to case.
                            com.Parameters.AddWithValue("@nazwa_bazy", tab_row("pd_LicEmail").ToString.Trim)
                        Else
                            ' DROP DATABASE cannot take a parameter, so the name is bracket-quoted
                            ' with each ] doubled. For example, a]b becomes [a]]b].
                            com.CommandText = "DROP DATABASE [" & tab_row("pd_LicEmail").ToString.Trim.Replace("]", "]]") & "]"
                        End If
                        com.CommandTimeout = 120
                        com.CommandType = CommandType.Text
                        ' A failure on one database is shown in a message box and the loop goes on
                        ' with the next ticked row.
                        com.ExecuteNonQuery()
                    Catch ex As Exception
                        MsgBox("Błąd usunięcia/odłączenia podmiotu: " & tab_row("nazwa_podmiotu").ToString.Trim & _
                               "   Opis błędu: " & ex.Message, MsgBoxStyle.Information, "Informacja")
                    End Try
                End If
            Next
            pg1.Value = 100
            pg1.Update()
            com.Dispose()
            c.Dispose()
            pg1.Hide()
            ' The list is reloaded so that dropped or detached databases disappear and the grid
            ' shows the server's current state.
            Button_login()
            tipshow(Button_generuj, "Zrobione.....")
        End If

    End Sub

    Private Sub bt_Zaznacz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Zaznacz.Click
        Dim nazwa_bazy As String = ""
        Dim sel_wart As Boolean = False
        Dim txwersja As String = ""
        Dim txkzw As String = ""
        Dim wersja_bazy As String = ""
        txwersja = tx_wersja.Text.Trim
        txkzw = tx_kopia_z_wersji.Text.Trim
        If podmioty.Rows.Count = 0 Then
            tipshow(bt_Zaznacz, "Najpierw muszą być podmioty....")
            Exit Sub
        End If
        Try
            ' Matching against an empty string makes Regex throw ArgumentException for an invalid
            ' pattern before any row is changed.
            Regex.IsMatch("", txwersja) : Regex.IsMatch("", txkzw)
        Catch ex As ArgumentException
            tipshow(bt_Zaznacz, "Błędny wzorzec: " & ex.Message)
            Exit Sub
        End Try
        For Each row As DataRow In podmioty.Rows
            sel_wart = False
            ' Every row is unticked first, so ticks the user set by hand are replaced by the
            ' result of the filter.
            row("Zaznacz") = 0
            nazwa_bazy = row("nazwa_podmiotu").ToString.Trim
            wersja_bazy = row("pd_Wersja").ToString.Trim
            ' Both text boxes are regular expressions, not plain text. For example, "1.0" also
            ' matches "1x0"; an invalid pattern is reported above and nothing is ticked or cleared.
            ' An empty box matches everything.
            If txwersja.Length > 0 Then
                If Regex.IsMatch(wersja_bazy, txwersja) = True Then
                    sel_wart = True
                Else
                    sel_wart = False
                End If
            Else
                sel_wart = True
            End If
            If sel_wart = True Then
                ' A row is ticked only when its version passes the first filter and its database
                ' name contains "kopia z wersji" and passes the second filter. For example, with
                ' version box "^10" and an empty second box, a row with version 10.5 named "A
                ' kopia z wersji 9" is ticked, but one named "A" is not.
                If Regex.IsMatch(nazwa_bazy, "kopia z wersji") = True Then
                    If txkzw.Length > 0 Then
                        If Regex.IsMatch(nazwa_bazy, txkzw) = True Then
                            sel_wart = True
                        Else
                            sel_wart = False
                        End If
                    Else
                        sel_wart = True
                    End If
                Else
                    sel_wart = False
                End If
            End If
            If sel_wart = True Then
                row("Zaznacz") = 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads server and login settings from archiw.xml into the three ByRef arguments. It returns
    ''' True only when they can be used as they are: Windows mode, or mixed mode with an unencrypted
    ''' login.
    ''' </summary>
    Private Function set_param_xml(ByRef txs As String, ByRef txl As String, ByRef txh As String) As Boolean
        Dim xmldoc As XmlDocument
        Dim xmlnode As XmlNodeList
        Dim xmlnodeA As XmlNodeList
        Dim xmlnodeL As XmlNodeList
        Dim fname As String = ""
        Dim fname0 As String = ""
        Dim wynik As Boolean = False

        Dim txlogin_temp As String
        Dim txhaslo_temp As String
        txlogin_temp = ""
        txhaslo_temp = ""
        ' Przeszukaj katalogi w poszukiwaniu pliku z nastawami :D
        If System.IO.File.Exists(Environment.GetEnvironmentVariable("ProgramFiles") & "\InsERT\InsERT GT\" & "archiw.xml") Then
            fname = Environment.GetEnvironmentVariable("ProgramFiles") & "\InsERT\InsERT GT\" & "archiw.xml"
        End If
        ' The file under the common application data folder wins over the one under Program Files
        ' when both exist.
        fname0 = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\InsERT\InsERT GT\" & "archiw.xml"

        If System.IO.File.Exists(fname0) Then
            fname = fname0
        End If
        If String.IsNullOrEmpty(fname) Then
            Return False
        End If

        xmldoc = New XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities.
        xmldoc.XmlResolver = Nothing
        ' A missing or malformed file makes Load throw, and the exception is not caught in this
        ' method.
        xmldoc.Load(fname)
        xmlnode = xmldoc.GetElementsByTagName("sql_server")
        xmlnodeA = xmldoc.GetElementsByTagName("auth_mode")
        xmlnodeL = xmldoc.GetElementsByTagName("sql_login")
        ' Exactly one sql_server, auth_mode and sql_login element must exist. Any other count, or
        ' an auth_mode other than WINDOWS or MIXED, leaves the result False.
        If xmlnode.Count = 1 And xmlnodeA.Count = 1 And xmlnodeL.Count = 1 Then
            If xmlnodeA(0).InnerText = "WINDOWS" Then
                txs = xmlnode(0).InnerText
                txl = "winauth"
                txh = ""
                wynik = True
            End If
            If xmlnodeA(0).InnerText = "MIXED" Then
                fname0 = xmlnodeL(0).OuterXml
                fname = xmlnodeL(0).InnerText
                ' The login is the text before the first backslash and the password is everything
                ' after it. "sa\pa\ss" gives sa and pa\ss. "sa\" or "sa" gives sa with an empty
                ' password.
                txlogin_temp = fname.Split("\")(0)
                If txlogin_temp.Length > 0 And txlogin_temp.Length + 1 < fname.Length Then
                    txhaslo_temp = fname.Substring(txlogin_temp.Length + 1)
                End If
                If String.IsNullOrEmpty(txlogin_temp) Then
                    txlogin_temp = ""
                End If
                If String.IsNullOrEmpty(txhaslo_temp) Then
                    txhaslo_temp = ""
                End If
                ' The encrypted attribute is found by text search in the element's markup, so it
                ' only matches when written with double quotes exactly as shown.
                If fname0.Contains("encrypted=" & Chr(34) & "0" & Chr(34)) And txlogin_temp.Length > 0 Then
                    txs = xmlnode(0).InnerText
                    txl = txlogin_temp
                    txh = txhaslo_temp
                    wynik = True
                End If
                If fname0.Contains("encrypted=" & Chr(34) & "1" & Chr(34)) And txlogin_temp.Length > 0 Then
                    txs = xmlnode(0).InnerText
                    txl = txlogin_temp
                    ' With an encrypted password, the server and login are still written to the
                    ' arguments, but the False result makes Form1_Load ignore them.
                    wynik = False
                End If
            End If
        End If
        Return wynik
    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim txs As String
        Dim txl As String
        Dim txh As String
        txl = ""
        txh = ""
        txs = ""
        pg1.Visible = False
        ' Detaching is the default action. Setting Checked raises CheckedChanged, which sets the
        ' button text.
        rb_odlacz.Checked = True
        ' Odczytujemy z win login
        If set_param_xml(txs, txl, txh) Then
            If txl = "winauth" Then
                sqlauth.Checked = True
                sqlsrv.Text = txs
                sqllogin.Text = ""
                sqlpasswd.Text = ""
            Else
                sqlauth.Checked = False
                sqlsrv.Text = txs
                sqllogin.Text = txl
                sqlpasswd.Text = txh
            End If
        End If

    End Sub

    Private Sub rb_usun_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_usun.CheckedChanged
        ' The Zaznacz column exists only after ustaw_grida has bound the grid, so the header is
        ' touched only when rows are present.
        If podmioty.Rows.Count > 0 Then
            grid_sql.Columns("Zaznacz").HeaderText = "Usuń"
        End If
        Button_generuj.Text = "Usuń &bazy"
    End Sub

    Private Sub rb_odlacz_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_odlacz.CheckedChanged
        If podmioty.Rows.Count > 0 Then
            grid_sql.Columns("Zaznacz").HeaderText = "Odłącz"
        End If
        Button_generuj.Text = "Odłącz &bazy"
    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click
        ' Only a Win32Exception from the first call leads to the fallback call. Other exceptions,
        ' and any exception from the fallback call itself, are not caught here.
        Try
            Process.Start("http://www.vendor.example")
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono 6 nie otwiera adresu sam; przekazujemy go przeglądarce przez xdg-open.
            Process.Start("xdg-open", "http://www.vendor.example")
        End Try
    End Sub
End Class
