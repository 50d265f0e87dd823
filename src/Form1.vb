' Loads source transaction rows into a grid, groups consecutive rows into VAT register headers
' with one element per row, and saves each header through a CDNBase session. The constructor
' registers configuration keys with their defaults, checks both connections and creates the
' tracking table and view when they are missing. Form1_Load binds the grid and the currency-rate
' list. Button_WczytajArkusz_Click fills _DataTable, and Zapisz_Do_Optimy passes it to Dodaj_Vat
' only after LogowanieAutomatyczne returns True; Dodaj_Vat ends by calling Wylogowanie. Every
' header that is saved or fails on save is counted in JK_XL2OPT_VAT by its TrN_GIDNumer, and the
' next load uses that table to pick transferred or untransferred documents.
Imports JK_Bibliotekax_3_5

Partial Public Class Form1
    Inherits JK_Bibliotekax_3_5.Form_Pusta


    Public GenerujDokumenty_BLAD As Boolean = False
    Public Form_Status As JK_Bibliotekax_3_5.Form_Status = Nothing
    Public JK_Progres As New JK_Bibliotekax_3_5.JK_Progres()
    ''' <summary>
    ''' Starts as True and is set to False in Form1_Load just before the currency combo box gets its
    ''' data source.
    ''' </summary>
    Public _load As Boolean = True
    ''' <summary>
    ''' Sets up the status bar, records the demo flag that later caps the load at five rows and is
    ''' shown in the transfer message, fills the currency-rate combo box, and binds the designer
    ''' grid columns to result columns by name.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        JK_Status_Bar.Visible = True
        TSL_Status.TextAlign = ContentAlignment.MiddleLeft
        TSL_Status.DisplayStyle = ToolStripItemDisplayStyle.Text
        TSL_Status.Font = New Font("Arial", 8)

        _Czy_Wersja_Demo = JK_Czy_Demo()

        ' Stores under Parametry2 a value built from the current time text with 12345 appended and
        ' passed through JK_Kr twice.
        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False) 'zapis parametrów do rejestru

        Me.Text = "XL 2 OPT VAT [" + _Licencja_Wersja + " ver." + My.Application.Info.Version.ToString + "]"
        _load = False
        ' Lists only active rate types and leaves out the '<-->' and '<NIE>' symbols. '<-->' is
        ' the symbol Dodaj_Vat uses in place of the selected one when CheckBox_Kurs_Reczny is
        ' checked.
        ComboBox_Waluta.DataSource = Tabela_Select("WKu_Symbol, '[' + WKu_Symbol + '] ' + WKu_Nazwa as WKu_Nazwa", "cdn.WalKursy", "WKu_NieAktywny=0 and WKu_Symbol<>'<-->' and WKu_Symbol <> '<NIE>'", "'[' + WKu_Symbol + '] ' + WKu_Nazwa", True, 0)
        ComboBox_Waluta.DisplayMember = "WKu_Nazwa"
        ' Dodaj_Vat reads the selected WKu_Symbol through SelectedValue when it sets the rate type
        ' of foreign-currency headers.
        ComboBox_Waluta.ValueMember = "WKu_Symbol"
        TSL_Status.Visible = True
        TSL_Status.Text = ""

        ' The bindings only take effect because the load sets AutoGenerateColumns to False before
        ' it binds _DataTable, so the grid shows just these designer columns.
        DGV.Columns("DGV_Akronim").DataPropertyName = "Akronim"
        DGV.Columns("DGV_NIP").DataPropertyName = "Nip"
        DGV.Columns("DGV_Dokument").DataPropertyName = "Dokument"
        ' The Netto and VAT columns bind to the column names stored under the NettoSys and VATSys
        ' registry keys. Any dot in a stored name becomes '#' before binding.
        DGV.Columns("DGV_Netto").DataPropertyName = JK_Rejestry.Rejestr_Odczytaj("NettoSys", False).ToString.Replace(".", "#")
        DGV.Columns("DGV_VAT").DataPropertyName = JK_Rejestry.Rejestr_Odczytaj("VATSys", False).ToString.Replace(".", "#")
        DGV.Columns("DGV_Konto").DataPropertyName = "Konto"
        DGV.Columns("DGV_DATA").DataPropertyName = "DataDok"
    End Sub


    ''' <summary>
    ''' Turns the loaded rows into VAT registers in Optima. Needs the login made by
    ''' LogowanieAutomatyczne and logs out at the end, also when no rows are loaded.
    ''' </summary>
    Public Sub Dodaj_Vat()

        ' These two hold the Akronim and document name of the header that is currently open. They
        ' are the group key compared with each new row.
        Dim _akronim As String
        Dim _dokument As String

        ' With no loaded rows nothing is built or saved, but Wylogowanie still runs at the end.
        If _DataTable.Rows.Count > 0 Then

            ' In demo mode the count message gets the same '#C' prefix that the error messages
            ' below use.
            Form_Status_Dodaj_Opis(IIf(_Czy_Wersja_Demo, "#C", "") + "Liczba dokumentów do przeniesienia: " + _DataTable.Rows.Count.ToString + IIf(_Czy_Wersja_Demo, " - wersja DEMO przenosi max 5 dokumentów.", ""))

            ' Ten asterisks act as a starting key that a real Akronim normally does not equal, so
            ' the first row with a customer opens the first header.
            _akronim = "**********"
            _dokument = ""

            ' This is only a placeholder. Each new header replaces it through AddNew, and only the
            ' header built since the last save is checked and saved.
            Dim vat As New CDNRVAT.VATClass
            ' True while a header has been created in the current session but not yet saved or
            ' discarded.
            Dim nowy_zapis As Boolean = False
            ' The source header number of the open VAT header. It is the key of the JK_XL2OPT_VAT
            ' row that is counted after the save attempt.
            Dim _TrN_GIDNumer As Integer
            Sesja = Login.CreateSession()
            _TrN_GIDNumer = 0
            ' Each row has its own Try, so an error on one row is logged and the loop continues. A
            ' header that is already open stays open, and later rows with the same key still add
            ' elements to it.
            For Each R As DataRow In _DataTable.Rows
                Try

                    Dim Kontrahent As CDNHeal.Kontrahent
                    ' Concatenating with an empty string turns a DBNull document into an empty
                    ' name rather than an error.
                    Dim _dokument_n As String = R("Dokument") & ""

                    Form_Status_Dodaj_Opis("Generuję zapisy vat dla: " & R.Item("Akronim") & " Nr dokumentu: " & _dokument_n)
                    TSL_Status.Text = "Generuję zapisy vat dla: " & R.Item("Akronim") & vbCrLf & " Nr dokumentu: " & _dokument_n
                    TS_Lewy.Refresh()
                    ' DoEvents lets the status text repaint during a long transfer, because the
                    ' loop runs on the UI thread.
                    My.Application.DoEvents()


                    ' When Oddaj_KNT returns Nothing, the row adds no header or element and does
                    ' not change the group key, so the next row is still compared with the
                    ' previously open header.
                    Kontrahent = Oddaj_KNT(R)
                    If Not IsNothing(Kontrahent) Then


                        ' A new VAT header begins only when this row's Akronim or document name
                        ' differs from the previous row's. Otherwise the row becomes one more
                        ' element of the header already open. Rows of one header must therefore
                        ' be adjacent.
                        If _akronim <> R.Item("Akronim") Or _dokument_n <> _dokument Then


                            '----------------------------------
                            'zapisywanie zapisu do bazy
                            If nowy_zapis = True Then

                                ' An empty result means no duplicates, which lets the save go
                                ' ahead. It also stays empty when the check is switched off.
                                Dim DuplikatNumerow As String = ""


                                If __SprawdzDuplikatVATEx.Trim.ToUpper = "TAK" Then
                                    ' A non-empty result is placed inside an IN (...) filter on
                                    ' VaN_VaNID below, so it is used as a comma-separated list of
                                    ' existing header ids.
                                    DuplikatNumerow = vat.SprawdzDuplikatVATEx(0)
                                End If

                                If DuplikatNumerow = "" Then
                                    Try
                                        ' Save commits everything created in this session since
                                        ' CreateSession, which is the open header and all its
                                        ' elements.
                                        Sesja.Save()


                                        ' Doubling apostrophes keeps the last status message valid
                                        ' inside the N'...' literal; for example O'Neil becomes
                                        ' O''Neil. When the update reports False, a new tracking
                                        ' row starts the count at 1 with the current server date.
                                        If Tabela_WykonajPolecenie("update JK_XL2OPT_VAT set JK_XL2OPT_VAT_ILE = JK_XL2OPT_VAT_ILE +1, JK_XL2OPT_VAT_OPIS = N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "' where JK_XL2OPT_VAT_TraNagID = " + _TrN_GIDNumer.ToString, False, 0) = False Then
                                            Dim _Wartosc As String = _TrN_GIDNumer.ToString + ",1,getdate(),N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "'"
                                            Tabela_Insert("JK_XL2OPT_VAT", "JK_XL2OPT_VAT_TraNagID, JK_XL2OPT_VAT_ILE, JK_XL2OPT_VAT_DATA, JK_XL2OPT_VAT_OPIS", _Wartosc, "JK_XL2OPT_VAT_ID", "JK_XL2OPT_VAT_ID", False, 0)
                                        End If
                                    Catch ex As Exception

                                        ' A failed save is still written to JK_XL2OPT_VAT, with
                                        ' the error as its message. The load's tracked/untracked
                                        ' filters therefore treat this document as already
                                        ' tracked.
                                        If Not IsNothing(ex.InnerException) Then
                                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! (Sesja.Save) " + vbCrLf + ex.Message + vbCrLf + ex.InnerException.Message)
                                        Else
                                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! (Sesja.Save) " + vbCrLf + ex.Message)
                                        End If


                                        If Tabela_WykonajPolecenie("update JK_XL2OPT_VAT set JK_XL2OPT_VAT_ILE = JK_XL2OPT_VAT_ILE +1, JK_XL2OPT_VAT_OPIS = N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "' where JK_XL2OPT_VAT_TraNagID = " + _TrN_GIDNumer.ToString, False, 0) = False Then
                                            Dim _Wartosc As String = _TrN_GIDNumer.ToString + ",1,getdate(),N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "'"
                                            Tabela_Insert("JK_XL2OPT_VAT", "JK_XL2OPT_VAT_TraNagID, JK_XL2OPT_VAT_ILE, JK_XL2OPT_VAT_DATA, JK_XL2OPT_VAT_OPIS", _Wartosc, "JK_XL2OPT_VAT_ID", "JK_XL2OPT_VAT_ID", False, 0)
                                        End If

                                    End Try

                                Else


                                    ' When duplicates are found, nothing is saved and no tracking
                                    ' row is written. The unsaved header is dropped when the
                                    ' session is replaced below.
                                    Dim _DT As DataTable = Tabela_Select("VaN_Lp, VaN_Dokument", "cdn.VatNag", "VaN_VaNID in (" + DuplikatNumerow + ")", "", False, 0)
                                    Dim Dokumenty As String = ""

                                    For Each rr As DataRow In _DT.Rows

                                        ' Each duplicate adds its Lp and document followed by " ,
                                        ' ". Two matches give "Lp VAT2: 4 dokument: A , Lp VAT2: 9
                                        ' dokument: B , ".
                                        Dokumenty = Dokumenty + "Lp VAT2: " + rr.Item("VaN_Lp").ToString.Trim + " dokument: " & rr("VaN_Dokument").Trim
                                        Dokumenty += " , "

                                    Next

                                    ' vat still refers to the unsaved header here, so its document
                                    ' name is the one reported.
                                    Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - (" + vat.Dokument + ") duplikacja z dokumentem(ami): " + Dokumenty)


                                End If

                                ' After every outcome of the duplicate check, a new session is
                                ' created and the next header is built in it.
                                Sesja = Login.CreateSession()
                                nowy_zapis = False
                            End If
                            '----------------------------------

                            _akronim = R.Item("Akronim")
                            ' The new key is stored before the header fields are set. If a later
                            ' step of this row throws, the following rows with the same key still
                            ' join this header.
                            _dokument = _dokument_n
                            ' Read from the CDN.TraNag.* columns that the load selects; it is
                            ' written to the tracking table when this header is saved.
                            _TrN_GIDNumer = R.Item("TrN_GIDNumer")


                            nowy_zapis = True

                            'Zakladanie zapisow VAT
                            vat = Sesja.CreateObject("CDN.RejestryVat").AddNew()

                            ' Settings are compared trimmed and upper-cased throughout. "TAK"
                            ' switches an option on, and "BRAK" switches a mapped column off.
                            If __JPK_FA.Trim.ToUpper = "TAK" Then
                                vat.JPK_FA = 1
                            Else
                                vat.JPK_FA = 0
                            End If

                            vat.Dokument = R("Dokument") & ""
                            ' TrN_VatTyp is copied as the header type. The value 2 selects the
                            ' sales register, and any other value selects purchases.
                            vat.Typ = R.Item("TrN_VatTyp")
                            If R.Item("TrN_VatTyp") = 2 Then
                                vat.Rejestr = "Sprzedaż"
                            Else
                                vat.Rejestr = "Zakup"
                            End If
                            vat.Podmiot = Kontrahent
                            vat.NipE = Kontrahent.NipE

                            ' "BRAK" skips both the payment form and the due date. A value
                            ' starting with '@' is a fixed form name, so "@abc" looks up
                            ' FPl_Nazwa='abc'. Any other value names a row column whose content is
                            ' looked up.
                            If __Forma_Platnosci.Trim.ToUpper <> "BRAK" Then
                                If Mid(__Forma_Platnosci.Trim.ToUpper, 1, 1) = "@" Then
                                    vat.FormaPlatnosci = Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" + Replace(Mid(__Forma_Platnosci, 2), "'", "''") + "'")
                                Else
                                    vat.FormaPlatnosci = Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & Replace(R(__Forma_Platnosci) & "", "'", "''") & "'")
                                End If

                                If __Termin.Trim.ToUpper <> "BRAK" Then
                                    ' Termin holds a day count from 1800-12-28, so a cell value of
                                    ' 1 gives 1800-12-29. It is set only when the payment-form
                                    ' setting is not BRAK.
                                    vat.Termin = DateAdd(DateInterval.Day, R(__Termin), CDate("1800-12-28"))
                                End If
                            End If

                            ' For sales, DataZap and DataWys both come from the issue-date column
                            ' and DataOpe comes from the sale date. An empty cell leaves that
                            ' field at the value AddNew gave it.
                            If R.Item("TrN_VatTyp") = 2 Then 'sprzedaż


                                If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                    If R(__Data_wystawienia) & "" <> "" Then
                                        vat.DataZap = DateAdd(DateInterval.Day, R(__Data_wystawienia), CDate("1800-12-28"))
                                    End If
                                End If


                                If __Data_sprzedazy.Trim.ToUpper <> "BRAK" Then
                                    If R(__Data_sprzedazy) & "" <> "" Then
                                        vat.DataOpe = DateAdd(DateInterval.Day, R(__Data_sprzedazy), CDate("1800-12-28"))
                                    End If
                                End If

                                If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                    If R(__Data_wystawienia) & "" <> "" Then
                                        vat.DataWys = DateAdd(DateInterval.Day, R(__Data_wystawienia), CDate("1800-12-28"))
                                    End If
                                End If

                            Else
                                ' For purchases, a checked CheckBox2 replaces the receipt-date
                                ' column with the picker date as yyyy-MM-dd text for every header.
                                If CheckBox2.Checked = True Then
                                    vat.DataZap = Format(DateTimePicker1.Value, "yyyy-MM-dd")
                                Else
                                    If __Data_wplywu.Trim.ToUpper <> "BRAK" Then
                                        If R(__Data_wplywu) & "" <> "" Then
                                            vat.DataZap = DateAdd(DateInterval.Day, R(__Data_wplywu), CDate("1800-12-28"))
                                        End If
                                    End If
                                End If
                                ' The purchase date fills DataOpe, and the issue date fills
                                ' DataWys as it does for sales.
                                If __Data_zakupu.Trim.ToUpper <> "BRAK" Then
                                    If R(__Data_zakupu) & "" <> "" Then
                                        vat.DataOpe = DateAdd(DateInterval.Day, R(__Data_zakupu), CDate("1800-12-28"))
                                    End If
                                End If
                                If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                    If R(__Data_wystawienia) & "" <> "" Then
                                        vat.DataWys = DateAdd(DateInterval.Day, R(__Data_wystawienia), CDate("1800-12-28"))
                                    End If
                                End If

                            End If


                            If __Sposob_rozliczenia.Trim.ToUpper <> "BRAK" Then
                                ' DBNull becomes an empty string here, which matches no mapping
                                ' code and no case, so Export keeps its default.
                                Dim sposob As String = R.Item(__Sposob_rozliczenia).ToString.ToUpper & ""

                                ' The first mapping entry whose code equals the upper-cased value
                                ' gives its name. The result must equal one of the names below
                                ' exactly, otherwise Export is left as it was.
                                For Each s As Object In __Sposob_rozliczenia_Mapowanie
                                    If sposob = s(0).ToString.Trim.ToUpper Then sposob = s(1).ToString.Trim.ToUpper : Exit For
                                Next

                                ' Case labels are trimmed and upper-cased in the same way as the
                                ' mapped name, so matching ignores case. A raw value that already
                                ' is one of these names, such as "krajowa", also matches without a
                                ' mapping entry and gives 0.
                                Select Case sposob
                                    Case "krajowa".Trim.ToUpper
                                        vat.Export = 0
                                    Case "eksport/import".Trim.ToUpper, "Spoza obszaru UE".Trim.ToUpper
                                        vat.Export = 1
                                    Case "eksport - zwrot VAT".Trim.ToUpper
                                        vat.Export = 2
                                    Case "dostawa/nabycie wewnątrzwspólnotowa".Trim.ToUpper, "Z obszaru UE".Trim.ToUpper
                                        vat.Export = 3
                                    Case "dostawa/nabycie wewnątrzunijna trójstrona".Trim.ToUpper
                                        vat.Export = 4
                                    Case "krajowa - podatnikiem jest nabywca".Trim.ToUpper
                                        vat.Export = 5
                                    Case "dostawa poza terytorium kraju".Trim.ToUpper
                                        vat.Export = 6
                                    Case "poza terytorium kraju (stawka NP)".Trim.ToUpper
                                        vat.Export = 7
                                End Select

                            End If

                            ' The comparison is exact and case-sensitive. An empty currency cell
                            ' is not "PLN", so it enters this block and looks up an empty symbol.
                            If __Waluta.Trim.ToUpper <> "BRAK" Then
                                If R(__Waluta) & "" <> "PLN" Then

                                    Dim waluta As CDNHeal.Waluta = Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & Replace(R(__Waluta) & "", "'", "''") & "'")
                                    vat.Waluta = waluta
                                    vat.WalutaDoVAT = waluta
                                    ' The invoice and its VAT part get the same rate type: '<-->'
                                    ' when the manual-rate box is checked, otherwise the symbol
                                    ' selected in the combo box.
                                    Dim typKursuWaluty As Object = Sesja.CreateObject("CDN.TypyKursowWalut").Item("WKu_Symbol='" & Replace(IIf(CheckBox_Kurs_Reczny.Checked, "<-->", ComboBox_Waluta.SelectedValue.ToString.Trim) & "", "'", "''") & "'")
                                    vat.TypKursuWaluty = typKursuWaluty
                                    vat.TypKursuWalutyDoVAT = typKursuWaluty

                                    ' When the row's flag is TAK, the VAT part is kept in PLN
                                    ' while the document itself stays in the foreign currency.
                                    If __PLATNOSC_VAT_W_PLN.Trim.ToUpper <> "BRAK" And __Waluta.Trim.ToUpper <> "BRAK" Then
                                        If ((R(__PLATNOSC_VAT_W_PLN).ToString.ToUpper & "") = "TAK") And ((R(__Waluta).ToString.ToUpper & "") <> "PLN") Then
                                            Dim waluta_PLN As CDNHeal.Waluta = Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='PLN'")
                                            vat.WalutaDoVAT = waluta_PLN
                                        End If
                                    End If

                                    ' A recalculation runs after the currencies are set and again
                                    ' after the rate date and rate, so each step sees the values
                                    ' set before it.
                                    vat.PrzeliczPoZmianieWaluty("Waluta")

                                    ' Without a manual rate, DataKur is taken only from its
                                    ' configured column; when that column is BRAK, the rate date
                                    ' is left as it is.
                                    If CheckBox_Kurs_Reczny.Checked = False Then
                                        If __DataKur.Trim.ToUpper <> "BRAK" Then
                                            If JK_Null(R(__DataKur), "").ToString.Trim <> "" Then
                                                vat.DataKur = R(__DataKur) & ""
                                            End If
                                        End If
                                    Else
                                        If __DataKur.Trim.ToUpper <> "BRAK" Then
                                            If JK_Null(R(__DataKur), "").ToString.Trim <> "" Then
                                                vat.DataKur = R(__DataKur) & ""
                                            End If
                                        Else


                                            ' A missing date keeps the current time. Because the
                                            ' minimum is taken, such a date only decides the
                                            ' result when every other date is missing or later
                                            ' than now.
                                            Dim dataWystawienia As Date = Now
                                            Dim dataSprzedazy As Date = Now
                                            Dim dataWpływu As Date = Now


                                            If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                                If R(__Data_wystawienia) & "" <> "" Then
                                                    dataWystawienia = DateAdd(DateInterval.Day, R(__Data_wystawienia), CDate("1800-12-28"))
                                                End If
                                            End If


                                            ' For purchase rows, the purchase-date column fills
                                            ' the same variable that holds the sale date for sales
                                            ' rows.
                                            If R.Item("TrN_VatTyp") = 2 Then
                                                If __Data_sprzedazy.Trim.ToUpper <> "BRAK" Then
                                                    If R(__Data_sprzedazy) & "" <> "" Then
                                                        dataSprzedazy = DateAdd(DateInterval.Day, R(__Data_sprzedazy), CDate("1800-12-28"))
                                                    End If
                                                End If
                                            Else
                                                If __Data_zakupu.Trim.ToUpper <> "BRAK" Then
                                                    If R(__Data_zakupu) & "" <> "" Then
                                                        dataSprzedazy = DateAdd(DateInterval.Day, R(__Data_zakupu), CDate("1800-12-28"))
                                                    End If
                                                End If
                                            End If

                                            If __Data_wplywu.Trim.ToUpper <> "BRAK" Then
                                                If R(__Data_wplywu) & "" <> "" Then
                                                    dataWpływu = DateAdd(DateInterval.Day, R(__Data_wplywu), CDate("1800-12-28"))
                                                End If
                                            End If

                                            ' The rate date is the earliest of the issue, sale or
                                            ' purchase, and receipt dates. For example, issue day
                                            ' 10, purchase day 8 and receipt missing give day 8.
                                            ' Like the fields set earlier, these columns are
                                            ' read as day counts from 1800-12-28.
                                            vat.DataKur = JK_MIN(dataWystawienia, JK_MIN(dataSprzedazy, dataWpływu))
                                        End If


                                        ' The rate itself is copied from the row only in manual
                                        ' mode, and only when a KursL column is configured.
                                        If __KursL.Trim.ToUpper <> "BRAK" Then
                                            vat.KursL = R(__KursL) & ""
                                        Else

                                        End If
                                    End If

                                    ' The second call recalculates the amounts with the rate date
                                    ' and rate that were just set.
                                    vat.PrzeliczPoZmianieWaluty("Waluta")

                                End If
                            End If

                            If R.Item("TrN_VatTyp") = 2 Then 'sprzedaż

                                ' The per-row column setting takes precedence, and the _stala
                                ' setting is used only when the column setting is BRAK. The _stala
                                ' value is still used as a column name to read from the row.
                                If __Kategoria_P.Trim.ToUpper <> "BRAK" Then


                                    Try
                                        ' The category is looked up by general code first, and by
                                        ' detailed code when that lookup throws. If both fail,
                                        ' only a '#P' message is logged, the category stays unset
                                        ' and the header continues.
                                        Dim kategoria1 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodOgolny='" & Replace(R(__Kategoria_P) & "", "'", "''") & "'")
                                        vat.Kategoria = kategoria1
                                    Catch ex As Exception
                                        Try
                                            Dim kategoria2 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & Replace(R(__Kategoria_P) & "", "'", "''") & "'")
                                            vat.Kategoria = kategoria2
                                        Catch ex2 As Exception
                                            Form_Status_Dodaj_Opis("#PBrak kategorii: " & R(__Kategoria_P) & vbCrLf & ex2.Message)
                                        End Try

                                    End Try

                                Else
                                    If __Kategoria_P_stala.Trim.ToUpper <> "BRAK" Then


                                        Try
                                            Dim kategoria1 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodOgolny='" & Replace(R(__Kategoria_P_stala) & "", "'", "''") & "'")
                                            vat.Kategoria = kategoria1
                                        Catch ex As Exception
                                            Try
                                                Dim kategoria2 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & Replace(R(__Kategoria_P_stala) & "", "'", "''") & "'")
                                                vat.Kategoria = kategoria2
                                            Catch ex2 As Exception
                                                Form_Status_Dodaj_Opis("#PBrak kategorii: " & R(__Kategoria_P_stala) & vbCrLf & ex2.Message)
                                            End Try

                                        End Try
                                    End If
                                End If
                            Else
                                If __Kategoria_K.Trim.ToUpper <> "BRAK" Then

                                    Try
                                        Dim kategoria1 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodOgolny='" & Replace(R(__Kategoria_K) & "", "'", "''") & "'")
                                        vat.Kategoria = kategoria1
                                    Catch ex As Exception
                                        Try
                                            Dim kategoria2 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & Replace(R(__Kategoria_K) & "", "'", "''") & "'")
                                            vat.Kategoria = kategoria2
                                        Catch ex2 As Exception
                                            Form_Status_Dodaj_Opis("#PBrak kategorii: " & R(__Kategoria_K) & vbCrLf & ex2.Message)
                                        End Try

                                    End Try

                                Else
                                    If __Kategoria_K_stala.Trim.ToUpper <> "BRAK" Then


                                        Try
                                            Dim kategoria1 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodOgolny='" & Replace(R(__Kategoria_K_stala) & "", "'", "''") & "'")
                                            vat.Kategoria = kategoria1
                                        Catch ex As Exception
                                            Try
                                                Dim kategoria2 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & Replace(R(__Kategoria_K_stala) & "", "'", "''") & "'")
                                                vat.Kategoria = kategoria2
                                            Catch ex2 As Exception
                                                Form_Status_Dodaj_Opis("#PBrak kategorii: " & R(__Kategoria_K_stala) & vbCrLf & ex2.Message)
                                            End Try

                                        End Try
                                    End If
                                End If
                            End If

                            If __Opis.Trim.ToUpper <> "BRAK" Then
                                vat.KategoriaOpis = R(__Opis) & ""
                            End If

                            ' Only TAK sets the flag to 1. Any other value leaves
                            ' KursDoKsiegowania as AddNew left it.
                            If __Inny_kurs_do_księgowania.Trim.ToUpper <> "BRAK" Then
                                If R(__Inny_kurs_do_księgowania).ToString.ToUpper & "" = "TAK" Then
                                    vat.KursDoKsiegowania = 1
                                End If
                            End If

                            If __Korekta.Trim.ToUpper <> "BRAK" Then
                                vat.Korekta = IIf(R(__Korekta).ToString.ToUpper & "" = "TAK", 1, 0)
                            End If
                            ' This block runs after the Korekta flag, so when both are configured
                            ' the number decides. A Korekta of TAK with an empty number ends as 0.
                            If __Korekta_Numer.Trim.ToUpper <> "BRAK" Then
                                vat.Korekta = IIf(R(__Korekta_Numer).ToString.ToUpper & "" <> "", 1, 0)
                                vat.KorektaDo = R(__Korekta_Numer).ToString.ToUpper & ""
                            End If


                        Else
                            'nie nowy zapis
                        End If

                        ' Every row with a customer adds one element, including the row that
                        ' opened the header.
                        Dim el As CDNRVAT.VATElement
                        el = vat.Elementy.AddNew
                        ' The element categories use the same general-code-then-detailed-code
                        ' lookup as the header; a failure is only logged.
                        If __Kategoria_POS.Trim.ToUpper <> "BRAK" Then
                            Try
                                Dim kategoria1 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodOgolny='" & Replace(R(__Kategoria_POS) & "", "'", "''") & "'")
                                el.Kategoria = kategoria1
                            Catch ex As Exception
                                Try
                                    Dim kategoria2 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & Replace(R(__Kategoria_POS) & "", "'", "''") & "'")
                                    el.Kategoria = kategoria2
                                Catch ex2 As Exception
                                    Form_Status_Dodaj_Opis("#PBrak kategorii: " & R(__Kategoria_POS) & vbCrLf & ex2.Message)
                                End Try

                            End Try
                        End If
                        If __Kategoria_POS2.Trim.ToUpper <> "BRAK" Then
                            Try
                                Dim kategoria1 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodOgolny='" & Replace(R(__Kategoria_POS2) & "", "'", "''") & "'")
                                el.Kategoria2 = kategoria1
                            Catch ex As Exception
                                Try
                                    Dim kategoria2 As CDNHeal.Kategoria = Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & Replace(R(__Kategoria_POS2) & "", "'", "''") & "'")
                                    el.Kategoria2 = kategoria2
                                Catch ex2 As Exception
                                    Form_Status_Dodaj_Opis("#PBrak kategorii: " & R(__Kategoria_POS2) & vbCrLf & ex2.Message)
                                End Try

                            End Try
                        End If

                        If __STAWKA_VAT.Trim.ToUpper <> "BRAK" Then
                            ' "NP" and "ZW" both give a zero rate and differ only in Flaga.
                            ' Matching is case-sensitive after trimming.
                            If R(__STAWKA_VAT).ToString.Trim = "NP" Or R(__STAWKA_VAT).ToString.Trim = "ZW" Then
                                If R(__STAWKA_VAT).ToString.Trim = "NP" Then
                                    el.Stawka = 0
                                    el.Flaga = 4
                                Else
                                    el.Stawka = 0
                                    el.Flaga = 1
                                End If

                            Else
                                Try
                                    ' A value below 1 is a fraction, so 0.23 becomes 23 and 0
                                    ' stays 0. "23%" cannot be compared with 1 and throws, so the
                                    ' catch strips '%' and gives 23.
                                    If R(__STAWKA_VAT) < 1 Then
                                        el.Stawka = (R(__STAWKA_VAT) & "") * 100 '22% == 0.22
                                    Else
                                        el.Stawka = CDbl((R(__STAWKA_VAT) & "").ToString.Replace("%", ""))
                                    End If
                                Catch ex As Exception
                                    el.Stawka = CDbl((R(__STAWKA_VAT) & "").ToString.Replace("%", ""))
                                End Try
                            End If

                        End If

                        ' This runs after the rate, so a configured status overrides the Flaga set
                        ' for NP or ZW. For example, NP with status "0" ends with Flaga 1. Any
                        ' other value leaves Flaga unchanged.
                        If __Status_VAT.Trim.ToUpper <> "BRAK" Then
                            Select Case R(__Status_VAT).ToString.ToUpper & ""
                                Case "0"
                                    el.Flaga = 1
                                Case "1"
                                    el.Flaga = 2
                                Case "2"
                                    el.Flaga = 4
                            End Select
                        End If

                        ' Sales rows read the proportion setting as text and purchase rows read
                        ' numeric codes. Values not listed leave Odliczenia unchanged.
                        If R.Item("TrN_VatTyp") = 2 Then 'sprzedaż
                            If __UWZ_W_PROPORCJI.Trim.ToUpper <> "BRAK" Then
                                Select Case R(__UWZ_W_PROPORCJI).ToString.ToUpper & ""
                                    Case "UWZGLĘDNIAJ"
                                        el.Odliczenia = 1
                                    Case "NIE UWZGLĘDNIAJ"
                                        el.Odliczenia = 0
                                    Case "TYLKO W MIANOWNIKU"
                                        el.Odliczenia = 2
                                End Select
                            End If
                        Else
                            If __ODLICZENIA_VAT.Trim.ToUpper <> "BRAK" Then
                                Select Case R(__ODLICZENIA_VAT).ToString.ToUpper & ""
                                    Case "1"
                                        el.Odliczenia = 1
                                    Case "2"
                                        el.Odliczenia = 0
                                    Case "3"
                                        el.Odliczenia = 2
                                End Select
                            End If

                            ' Codes 1 to 3 and 7 keep their numbers, while 4, 5 and 6 are moved: 5
                            ' gives 4, 6 gives 5 and 4 gives 6.
                            If __Rodzaj_zakupu.Trim.ToUpper <> "BRAK" Then
                                Select Case R(__Rodzaj_zakupu).ToString
                                    Case "1"
                                        el.RodzajZakupu = 1
                                    Case "2"
                                        el.RodzajZakupu = 2
                                    Case "3"
                                        el.RodzajZakupu = 3
                                    Case "5"
                                        el.RodzajZakupu = 4
                                    Case "6"
                                        el.RodzajZakupu = 5
                                    Case "4"
                                        el.RodzajZakupu = 6
                                    Case "7"
                                        el.RodzajZakupu = 7
                                End Select
                            End If
                        End If

                        ' Document-currency amounts are copied for every element. System-currency
                        ' amounts are copied only for non-PLN rows, using the same currency check
                        ' as the header.
                        If __NETTOWal.Trim.ToUpper <> "BRAK" Then
                            el.Netto = R(__NETTOWal) & ""
                        End If
                        If __VATWal.Trim.ToUpper <> "BRAK" Then
                            el.VAT = R(__VATWal) & ""
                        End If

                        If __Waluta.Trim.ToUpper <> "BRAK" Then
                            If R(__Waluta) & "" <> "PLN" Then
                                If __NettoSys.Trim.ToUpper <> "BRAK" Then
                                    el.NettoSys = R(__NettoSys) & ""
                                End If
                                If __NettoSysDoVAT.Trim.ToUpper <> "BRAK" Then
                                    el.NettoSysDoVAT = R(__NettoSysDoVAT) & ""
                                End If
                                If __VATSys.Trim.ToUpper <> "BRAK" Then
                                    el.VATSys = R(__VATSys) & ""
                                End If
                                If __VATSysDoVAT.Trim.ToUpper <> "BRAK" Then
                                    el.VATSysDoVAT = R(__VATSysDoVAT) & ""
                                End If
                            End If
                        End If

                    Else
                        'nie ma Kontrahenta
                    End If
                Catch ex As Exception
                    ' A row error is logged with its inner message when there is one. Any header
                    ' that is open is still saved later with the elements it already has.
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + vbCrLf + ex.Message + vbCrLf + ex.InnerException.Message)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + vbCrLf + ex.Message)
                    End If

                End Try
            Next


            '----------------------------------
            'zapisywanie zapisu do bazy
            If nowy_zapis = True Then

                ' Rows save the previous header only when a new key appears, so the last open
                ' header is saved here, or reported as a duplicate, with no new session
                ' afterwards.
                Dim DuplikatNumerow As String = ""


                If __SprawdzDuplikatVATEx.Trim.ToUpper = "TAK" Then
                    DuplikatNumerow = vat.SprawdzDuplikatVATEx(0)
                End If

                If DuplikatNumerow = "" Then

                    Try
                        Sesja.Save()


                        If Tabela_WykonajPolecenie("update JK_XL2OPT_VAT set JK_XL2OPT_VAT_ILE = JK_XL2OPT_VAT_ILE +1, JK_XL2OPT_VAT_OPIS = N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "' where JK_XL2OPT_VAT_TraNagID = " + _TrN_GIDNumer.ToString, False, 0) = False Then
                            Dim _Wartosc As String = _TrN_GIDNumer.ToString + ",1,getdate(),N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "'"
                            Tabela_Insert("JK_XL2OPT_VAT", "JK_XL2OPT_VAT_TraNagID, JK_XL2OPT_VAT_ILE, JK_XL2OPT_VAT_DATA, JK_XL2OPT_VAT_OPIS", _Wartosc, "JK_XL2OPT_VAT_ID", "JK_XL2OPT_VAT_ID", False, 0)
                        End If
                    Catch ex As Exception
                        ' Unlike the save inside the loop, this message carries only the outer
                        ' exception text.
                        Form_Status_Dodaj_Opis("#C" + ex.Message)


                        If Tabela_WykonajPolecenie("update JK_XL2OPT_VAT set JK_XL2OPT_VAT_ILE = JK_XL2OPT_VAT_ILE +1, JK_XL2OPT_VAT_OPIS = N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "' where JK_XL2OPT_VAT_TraNagID = " + _TrN_GIDNumer.ToString, False, 0) = False Then
                            Dim _Wartosc As String = _TrN_GIDNumer.ToString + ",1,getdate(),N'" + Replace(Form_Status_Ostatni_Komunikat, "'", "''") + "'"
                            Tabela_Insert("JK_XL2OPT_VAT", "JK_XL2OPT_VAT_TraNagID, JK_XL2OPT_VAT_ILE, JK_XL2OPT_VAT_DATA, JK_XL2OPT_VAT_OPIS", _Wartosc, "JK_XL2OPT_VAT_ID", "JK_XL2OPT_VAT_ID", False, 0)
                        End If
                    End Try

                Else

                    ' The same duplicate report is built as inside the loop, for the final header.
                    Dim _DT As DataTable = Tabela_Select("VaN_Lp, VaN_Dokument", "cdn.VatNag", "VaN_VaNID in (" + DuplikatNumerow + ")", "", False, 0)
                    Dim Dokumenty As String = ""

                    For Each rr As DataRow In _DT.Rows

                        Dokumenty = Dokumenty + "Lp VAT2: " + rr.Item("VaN_Lp").ToString.Trim + " dokument: " & rr("VaN_Dokument").Trim
                        Dokumenty += " , "

                    Next

                    Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - (" + vat.Dokument + ") duplikacja z dokumentem(ami): " + Dokumenty)


                End If
            End If
            '----------------------------------

            My.Application.DoEvents()
        End If
        ' Logout also runs when no rows were loaded, because the login always happens before
        ' Dodaj_Vat is called.
        Wylogowanie()
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    ''' <summary>
    ''' Returns True only when Login returns and HASPErrorDesc is blank; an exception is logged and
    ''' gives False. The database acronym loses every "CDN_" from position 1 onward, so "CDN_Firma"
    ''' becomes "Firma".
    ''' </summary>
    Public Function LogowanieAutomatyczne() As Boolean
        Dim wynik As Boolean = False
        Form_Status_Dodaj_Opis("Rozpoczynam logowanie do Optimy...")
        Try
            Dim _OPIEK As String
            Dim _Optima_Haslo As String
            Dim _Optima_Baza As String
            _OPIEK = JK_Rejestry.Rejestr_Odczytaj("Nakladka_Operator", False)
            _Optima_Haslo = JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Nakladka_Haslo", False), False, "")
            _Optima_Baza = Replace(JK_Rejestry.Rejestr_Odczytaj("Serwer_Baza_Akronim", False), "CDN_", "", 1)
            'Instancja Optima - start...
            Application = New CDNBase.Application
            JK_Rejestry.Rejestr_Odczytaj_Sciezka_Optima()
            ' The process current directory and the My.Computer view of it are both set to the
            ' stored application path before the lock and the login.
            Environment.CurrentDirectory = JK_Rejestry.Rejestr_Odczytaj_Sciezka_Optima()
            My.Computer.FileSystem.CurrentDirectory = JK_Rejestry.Rejestr_Odczytaj_Sciezka_Optima()

            ' Held until Wylogowanie calls UnlockApp, or released below when the licence is refused.
            Application.LockApp(513, 5000)

            ' The form-level Login is what Dodaj_Vat uses to create its sessions.
            Login = Application.Login(_OPIEK, _Optima_Haslo, _Optima_Baza)

            ' A non-empty licence error counts as a failure even though Login returned: the lock
            ' is released and False stops Zapisz_Do_Optimy from calling Dodaj_Vat.
            If Application.HASPErrorDesc.Trim <> "" Then
                Form_Status_Dodaj_Opis("#C" + Application.HASPErrorDesc.Trim)
                Application.UnlockApp()
            Else
                wynik = True
                Form_Status_Dodaj_Opis("Logowanie do Optimy poprawne.")
            End If
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd logowania do Optimy! " + vbCrLf + ex.Message)
        End Try

        Return wynik
    End Function

    ''' <summary>
    ''' Clears Login, releases the application lock and drops the application object. Any exception,
    ''' for example when the application object is already Nothing, is swallowed without the final
    ''' message.
    ''' </summary>
    Public Sub Wylogowanie()
        Form_Status_Dodaj_Opis("Rozpoczynam Wylogowanie z Optimy...")
        Try

            Login = Nothing
            Application.UnlockApp()
            Application = Nothing
            Form_Status_Dodaj_Opis("Wylogowano z Optimy.")

        Catch ex As Exception
        End Try


    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Zapisz_Do_Optimy()
    End Sub

    ''' <summary>
    ''' The registry is switched to the current-user hive before anything else. The configuration
    ''' list of {key, default} pairs is then built, and the connections and tables are checked. A
    ''' failed connection ends the process through End.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        JK_Rejestry.JK_Rejestry_CurrentUser = True
        InitializeComponent()

        'Parametry do wczytania z KONFIGURACJI
        DGV_Par_Dodatkowe = New ArrayList
        ' Defaults for the source-database connection that Ustal_ConnectionXL uses.
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_KomputerXL", "localhost"})
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_InstancjaXL", "optima"})
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_BazaXL", "CDN_XL"})
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_KonfiguracjaXL", "CDN_XL"})
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_Integrated_SecurityXL", "False"})
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_UserXL", "sa"})
        DGV_Par_Dodatkowe.Add(New String() {"Serwer_HasloXL", ""})


        DGV_Par_Dodatkowe.Add(New String() {"Dodawac KNT po NIP - Tak, po Akronimie - Nie", "Nie"})

        ' The load reads these two keys from the registry. The first becomes an IN list on
        ' TrN_GIDTyp, and an empty value stops the load. The second is split on commas into
        ' account prefixes.
        DGV_Par_Dodatkowe.Add(New String() {"Warunek dla TrN_GIDTyp", "2033,1521"})
        DGV_Par_Dodatkowe.Add(New String() {"Warunek dla Kont", "700,701,702"})

        ' The load matches only "1" to "4"; any other value keeps the Akronim,Dokument order.
        DGV_Par_Dodatkowe.Add(New String() {"Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK", "2"})

        DGV_Par_Dodatkowe.Add(New String() {"Waluta", "TrN_Waluta"})
        DGV_Par_Dodatkowe.Add(New String() {"Rejestr", "TrN_VatRejestr"})

        DGV_Par_Dodatkowe.Add(New String() {"Data_wystawienia", "TrN_Data2"})
        DGV_Par_Dodatkowe.Add(New String() {"Data_sprzedazy", "TrN_Data3"})
        DGV_Par_Dodatkowe.Add(New String() {"Data_wpływu", "CONVERT(char(4), TrN_VatRok) + '-' + CONVERT(char(2), TrN_VatMiesiac) + '-' + CONVERT(char(2), TrN_VatDzien)"})
        DGV_Par_Dodatkowe.Add(New String() {"Data_zakupu", "TrN_Data3"})


        DGV_Par_Dodatkowe.Add(New String() {"Termin", "TrN_Termin"})

        DGV_Par_Dodatkowe.Add(New String() {"Korekta", "TrN_VatKorekta"})
        DGV_Par_Dodatkowe.Add(New String() {"Korekta_Numer", "TrN_NrKorekty"})

        DGV_Par_Dodatkowe.Add(New String() {"ODLICZENIA_VAT", "TRV_OdliczeniaVat"})
        DGV_Par_Dodatkowe.Add(New String() {"STAWKA_VAT", "TRV_StawkaPod"})
        DGV_Par_Dodatkowe.Add(New String() {"Status_VAT", "TRV_FlagaVat"})
        DGV_Par_Dodatkowe.Add(New String() {"Rodzaj_zakupu", "TRV_RodzajZakupu"})

        DGV_Par_Dodatkowe.Add(New String() {"Forma_Platnosci", "TrN_FormaNazwa"})
        DGV_Par_Dodatkowe.Add(New String() {"KursL", "TrN_KursL"})

        DGV_Par_Dodatkowe.Add(New String() {"Sposob_rozliczenia", "TrN_ExpoNorm"})

        DGV_Par_Dodatkowe.Add(New String() {"Sposob_rozliczenia_Mapowanie", "1#krajowa;...#eksport/import;...#Spoza obszaru UE;...#eksport - zwrot VAT;10#dostawa/nabycie wewnątrzwspólnotowa;...#Z obszaru UE;12#dostawa/nabycie wewnątrzunijna trójstrona;...#krajowa - podatnikiem jest nabywca;...#dostawa poza terytorium kraju;...#poza terytorium kraju (stawka NP)"})

        ' A BRAK default switches the feature off through the BRAK checks in Dodaj_Vat until a
        ' column is configured.
        DGV_Par_Dodatkowe.Add(New String() {"Kategoria_P", "BRAK"})
        DGV_Par_Dodatkowe.Add(New String() {"Kategoria_K", "BRAK"})
        DGV_Par_Dodatkowe.Add(New String() {"Kategoria_P_stala", "BRAK"})
        DGV_Par_Dodatkowe.Add(New String() {"Kategoria_K_stala", "BRAK"})
        DGV_Par_Dodatkowe.Add(New String() {"Opis", "BRAK"})
        DGV_Par_Dodatkowe.Add(New String() {"PLATNOSC_VAT_W_PLN", "BRAK"})

        ' All amount columns default to the Netto and VAT result columns; the system-currency ones
        ' are used only for non-PLN rows.
        DGV_Par_Dodatkowe.Add(New String() {"NETTOWal", "Netto"})
        DGV_Par_Dodatkowe.Add(New String() {"NettoSys", "Netto"})
        DGV_Par_Dodatkowe.Add(New String() {"NettoSysDoVAT", "Netto"})
        DGV_Par_Dodatkowe.Add(New String() {"VATWal", "VAT"})
        DGV_Par_Dodatkowe.Add(New String() {"VATSys", "VAT"})
        DGV_Par_Dodatkowe.Add(New String() {"VATSysDoVAT", "VAT"})

        DGV_Par_Dodatkowe.Add(New String() {"Kategoria_POS", "Konto"})
        DGV_Par_Dodatkowe.Add(New String() {"Kategoria_POS2", "BRAK"})

        DGV_Par_Dodatkowe.Add(New String() {"Inny_kurs_do_księgowania", "BRAK"})
        DGV_Par_Dodatkowe.Add(New String() {"UWZ_W_PROPORCJI", "BRAK"})

        DGV_Par_Dodatkowe.Add(New String() {"DataKur", "BRAK"})

        ' Both default to Tak, which becomes TAK after the upper-casing in Dodaj_Vat and so
        ' switches JPK_FA and the duplicate check on.
        DGV_Par_Dodatkowe.Add(New String() {"JPK_FA <Tak/Nie>", "Tak"})

        DGV_Par_Dodatkowe.Add(New String() {"Sprawdz_Duplikat_VAT", "Tak"})



        ' Add any initialization after the InitializeComponent() call.

        JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)

        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = True
        _Wymus_Pobranie_Licencji = True

        Ustal_Connection(Me, True)

        ' Or evaluates both sides, so Ustal_ConnectionXL runs even when Tag is already False.
        ' Either failure ends the whole application here.
        If Me.Tag = False Or Ustal_ConnectionXL() = False Then
            End
        End If

        ' Runs after both connections are set, because it writes to each of them.
        sprawdz_tabele()

    End Sub


    ''' <summary>
    ''' Creates the tracking table from sql.txt through the main connection when it does not exist,
    ''' and the view from sql2.txt through the source connection. A missing file throws from the
    ''' StreamReader and stops construction.
    ''' </summary>
    Private Sub sprawdz_tabele()
        Dim _StrumienSQL As New IO.StreamReader(JK_LastChar(My.Application.Info.DirectoryPath, "\") + "sql.txt")
        Dim _SQL As String = ""

        _SQL = _StrumienSQL.ReadToEnd()
        _StrumienSQL.Close()

        Dim cmd_Tabele As String

        cmd_Tabele = ""
        ' Because the script is wrapped in IF NOT EXISTS ... begin/end, it runs only when the
        ' table is missing, and it must be valid as a single batch inside that block.
        cmd_Tabele += "IF not EXISTS (SELECT * FROM sysobjects WHERE name = 'JK_XL2OPT_VAT' AND type in (N'U'))" + vbCrLf
        cmd_Tabele += "begin" + vbCrLf
        cmd_Tabele += _SQL + vbCrLf
        cmd_Tabele += "end" + vbCrLf


        Tabela_WykonajPolecenie(cmd_Tabele, False, 0)


        ' The view is checked on the source database because the load joins it with the source
        ' tables there.
        Dim DT_Tabela As DataTable = Tabela_SelectXL("*", "sysobjects", "name = 'JK_XL2OPT_VAT_View' AND type in (N'V')", "", False)
        If DT_Tabela.Rows.Count = 0 Then
            _StrumienSQL = New IO.StreamReader(JK_LastChar(My.Application.Info.DirectoryPath, "\") + "sql2.txt")
            _SQL = _StrumienSQL.ReadToEnd()
            _StrumienSQL.Close()
            Tabela_WykonajPolecenieXL(_SQL, False)
        End If

    End Sub

    ''' <summary>
    ''' The save button is disabled after a run even if some headers failed, and a new load is
    ''' needed to enable it again.
    ''' </summary>
    Private Sub Zapisz_Do_Optimy()


        If LogowanieAutomatyczne() Then
            Dodaj_Vat()
            Button_Zapisz.Enabled = False
        End If

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Button_Zapisz.Enabled = False

    End Sub

    ''' <summary>
    ''' The picker is enabled only while CheckBox2 is checked, which matches the only case in which
    ''' Dodaj_Vat reads it.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        DateTimePicker1.Enabled = CheckBox2.Checked
    End Sub

    ''' <summary>
    ''' With a manual rate, the combo box selection is ignored in favour of the '&lt;--&gt;' type,
    ''' so the combo box is disabled.
    ''' </summary>
    Private Sub CheckBox_Kurs_Reczny_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_Kurs_Reczny.CheckedChanged
        If CheckBox_Kurs_Reczny.Checked Then
            ComboBox_Waluta.Enabled = False
        Else
            ComboBox_Waluta.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the SQL filter from the registry settings and the radio buttons, loads the joined
    ''' rows in the configured order and shows them. Odczytaj_Parametry_Kolumn must return True
    ''' first.
    ''' </summary>
    Private Sub Button_WczytajArkusz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_WczytajArkusz.Click
        If Odczytaj_Parametry_Kolumn() Then
            Try
                Dim Sortowanie As String = "Akronim,Dokument"

                ' Every order includes both Dokument and Akronim, so rows of one header are
                ' adjacent as Dodaj_Vat needs. Options 3 and 4 sort by TrN_Data3 first.
                Select Case __Sortowanie
                    Case "1"
                        Sortowanie = "Akronim,Dokument"
                    Case "2"
                        Sortowanie = "Dokument,Akronim"
                    Case "3"
                        Sortowanie = "TrN_Data3,Dokument,Akronim"
                    Case "4"
                        Sortowanie = "TrN_Data3,Akronim,Dokument"
                End Select


                Dim TrN_GIDTyp As String = ""

                TrN_GIDTyp = JK_Rejestry.Rejestr_Odczytaj("Warunek dla TrN_GIDTyp", False).ToString.Trim
                If TrN_GIDTyp.Trim <> "" Then
                    Dim konta() As String
                    Dim warunekK As String = ""
                    Dim warunekIN As String = ""

                    konta = JK_Rejestry.Rejestr_Odczytaj("Warunek dla Kont", False).ToString.Trim.Split(",")
                    warunekK = ""
                    For Each kon As String In konta
                        ' Each prefix adds one OR term, so "700,701" gives "or konto like '700%'
                        ' or konto like '701%' ".
                        warunekK += "or konto like '" + kon + "%' "
                    Next
                    ' Dropping the first two characters removes the leading "or", so the terms can
                    ' be placed inside parentheses.
                    warunekK = Mid(warunekK, 3)

                    warunekIN = " TrN_GIDTyp in (" + TrN_GIDTyp + ") "

                    Dim pom As String = ""

                    ' Collects every tracked header number, successful or failed, as a comma list.
                    ' Ids 5 and 9 give ",5,9", and dropping the first character leaves "5,9".
                    Dim DT As DataTable = Tabela_Select("JK_XL2OPT_VAT_TraNagID", "JK_XL2OPT_VAT", "", "", False, 0)

                    For Each r As DataRow In DT.Rows

                        pom = pom + "," & r("JK_XL2OPT_VAT_TraNagID")

                    Next

                    If pom.Trim <> "" Then
                        pom = Mid(pom, 2)
                    End If


                    If RB_Tak.Checked Then
                        ' Transferred mode keeps only tracked documents. With none tracked, "in
                        ' (0)" is used so the filter still parses and matches no real header.
                        warunekIN &= IIf(pom.Trim <> "", " and TrN_GIDNumer in (" + pom + ")", " and TrN_GIDNumer in (0)")
                    End If

                    If RB_Nie.Checked Then
                        ' Untransferred mode excludes tracked documents, and adds nothing when the
                        ' tracking table is empty.
                        warunekIN &= IIf(pom.Trim <> "", " and not TrN_GIDNumer in (" + pom + ")", "")
                    End If
                    If RB_Data.Checked Then
                        warunekIN &= IIf(pom.Trim <> "", " and not TrN_GIDNumer in (" + pom + ")", "")
                        ' TrN_Data2 is a day count from 1800-12-28, converted to a date at
                        ' midnight, so both ends of the picker range are inclusive whole days.
                        warunekIN += " and ( DATEADD(day, CDN.TraNag.TrN_Data2, CONVERT(datetime, '1800-12-28', 120)) >= '" + Format(DTP_Od.Value, "yyyy-MM-dd") + "' and DATEADD(day, CDN.TraNag.TrN_Data2, CONVERT(datetime, '1800-12-28', 120)) <= '" + Format(DTP_Do.Value, "yyyy-MM-dd") + "' ) "
                    End If

                    ' The account terms are wrapped in parentheses so their ORs do not escape the
                    ' preceding ANDs.
                    warunekIN += " and (" + warunekK + ")"


                    Dim Kolumny As String = "JK_XL2OPT_VAT_View.*, CDN.TraNag.*, CDN.TraVat.*, CDN.KntKarty.*, CDN.TraElem.*"
                    ' Headers are joined with their VAT lines, customer card and elements, so one
                    ' document can give several rows. Dodaj_Vat groups these rows back under one
                    ' header.
                    Dim Tabele As String = "JK_XL2OPT_VAT_View INNER JOIN CDN.TraNag ON JK_XL2OPT_VAT_View.TrNGIDNumer = CDN.TraNag.TrN_GIDNumer INNER JOIN CDN.TraVat ON CDN.TraNag.TrN_GIDTyp = CDN.TraVat.TrV_GIDTyp AND CDN.TraNag.TrN_GIDNumer = CDN.TraVat.TrV_GIDNumer INNER JOIN CDN.KntKarty ON CDN.TraNag.TrN_KntNumer = CDN.KntKarty.Knt_GIDNumer INNER JOIN CDN.TraElem ON CDN.TraNag.TrN_GIDNumer = CDN.TraElem.TrE_GIDNumer"

                    ' In demo mode only the first five rows of the sorted result are loaded.
                    _DataTable = Tabela_SelectXL(IIf(_Czy_Wersja_Demo, " TOP  5 ", "") & Kolumny, Tabele, warunekIN, Sortowanie, False)

                    DGV.AutoGenerateColumns = False
                    DGV.DataSource = _DataTable


                    JK_Komunikat(_Tlo.Zielony, _Ikona.Informacja, "Informacja", "||Wczytano rekordów: " + _DataTable.Rows.Count.ToString + "||" & IIf(_Czy_Wersja_Demo, "Wersja DEMO - tylko TOP  5 ", ""), "", _Button_Ikona.Zakoncz_Wyjscie, "", _Button_Ikona.Cancel_Anulowanie, False)

                    ' Saving is allowed only after a successful load. The filter handlers below
                    ' disable it again so that a changed filter needs a reload.
                    Button_Zapisz.Enabled = True

                Else
                    JK_Komunikat(_Tlo.Czerwony, _Ikona.Zatrzymany, "Błąd", "||Prawdopodobnie błędnie określono parametry w konfiguracji!||Warunek dla TrN_GIDTyp", "", _Button_Ikona.Zakoncz_Wyjscie, "", _Button_Ikona.Cancel_Anulowanie, True)

                End If

            Catch ex As Exception
                JK_Komunikat(_Tlo.Czerwony, _Ikona.Zatrzymany, "Błąd", ex.Message + "|||Prawdopodobnie błędnie określono parametry w konfiguracji!", "", _Button_Ikona.Zakoncz_Wyjscie, "", _Button_Ikona.Cancel_Anulowanie, True)

            End Try
        Else
            JK_Komunikat(_Tlo.Czerwony, _Ikona.Zatrzymany, "Błąd", "|||Prawdopodobnie błędnie określono parametry w konfiguracji!", "", _Button_Ikona.Zakoncz_Wyjscie, "", _Button_Ikona.Cancel_Anulowanie, True)

        End If
    End Sub

    ''' <summary>
    ''' The date range applies only in this mode, so the pickers are enabled and the loaded rows no
    ''' longer match the filter.
    ''' </summary>
    Private Sub RB_Data_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Data.CheckedChanged
        If RB_Data.Checked = True Then
            DTP_Od.Enabled = True
            DTP_Do.Enabled = True
            Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The date pickers are ignored in this mode; disabling save forces a reload under the new
    ''' filter.
    ''' </summary>
    Private Sub RB_Nie_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Nie.CheckedChanged
        If RB_Nie.Checked = True Then
            DTP_Od.Enabled = False
            DTP_Do.Enabled = False
            Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same as the untransferred mode: the date pickers are disabled, and the current grid is no
    ''' longer valid for saving.
    ''' </summary>
    Private Sub RB_Tak_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Tak.CheckedChanged
        If RB_Tak.Checked = True Then
            DTP_Od.Enabled = False
            DTP_Do.Enabled = False
            Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' A changed date range invalidates the loaded rows, so saving waits for a new load.
    ''' </summary>
    Private Sub DTP_Od_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DTP_Od.ValueChanged
        Button_Zapisz.Enabled = False
    End Sub

    Private Sub DTP_Do_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DTP_Do.ValueChanged
        Button_Zapisz.Enabled = False
    End Sub

End Class
