Imports Microsoft.Win32

''' <summary>
''' The jobs of the program through Form1's default instance, the library, the Optima stand-in
''' and the SQL Server stand-in with its sample data (started by tests/run.sh).
''' </summary>
<TestFixture()> Public Class Testy
    ''' <summary>
    ''' One default instance of Form1 is shared by all tests; Przygotuj resets its switches before
    ''' each test, so each starts from the same settings, not those a previous test left.
    ''' </summary>
    Private F As Form1

    <TestFixtureSetUp()> Public Sub Start()
        ' With no entry assembly (the test runner's domain) the settings lie under the library's
        ' product name; they are cleared so that the start is a first one.
        Registry.CurrentUser.CreateSubKey("Software\JK").DeleteSubKeyTree(GetType(Form_Pusta).Assembly.GetName().Name, False)
        ' F is shown once for the whole fixture, so Start_Tworzy_Tabele_Widok_I_Ustawienia sees
        ' what this first start left behind; the registry must be cleared before this line for
        ' that start to be a first one.
        F = JK_XL2OPT_VAT.My.MyProject.Forms.Form1
        F.Show()
    End Sub

    <SetUp()> Public Sub Przygotuj()
        ' Each pair is name then value; writing them back resets the registry settings a previous
        ' test changed through Rejestr_Zapisz or the options form.
        For Each _Parametr As String() In F.DGV_Par_Dodatkowe
            Rejestr_Zapisz(_Parametr(0), _Parametr(1), False)
        Next
        ' Contractors with ids up to 4 are kept, which is why
        ' Import_Po_Akronimie_Bez_Zakladania_Uzywa_Nieokreslonego expects exactly 4 when none is
        ' added.
        For Each _Tabela As String In {"JK_XL2OPT_VAT", "cdn.VatNag", "cdn.VatTab", "cdn.Kontrahenci where Knt_KntId > 4"}
            Tabela_WykonajPolecenie("delete from " & _Tabela, False, 0)
        Next
        F.RB_Nie.Checked = True
        F.RadioButton_Po_NIPie.Checked = True
        F.CheckBox_Zakladac_KNT.Checked = True
        F.CheckBox2.Checked = False
        F.CheckBox_Kurs_Reczny.Checked = False
    End Sub

    ''' <summary>
    ''' Runs the action and closes every message it shows; gives their texts.
    ''' </summary>
    Private Function Komunikaty(ByVal _Akcja As Action) As List(Of String)
        Dim _Teksty As New List(Of String)
        ' A WinForms Timer ticks only while this thread pumps messages, which a modal dialog's own
        ' loop does, so it can close a message while _Akcja is still waiting in it.
        Dim _Zegar As New Timer With {.Interval = 50}
        AddHandler _Zegar.Tick, Sub()
                                    For Each _Okno As Form In Application.OpenForms.Cast(Of Form).ToList
                                        ' The text is read from the control named Label_Tekst;
                                        ' Find with True searches nested containers, and (0)
                                        ' throws when no such control exists.
                                        If TypeOf _Okno Is Form_Komunikat Then _Teksty.Add(_Okno.Controls.Find("Label_Tekst", True)(0).Text) : _Okno.Close()
                                    Next
                                End Sub
        _Zegar.Start()
        _Akcja()
        ' Messages are pumped for 300 ms more after the action returns, so a message that opens
        ' late is still collected and closed before the timer stops.
        Dim _Koniec As Date = Now.AddMilliseconds(300)
        While Now < _Koniec
            Application.DoEvents()
        End While
        _Zegar.Stop()
        Return _Teksty
    End Function

    ''' <summary>
    ''' When the options open, sets the given parameters in their list and saves them.
    ''' </summary>
    Private Sub Ustaw_W_Opcjach(ByVal _Wartosci As Dictionary(Of String, String))
        ' The timer must be armed before the action that opens the options; it keeps ticking until
        ' a tick finds Form_Opcje, then stops itself.
        Dim _Zegar As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler _Zegar.Tick, Sub()
                                    Dim _Opcje As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) TypeOf o Is Form_Opcje)
                                    If _Opcje Is Nothing Then Return
                                    _Zegar.Stop()
                                    For Each _Wiersz As DataGridViewRow In CType(_Opcje.Controls("DGV"), DataGridView).Rows
                                        ' Column 0 holds the parameter's name and column 1 its
                                        ' value; rows whose names are not in _Wartosci keep their
                                        ' values, and Button_Zapisz is then clicked as a user
                                        ' would.
                                        If _Wartosci.ContainsKey(_Wiersz.Cells(0).Value) Then _Wiersz.Cells(1).Value = _Wartosci(_Wiersz.Cells(0).Value)
                                    Next
                                    CType(_Opcje.Controls("Button_Zapisz"), Button).PerformClick()
                                End Sub
    End Sub

    Private Sub Okres(ByVal _Od As Date, ByVal _Do As Date)
        F.RB_Data.Checked = True
        F.DTP_Od.Value = _Od
        F.DTP_Do.Value = _Do
    End Sub

    Private Function Wczytaj() As List(Of String)
        Return Komunikaty(Sub() F.Button_WczytajArkusz.PerformClick())
    End Function

    Private Function Dokumenty() As String
        ' Rows are joined in grid order, so the loading order is part of every comparison, e.g.
        ' "FS-1/2024,FS-2/2024,…".
        Return String.Join(",", F.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("DGV_Dokument").Value))
    End Function

    ''' <summary>
    ''' Dodaj_Vat behind the HASP check, with a login made through the Optima stand-in.
    ''' </summary>
    Private Sub Importuj()
        ' A fresh Application and Login are set before each import;
        ' Import_Zaklada_Rejestr_Na_Kazdy_Dokument expects Dodaj_Vat to leave
        ' Module_KNT.Application as Nothing.
        Module_KNT.Application = New CDNBase.Application
        Module_KNT.Login = Module_KNT.Application.Login("ADMIN", "", "Firma")
        F.Dodaj_Vat()
    End Sub

    Private Function Rejestry() As DataTable
        ' One row per VAT line, sorted by document number, so tests index rows by that order: row
        ' 2 is FS-3/2024 and row 4 FS-5/2024.
        Return Tabela_Select("VaN_Dokument, VaN_Podmiot, VaN_Typ, VaN_Rejestr, VaN_DataZap, VaN_Termin, VaN_Export, VaN_Waluta, VaN_TypKursuWaluty, VaN_FormaPlatnosci, VaN_JPK_FA, Knt_Kod, Knt_Nip, Knt_Finalny, VaT_Stawka, VaT_Flaga, VaT_Netto, VaT_VAT, VaT_NettoSys, VaT_RodzajZakupu",
                             "cdn.VatNag join cdn.Kontrahenci on VaN_Podmiot = Knt_KntId join cdn.VatTab on VaT_VaNID = VaN_VaNID", "", "VaN_Dokument", False, 0)
    End Function

    <Test()> Public Sub Start_Tworzy_Tabele_Widok_I_Ustawienia()
        Assert.AreEqual(True, F.Tag)
        Assert.AreEqual("XL 2 OPT VAT [DEMO ver.1.0.0.0]", F.Text)
        Assert.AreEqual(1, Tabela_Select("name", "sysobjects", "name = 'JK_XL2OPT_VAT' and type = 'U'", "", False, 0).Rows.Count)
        Assert.AreEqual(1, Tabela_SelectXL("name", "sysobjects", "name = 'JK_XL2OPT_VAT_View' and type = 'V'", "", False).Rows.Count)
        Assert.AreEqual({"NBP", "WŁASNY"}, CType(F.ComboBox_Waluta.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("WKu_Symbol")).ToArray)
        Assert.AreEqual("CDN_Firma", Rejestr_Odczytaj("Serwer_Baza"))
        Assert.AreEqual("600", Rejestr_Odczytaj("Serwer_SQL_CommandTimeout"))
    End Sub

    <Test()> Public Sub Nieudane_Polaczenie_Otwiera_Opcje_Do_Poprawy()
        Rejestr_Zapisz("Serwer_Baza", "CDN_Brak", False)
        ' The options timer must be armed before the failing connection opens the options; it puts
        ' CDN_Firma back, and the later query on cdn.Waluty shows that the connection then works.
        Ustaw_W_Opcjach(New Dictionary(Of String, String) From {{"Serwer_Baza", "CDN_Firma"}})
        StringAssert.Contains("Połączenie z serwerem SQL NIE powiodło się.", Komunikaty(Sub() Ustal_Connection(F, True)).Single)
        Assert.AreEqual(True, F.Tag)
        Assert.AreEqual(1, Tabela_Select("*", "cdn.Waluty", "WNa_Symbol = 'PLN'", "", False, 0).Rows.Count)
    End Sub

    <Test()> Public Sub Opcje_Zapisuja_Parametry_A_Wczytanie_Bierze_Nowe_Sortowanie()
        ' The long key is the parameter's name exactly as listed in the options and the registry;
        ' it must match character for character.
        Ustaw_W_Opcjach(New Dictionary(Of String, String) From {{"Nakladka_Haslo", "tajne"}, {"Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK", "1"}})
        F._Form_Opcje.PerformClick()
        Assert.AreEqual("1", Rejestr_Odczytaj("Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK"))
        ' The password is expected to be stored encoded: the raw registry value differs from
        ' "tajne", while JK_Kr with False gives it back.
        Assert.AreNotEqual("tajne", Rejestr_Odczytaj("Nakladka_Haslo"))
        Assert.AreEqual("tajne", JK_Kr(Rejestr_Odczytaj("Nakladka_Haslo"), False, ""))
        Rejestr_Zapisz("Nakladka_Haslo", "", False)
        Wczytaj()
        ' With sorting 1 (KNT+DOK), FS-5/2024 (contractor DELTA) comes before FS-4/2024
        ' (EUROTRADE), and FS-1 and FS-2, both ALFA, keep document order.
        Assert.AreEqual("FS-1/2024,FS-2/2024,FS-3/2024,FS-5/2024,FS-4/2024", Dokumenty())
    End Sub

    <Test()> Public Sub Wczytanie_Wedlug_Filtra()
        Dim _Teksty As List(Of String) = Wczytaj()
        Assert.AreEqual("FS-1/2024,FS-2/2024,FS-3/2024,FS-4/2024,FS-5/2024", Dokumenty())
        StringAssert.Contains("Wczytano rekordów: 5", _Teksty.Single)
        StringAssert.Contains("Wersja DEMO", _Teksty.Single)

        ' TraNagID 102 is FS-2/2024 (see the import test's 101..105); with RB_Nie it is left out
        ' and FZ-1/2024 takes its place among the five, and with RB_Tak it is the only document
        ' listed.
        Tabela_Insert("JK_XL2OPT_VAT", "JK_XL2OPT_VAT_TraNagID, JK_XL2OPT_VAT_ILE", "102, 1", "JK_XL2OPT_VAT_ID", "JK_XL2OPT_VAT_ID", False, 0)
        Wczytaj()
        Assert.AreEqual("FS-1/2024,FS-3/2024,FS-4/2024,FS-5/2024,FZ-1/2024", Dokumenty())
        F.RB_Tak.Checked = True
        Wczytaj()
        Assert.AreEqual("FS-2/2024", Dokumenty())

        ' FS-2/2024 lies within these dates (see
        ' Import_Pomija_Duplikat_I_Zapisuje_Nastepny_Dokument) but is not listed, so the date
        ' filter still leaves out the document marked 102 above.
        Okres(#1/10/2024#, #1/20/2024#)
        Wczytaj()
        Assert.AreEqual("FS-1/2024,FS-3/2024,FS-4/2024", Dokumenty())
    End Sub

    <Test()> Public Sub Wczytanie_Bez_Warunku_GIDTyp_Daje_Blad_Konfiguracji()
        Rejestr_Zapisz("Warunek dla TrN_GIDTyp", "", False)
        StringAssert.Contains("Prawdopodobnie błędnie określono parametry w konfiguracji!", Wczytaj().Single)
        Assert.IsFalse(F.Button_Zapisz.Enabled)
    End Sub

    <Test()> Public Sub Przelaczniki_Formularza()
        Wczytaj()
        Assert.IsTrue(F.Button_Zapisz.Enabled)
        F.RB_Data.Checked = True
        Assert.IsTrue(F.DTP_Od.Enabled And F.DTP_Do.Enabled)
        Assert.IsFalse(F.Button_Zapisz.Enabled)
        ' The manual rate and the currency list exclude each other: the list is disabled while
        ' CheckBox_Kurs_Reczny is on.
        F.CheckBox_Kurs_Reczny.Checked = True
        Assert.IsFalse(F.ComboBox_Waluta.Enabled)
        F.CheckBox_Kurs_Reczny.Checked = False
        F.CheckBox2.Checked = True
        Assert.IsTrue(F.DateTimePicker1.Enabled)
    End Sub

    <Test()> Public Sub Import_Staje_Na_Odmowie_Licencji_HASP()
        Wczytaj()
        Komunikaty(Sub() F.Button_Zapisz.PerformClick())
        StringAssert.Contains("HASP", Form_Status_Ostatni_Komunikat)
        Assert.AreEqual(0, Tabela_Select("*", "cdn.VatNag", "", "", False, 0).Rows.Count)
    End Sub

    <Test()> Public Sub Import_Zaklada_Rejestr_Na_Kazdy_Dokument()
        Wczytaj()
        Importuj()
        Dim _DT As DataTable = Rejestry()
        Assert.AreEqual({"FS-1/2024", "FS-2/2024", "FS-3/2024", "FS-4/2024", "FS-5/2024"}, _DT.Rows.Cast(Of DataRow).Select(Function(r) r("VaN_Dokument")).ToArray)
        Assert.AreEqual({"ALFA", "ALFA", "BETA SA", "EUROTRADE", "DELTA"}, _DT.Rows.Cast(Of DataRow).Select(Function(r) r("Knt_Kod")).ToArray)
        ' Each imported document is recorded by its TraNagID, 101 to 105 for FS-1 to FS-5;
        ' Wczytanie_Wedlug_Filtra relies on these ids when it marks 102.
        Assert.AreEqual({101, 102, 103, 104, 105}, Tabela_Select("JK_XL2OPT_VAT_TraNagID", "JK_XL2OPT_VAT", "", "1", False, 0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray)

        Dim _FS1 As DataRow = _DT.Rows(0)
        ' For FS-1/2024: sales type 2, rate 23 with flag 2, and net 100 gives VAT 23 (100 × 23%);
        ' the due date, 24 January, is 14 days after the 10 January date.
        Assert.AreEqual(New Object() {2, "Sprzedaż", #1/10/2024#, #1/24/2024#, 0, 1, 23.0, 2, 100.0, 23.0}, {_FS1("VaN_Typ"), _FS1("VaN_Rejestr"), _FS1("VaN_DataZap"), _FS1("VaN_Termin"), _FS1("VaN_Export"), _FS1("VaN_JPK_FA"), _FS1("VaT_Stawka"), _FS1("VaT_Flaga"), _FS1("VaT_Netto"), _FS1("VaT_VAT")})
        Assert.AreEqual(Tabela_Select("FPl_FPlId", "cdn.FormyPlatnosci", "FPl_Nazwa = 'przelew'", "", False, 0).Rows(0)(0), _FS1("VaN_FormaPlatnosci"))
        Assert.AreEqual(Tabela_Select("WNa_WNaID", "cdn.Waluty", "WNa_Symbol = 'EUR'", "", False, 0).Rows(0)(0), _DT.Rows(2)("VaN_Waluta"))
        Assert.AreEqual(Tabela_Select("WKu_WKuID", "cdn.WalKursy", "WKu_Symbol = 'NBP'", "", False, 0).Rows(0)(0), _DT.Rows(2)("VaN_TypKursuWaluty"))
        Assert.AreEqual(1000.0, _DT.Rows(2)("VaT_NettoSys"))
        Assert.AreEqual(3, _DT.Rows(3)("VaN_Export"))
        ' FS-5/2024 (DELTA) is expected with an empty NIP, not null, and marked as a final
        ' customer (Knt_Finalny 1).
        Assert.AreEqual(New Object() {"", 1}, {_DT.Rows(4)("Knt_Nip"), _DT.Rows(4)("Knt_Finalny")})
        Assert.IsNull(Module_KNT.Application)
    End Sub

    <Test()> Public Sub Import_Z_Kursem_Recznym_Bierze_Najwczesniejsza_Date()
        ' The issue date comes from TrN_Termin and the receipt date from TrN_Data3; with the
        ' manual rate on, FS-3/2024 is expected to get the '<-->' rate type, rate 4.3 and 15
        ' January as its rate date.
        Rejestr_Zapisz("Data_wystawienia", "TrN_Termin", False)
        Rejestr_Zapisz("Data_wpływu", "TrN_Data3", False)
        F.CheckBox_Kurs_Reczny.Checked = True
        Okres(#1/15/2024#, #1/15/2024#)
        Wczytaj()
        Importuj()
        Dim _FS3 As DataRow = Tabela_Select("VaN_Dokument, VaN_TypKursuWaluty, VaN_KursL, VaN_DataKur", "cdn.VatNag join cdn.VatTab on VaT_VaNID = VaN_VaNID", "", "", False, 0).Rows.Cast(Of DataRow).Single
        Assert.AreEqual(New Object() {"FS-3/2024", Tabela_Select("WKu_WKuID", "cdn.WalKursy", "WKu_Symbol = '<-->'", "", False, 0).Rows(0)(0), 4.3, #1/15/2024#}, _FS3.ItemArray)
    End Sub

    <Test()> Public Sub Import_Zakupu_Zaklada_Kontrahenta_Po_NIP()
        ' With 1521 as the GIDTyp condition the single document imported is a purchase, and
        ' matching by NIP creates a contractor whose code is its NIP, 7792138679; CheckBox2 with
        ' DateTimePicker1 sets the register date to 7 February.
        Rejestr_Zapisz("Warunek dla TrN_GIDTyp", "1521", False)
        Rejestr_Zapisz("Dodawac KNT po NIP - Tak, po Akronimie - Nie", "Tak", False)
        F.CheckBox2.Checked = True
        F.DateTimePicker1.Value = #2/7/2024#
        Wczytaj()
        Importuj()
        Dim _FZ1 As DataRow = Rejestry().Rows.Cast(Of DataRow).Single
        Assert.AreEqual(New Object() {1, "Zakup", #2/7/2024#, 6, "7792138679", "7792138679", 0}, {_FZ1("VaN_Typ"), _FZ1("VaN_Rejestr"), _FZ1("VaN_DataZap"), _FZ1("VaT_RodzajZakupu"), _FZ1("Knt_Kod"), _FZ1("Knt_Nip"), _FZ1("Knt_Finalny")})
    End Sub

    <Test()> Public Sub Import_Po_Akronimie_Bez_Zakladania_Uzywa_Nieokreslonego()
        ' Matching by code with creation off, the fifth document, whose contractor DELTA is not
        ' among the kept four, gets !NIEOKREŚLONY!, and the count of 4 shows that no contractor
        ' was added.
        F.RadioButton_Po_Akronimie.Checked = True
        F.CheckBox_Zakladac_KNT.Checked = False
        Wczytaj()
        Importuj()
        Assert.AreEqual({"ALFA", "ALFA", "BETA SA", "EUROTRADE", "!NIEOKREŚLONY!"}, Rejestry().Rows.Cast(Of DataRow).Select(Function(r) r("Knt_Kod")).ToArray)
        Assert.AreEqual(4, Tabela_Select("*", "cdn.Kontrahenci", "", "", False, 0).Rows.Count)
    End Sub

    <Test()> Public Sub Import_Zglasza_Bledny_NIP_Z_Numerem()
        Okres(#1/25/2024#, #1/25/2024#)
        Wczytaj()
        Importuj()
        ' The error is expected in the RTB of the status window, not in a message box.
        StringAssert.Contains("Błędny NIP: 9512345670 !", CType(Application.OpenForms.Cast(Of Form).First(Function(o) TypeOf o Is Form_Status), Form_Status).RTB.Text)
    End Sub

    <Test()> Public Sub Import_Pomija_Duplikat_I_Zapisuje_Nastepny_Dokument()
        ' Clearing JK_XL2OPT_VAT after the first import makes FS-1/2024 loadable again; the second
        ' import is expected to skip its existing register, still add FS-2/2024, and record only
        ' 102.
        Okres(#1/10/2024#, #1/10/2024#)
        Wczytaj()
        Importuj()
        Tabela_WykonajPolecenie("delete from JK_XL2OPT_VAT", False, 0)
        F.DTP_Do.Value = #1/12/2024#
        Wczytaj()
        Importuj()
        Assert.AreEqual({"FS-1/2024", "FS-2/2024"}, Rejestry().Rows.Cast(Of DataRow).Select(Function(r) r("VaN_Dokument")).ToArray)
        Assert.AreEqual({102}, Tabela_Select("JK_XL2OPT_VAT_TraNagID", "JK_XL2OPT_VAT", "", "1", False, 0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray)
    End Sub

    <Test()> Public Sub Import_Stawek_VAT_W_Kazdej_Postaci()
        Rejestr_Zapisz("STAWKA_VAT", "Stawka", False)
        Rejestr_Zapisz("Status_VAT", "BRAK", False)
        Wczytaj()
        ' The Stawka column, named by STAWKA_VAT, is added to the loaded _DataTable with five
        ' spellings: 0.23, 23 and "23%" give rate 23 with flag 2, "NP" gives 0 with flag 4 and
        ' "ZW" gives 0 with flag 1.
        _DataTable.Columns.Add("Stawka", GetType(Object))
        For i As Integer = 0 To 4
            _DataTable.Rows(i)("Stawka") = {0.23, 23, "23%", "NP", "ZW"}(i)
        Next
        Importuj()
        Dim _DT As DataTable = Rejestry()
        Assert.AreEqual({23.0, 23.0, 23.0, 0.0, 0.0}, _DT.Rows.Cast(Of DataRow).Select(Function(r) r("VaT_Stawka")).ToArray)
        Assert.AreEqual({2, 2, 2, 4, 1}, _DT.Rows.Cast(Of DataRow).Select(Function(r) r("VaT_Flaga")).ToArray)
    End Sub

    <Test()> Public Sub Bledy_Tabel_Ida_Do_Statusu_I_Logu()
        ' A query on a table that does not exist is expected to give Nothing rather than throw,
        ' and to leave a status message starting with "Błąd!" that names the table; LOG.txt beside
        ' the test assembly is expected to name it too.
        Assert.IsNull(Tabela_Select("*", "Brak_Tabeli", "", "", False, 0))
        StringAssert.StartsWith("Błąd!", Form_Status_Ostatni_Komunikat)
        StringAssert.Contains("Brak_Tabeli", Form_Status_Ostatni_Komunikat)
        Assert.IsNull(Tabela_SelectXL("*", "Brak_TabeliXL", "", "", False))
        StringAssert.Contains("Brak_TabeliXL", Form_Status_Ostatni_Komunikat)
        StringAssert.Contains("Brak_TabeliXL", IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOG.txt")))
    End Sub
End Class
