' Keeps the program's shared connection objects and document-import settings, and finds or creates
' the counterparty record (an item of CDN.Kontrahenci) for a document row. Settings are read from
' the JK_Rejestry store into module fields when the module is first used, and again by
' Odczytaj_Parametry_Kolumn, which also builds the Sposob_rozliczenia mapping list. Oddaj_KNT is
' the entry point for a row. It searches by acronym or by NIP, as chosen on Form1, tries the other
' key on failure, and then calls Dodaj_KNT. Dodaj_KNT creates and saves a record when Form1's
' checkbox allows it; otherwise, or on any error, it returns the !NIEOKREŚLONY! record filled by
' Uzyj_KNT_Nieokreslony. Login and Sesja must be set before any of these run.
Imports CDNBase
Imports JK_Bibliotekax_3_5.Module_Form_Status
Imports JK_Bibliotekax_3_5.JK_Rejestry

Module Module_KNT
#Region " Pola wewnętrzne KNT "
    ''' <summary>
    ''' Source of the sessions that Dodaj_KNT and Uzyj_KNT_Nieokreslony open on each call, so it
    ''' must be set before either runs.
    ''' </summary>
    Public Login As ILogin
    ''' <summary>
    ''' Used by Oddaj_KNT for all its lookups; this module never assigns it, so it must be set
    ''' before Oddaj_KNT is called.
    ''' </summary>
    Public Sesja As AdoSession
    ''' <summary>
    ''' Late-bound; holds the counterparty collection from the session opened by the latest
    ''' Dodaj_KNT call that got past session creation.
    ''' </summary>
    Public Podmioty 'Obiekt CDN.Kontrahenci
    Public Application As CDNBase.Application = Nothing
    Public _DataTable As New DataTable
    ''' <summary>
    ''' Evaluated when the module is first used and again by Odczytaj_Parametry_Kolumn, like
    ''' __Sortowanie.
    ''' </summary>
    Public __dodawac_KNT_po_NIP As Boolean = IIf(JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Dodawac KNT po NIP - Tak, po Akronimie - Nie", False).ToString.Trim.ToUpper = "TAK", True, False) 'Tak - dodawanie KNT po NIP-ie, Nie-akronimie
    ''' <summary>
    ''' Most settings below have every "." turned into "#" as they are read, so a stored KursL of
    ''' "1.0000" reaches the rest of the program as "1#0000".
    ''' </summary>
    Public __JPK_FA As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("JPK_FA <Tak/Nie>").ToString.Replace(".", "#")
    ''' <summary>
    ''' Only trimmed, with no "." replacement, so the value keeps any dots it has.
    ''' </summary>
    Public __Sortowanie As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK").ToString.Trim '<1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK>
    Public __PLATNOSC_VAT_W_PLN As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("PLATNOSC_VAT_W_PLN").ToString.Replace(".", "#")
    Public __Waluta As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Waluta").ToString.Replace(".", "#") 'Zamienniki pól i wartości domyślne
    Public __Kategoria_P As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_P").ToString.Replace(".", "#") 'Jw.
    Public __Kategoria_K As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_K").ToString.Replace(".", "#") 'Jw.
    Public __Kategoria_P_stala As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_P_stala").ToString.Replace(".", "#") 'Jw.
    Public __Kategoria_K_stala As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_K_stala").ToString.Replace(".", "#") 'Jw.
    Public __Opis As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Opis").ToString.Replace(".", "#")
    ''' <summary>
    ''' Fixed text, not read from the store; Odczytaj_Parametry_Kolumn does not touch it.
    ''' </summary>
    Public __Numer_Dok As String = "[(select top(1) CDN.NumerDokumentu (TrN_GIDTyp,TrN_SPITyp,TrN_TrNTyp,TrN_TrNNumer,TrN_TrNRok,TrN_TrNSeria,TrN_TrNMiesiac))]" 'TraNag.TrN_GIDTyp ,  TraNag.TrN_GIDNumer ,  TraNag.TrN_GIDLp 
    Public __Rejestr As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Rejestr").ToString.Replace(".", "#")
    Public __Inny_kurs_do_księgowania As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Inny_kurs_do_księgowania").ToString.Replace(".", "#")
    Public __Data_wystawienia As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_wystawienia").ToString.Replace(".", "#")
    Public __Data_sprzedazy As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_sprzedazy").ToString.Replace(".", "#")
    Public __Data_wplywu As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_wpływu").ToString.Replace(".", "#")      'wyrażenie, wartość stała, lub puste
    Public __Data_zakupu As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_zakupu").ToString.Replace(".", "#")   'wyrażenie, wartość stała, lub puste
    Public __Termin As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Termin").ToString.Replace(".", "#") 'wyrażenie, wartość stała, lub puste
    Public __Korekta As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Korekta").ToString.Replace(".", "#") '1 lub puste
    Public __Korekta_Numer As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Korekta_Numer").ToString.Replace(".", "#")  'Numer korygowanego dokumentu (dopisywany w polu .... dokumentu korygującego
    Public __STAWKA_VAT As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("STAWKA_VAT").ToString.Replace(".", "#")                    '22% (22% sprzedaż, 22%K sprzedaż KOREKTA, 22Z zakup, KZ zakup KOREKTA)
    Public __UWZ_W_PROPORCJI As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("UWZ_W_PROPORCJI").ToString.Replace(".", "#")        'Pusty, 1 i WNP (wnp - wewnatwspolnotowe nabycia)
    Public __ODLICZENIA_VAT As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("ODLICZENIA_VAT").ToString.Replace(".", "#")        'Pusty, 1 
    Public __Status_VAT As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Status_VAT").ToString.Replace(".", "#")                'Import, Krajowy
    Public __Rodzaj_zakupu As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Rodzaj_zakupu").ToString.Replace(".", "#")                'Import, Krajowy
    Public __NETTOWal As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("NETTOWal").ToString.Replace(".", "#")
    Public __NettoSys As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("NettoSys").ToString.Replace(".", "#")
    Public __NettoSysDoVAT As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT").ToString.Replace(".", "#")
    Public __VATWal As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("VATWal").ToString.Replace(".", "#")
    Public __VATSys As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("VATSys").ToString.Replace(".", "#")
    Public __VATSysDoVAT As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT").ToString.Replace(".", "#")
    Public __Kategoria_POS As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS").ToString.Replace(".", "#")         'ALPHA
    Public __Kategoria_POS2 As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS2").ToString.Replace(".", "#")      'ALPHA
    Public __Forma_Platnosci As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Forma_Platnosci").ToString.Replace(".", "#") 'ALPHA  
    Public __Sposob_rozliczenia As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia").ToString.Replace(".", "#") 'ALPHA
    ''' <summary>
    ''' Kept as stored, with no "." replacement; otherwise a dot here would become "#" and so an
    ''' extra field separator when Odczytaj_Parametry_Kolumn splits the text.
    ''' </summary>
    Public __Sposob_rozliczenia_Mapowanie_Tekst As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia_Mapowanie").ToString() 'ALPHA
    ''' <summary>
    ''' Nothing, and the list below is empty, until Odczytaj_Parametry_Kolumn fills them from the
    ''' text above.
    ''' </summary>
    Public __Sposob_rozliczenia_Mapowanie_Wpisy() As String
    Public __Sposob_rozliczenia_Mapowanie As New ArrayList                                                                               'ALPHA
    Public __SprawdzDuplikatVATEx As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sprawdz_Duplikat_VAT").ToString.Replace(".", "#") '1 lub puste
    Public __KursL As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("KursL").ToString.Replace(".", "#")       '1.1, 1.0, 1.0000
    Public __DataKur As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("DataKur").ToString.Replace(".", "#")   'Wyrażenie, Pusty

    ''' <summary>
    ''' Rereads every setting from the same keys as the field initializers above, so the two lists
    ''' must be kept in step. A key added to only one of them is either never refreshed or never set
    ''' at start-up. This is also the only place where the Sposob_rozliczenia mapping is built.
    ''' </summary>
    Function Odczytaj_Parametry_Kolumn() As Boolean
        Odczytaj_Parametry_Kolumn = False
        ' Case and outer spaces are ignored: " tak " gives True, and anything else, including an
        ' empty value, gives False.
        __dodawac_KNT_po_NIP = IIf(JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Dodawac KNT po NIP - Tak, po Akronimie - Nie", False).ToString.Trim.ToUpper = "TAK", True, False) 'Tak - dodawanie KNT po NIP-ie, Nie-akronimie
        __JPK_FA = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("JPK_FA <Tak/Nie>").ToString.Replace(".", "#")
        __Sortowanie = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK").ToString.Trim '<1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK>
        __PLATNOSC_VAT_W_PLN = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("PLATNOSC_VAT_W_PLN").ToString.Replace(".", "#")
        __Waluta = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Waluta").ToString.Replace(".", "#") 'Zamienniki pól i wartości domyślne
        __Kategoria_P = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_P").ToString.Replace(".", "#") 'Jw.
        __Kategoria_K = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_K").ToString.Replace(".", "#") 'Jw.
        __Kategoria_P_stala = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_P_stala").ToString.Replace(".", "#") 'Jw.
        __Kategoria_K_stala = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_K_stala").ToString.Replace(".", "#") 'Jw.
        __Opis = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Opis").ToString.Replace(".", "#")
        __Rejestr = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Rejestr").ToString.Replace(".", "#")
        __Inny_kurs_do_księgowania = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Inny_kurs_do_księgowania").ToString.Replace(".", "#")
        __Data_wystawienia = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_wystawienia").ToString.Replace(".", "#")
        __Data_sprzedazy = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_sprzedazy").ToString.Replace(".", "#")
        __Data_wplywu = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_wpływu").ToString.Replace(".", "#")      'wyrażenie, wartość stała, lub puste
        __Data_zakupu = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Data_zakupu").ToString.Replace(".", "#")   'wyrażenie, wartość stała, lub puste
        __Termin = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Termin").ToString.Replace(".", "#") 'wyrażenie, wartość stała, lub puste
        __Korekta = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Korekta").ToString.Replace(".", "#") '1 lub puste
        __Korekta_Numer = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Korekta_Numer").ToString.Replace(".", "#")  'Numer korygowanego dokumentu (dopisywany w polu .... dokumentu korygującego
        __STAWKA_VAT = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("STAWKA_VAT").ToString.Replace(".", "#")                    '22% (22% sprzedaż, 22%K sprzedaż KOREKTA, 22Z zakup, KZ zakup KOREKTA)
        __UWZ_W_PROPORCJI = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("UWZ_W_PROPORCJI").ToString.Replace(".", "#")        'Pusty, 1 i WNP (wnp - wewnatwspolnotowe nabycia)
        __ODLICZENIA_VAT = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("ODLICZENIA_VAT").ToString.Replace(".", "#")        'Pusty, 1 
        __Status_VAT = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Status_VAT").ToString.Replace(".", "#")                'Import, Krajowy
        __Rodzaj_zakupu = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Rodzaj_zakupu").ToString.Replace(".", "#")                'Import, Krajowy
        __NETTOWal = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("NETTOWal").ToString.Replace(".", "#")
        __NettoSys = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("NettoSys").ToString.Replace(".", "#")
        __NettoSysDoVAT = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT").ToString.Replace(".", "#")
        __VATWal = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("VATWal").ToString.Replace(".", "#")
        __VATSys = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("VATSys").ToString.Replace(".", "#")
        __VATSysDoVAT = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT").ToString.Replace(".", "#")
        __Kategoria_POS = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS").ToString.Replace(".", "#")         'ALPHA
        __Kategoria_POS2 = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS2").ToString.Replace(".", "#")      'ALPHA
        __Forma_Platnosci = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Forma_Platnosci").ToString.Replace(".", "#") 'ALPHA  
        __Sposob_rozliczenia = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia").ToString.Replace(".", "#") 'ALPHA
        __Sposob_rozliczenia_Mapowanie_Tekst = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia_Mapowanie").ToString() 'ALPHA
        ' A fresh list on each call, so repeated calls do not pile up entries from earlier reads.
        __Sposob_rozliczenia_Mapowanie = New ArrayList                                                                               'ALPHA
        Try
            ' Entries are separated by ";" and the fields within an entry by "#". For example,
            ' "A#1;B#2" gives two String arrays, {"A","1"} and {"B","2"}. An empty setting still
            ' yields one entry, the array {""}.
            __Sposob_rozliczenia_Mapowanie_Wpisy = __Sposob_rozliczenia_Mapowanie_Tekst.Split(";"c)
            For Each i As String In __Sposob_rozliczenia_Mapowanie_Wpisy
                __Sposob_rozliczenia_Mapowanie.Add(i.Split("#"c))
            Next
        Catch ex As Exception
            ' On an error, the entries added so far stay in the list, the message goes to the
            ' status form, and the remaining settings are still read.
            JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Sposob_rozliczenia_Mapowanie; " & ex.Message)
            Odczytaj_Parametry_Kolumn = False
        End Try
        __SprawdzDuplikatVATEx = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sprawdz_Duplikat_VAT").ToString.Replace(".", "#") '1 lub puste
        __KursL = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("KursL").ToString.Replace(".", "#")       '1.1, 1.0, 1.0000
        __DataKur = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("DataKur").ToString.Replace(".", "#")   'Wyrażenie, Pusty
        Return True
    End Function

    ''' <summary>
    ''' Creates a counterparty for a document row, or returns the !NIEOKREŚLONY! record when
    ''' creation is switched off on Form1 or fails. The row must have the columns Nip, Akronim,
    ''' Nazwa1 to Nazwa3, Ulica, KodP, Miasto and Kraj.
    ''' </summary>
    Function Dodaj_KNT(ByVal pom_tab_TraNag_row As DataRow) As CDNHeal.Kontrahent
        Dim rKontrahent As CDNHeal.Kontrahent = Nothing
        Dim Nip As String
        Nip = pom_tab_TraNag_row.Item("Nip")
        If Form1.CheckBox_Zakladac_KNT.Checked = True Then
            Try
                ' Each call replaces the module's sesja_KNT with a new session, and the record
                ' returned belongs to that session.
                sesja_KNT = Login.CreateSession
                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")
                rKontrahent = Podmioty.addNew()
                ' When SprawdzNIP returns 0, the NIP is logged as invalid and cleared, so the
                ' record is built by the empty-NIP branch below, with the row's acronym.
                If rKontrahent.NumerNIP.SprawdzNIP("", Nip) = 0 Then JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PBłędny NIP: " & Nip & " !" & "|" & "Akronimem kontrahenta będzie: " & pom_tab_TraNag_row.Item("Akronim")) : Nip = ""
                If Nip <> "" Then
                    ' With a valid NIP, the code is the NIP itself when __dodawac_KNT_po_NIP is
                    ' True, and the row's Akronim otherwise; for example, NIP "1234567890" becomes
                    ' the code only in the first case.
                    rKontrahent.Akronim = IIf(__dodawac_KNT_po_NIP = True, Nip, pom_tab_TraNag_row.Item("Akronim"))
                    rKontrahent.NipE = Nip
                    rKontrahent.Finalny = 0
                Else
                    rKontrahent.Akronim = pom_tab_TraNag_row.Item("Akronim")
                    ' A record without a NIP is saved with Finalny = 1; a record with a NIP gets
                    ' 0.
                    rKontrahent.Finalny = 1
                End If
                rKontrahent.Nazwa1 = pom_tab_TraNag_row.Item("Nazwa1")
                rKontrahent.Nazwa2 = pom_tab_TraNag_row.Item("Nazwa2")
                rKontrahent.Nazwa3 = pom_tab_TraNag_row.Item("Nazwa3")
                rKontrahent.Adres.Ulica = pom_tab_TraNag_row.Item("Ulica")
                rKontrahent.Adres.KodPocztowyZKreska = pom_tab_TraNag_row.Item("KodP")
                rKontrahent.Adres.Miasto = pom_tab_TraNag_row.Item("Miasto")
                rKontrahent.Adres.Kraj = pom_tab_TraNag_row.Item("Kraj")
                sesja_KNT.Save()
                ' The log shows the row's Akronim even when the saved code is the NIP.
                JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & pom_tab_TraNag_row.Item("Akronim") & " , NIP: " & Nip)
                ' Reloads the saved record by its code, doubling quotes so that an acronym like
                ' O'Neil is searched as 'O''Neil'. The caller gets the object from this lookup.
                rKontrahent = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Replace(rKontrahent.Akronim, "'", "''") & "'")
            Catch ex As Exception
                ' Any failure from session creation through to the reload lands here, including a
                ' failed Save, and the row falls back to the placeholder record.
                JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & pom_tab_TraNag_row.Item("Akronim") & " , NIP: " & Nip & "|Użyję kontrahenta: !NIEOKREŚLONY!")
                rKontrahent = Uzyj_KNT_Nieokreslony(rKontrahent, pom_tab_TraNag_row)
            End Try
        Else
            ' With creation switched off, no session is opened for adding; only the placeholder
            ' path runs.
            JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PBrak kontrahenta: " & pom_tab_TraNag_row.Item("Akronim") & " , NIP: " & Nip & ",|a nie zaznaczono zakładania kontrahentów!|Użyję kontrahenta: !NIEOKREŚLONY!")
            rKontrahent = Uzyj_KNT_Nieokreslony(rKontrahent, pom_tab_TraNag_row)
        End If
        Return rKontrahent
    End Function

    ''' <summary>
    ''' Loads the record with code !NIEOKREŚLONY! in a new sesja_KNT and copies the row's NIP, names
    ''' and address onto it; the incoming rKontrahent is overwritten unused. No Save is called here.
    ''' An exception from the lookup is not caught here, so when this runs from Dodaj_KNT's Catch,
    ''' it passes on to Dodaj_KNT's caller.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony(ByVal rKontrahent As CDNHeal.Kontrahent, ByVal pom_tab_TraNag_row As DataRow) As CDNHeal.Kontrahent
        sesja_KNT = Login.CreateSession
        rKontrahent = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")
        rKontrahent.NipE = pom_tab_TraNag_row.Item("Nip")
        rKontrahent.Nazwa1 = pom_tab_TraNag_row.Item("Nazwa1")
        rKontrahent.Nazwa2 = pom_tab_TraNag_row.Item("Nazwa2")
        rKontrahent.Nazwa3 = pom_tab_TraNag_row.Item("Nazwa3")
        rKontrahent.Adres.Ulica = pom_tab_TraNag_row.Item("Ulica")
        rKontrahent.Adres.KodPocztowyZKreska = pom_tab_TraNag_row.Item("KodP")
        rKontrahent.Adres.Miasto = pom_tab_TraNag_row.Item("Miasto")
        rKontrahent.Adres.Kraj = pom_tab_TraNag_row.Item("Kraj")
        Uzyj_KNT_Nieokreslony = rKontrahent
    End Function

    ''' <summary>
    ''' Finds the counterparty for a row. It tries the key chosen on Form1 first (the acronym when
    ''' RadioButton_Po_Akronimie is checked, the NIP otherwise), then the other key, then Dodaj_KNT.
    ''' Each fallback is reached only through an exception from the step before it. Lookups use
    ''' Sesja, while a record from Dodaj_KNT belongs to sesja_KNT.
    ''' </summary>
    Function Oddaj_KNT(ByVal pom_tab_TraNag_row As DataRow) As CDNHeal.Kontrahent
        Oddaj_KNT = Nothing
        Dim rKontrahent As CDNHeal.Kontrahent = Nothing
        If Form1.RadioButton_Po_Akronimie.Checked = True Then
            Try
                ' Quotes in the acronym are doubled so the filter stays a single SQL string
                ' literal.
                rKontrahent = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Replace(pom_tab_TraNag_row.Item("Akronim").ToString, "'", "''") & "'")
            Catch ex As Exception
                Try
                    ' With a NIP present, the second try is by NIP; an empty NIP goes straight to
                    ' creating a record.
                    If pom_tab_TraNag_row.Item("Nip") <> "" Then
                        JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem po akronimie, szukam kontrahenta po NIP-ie: " & pom_tab_TraNag_row.Item("Akronim") & " , NIP: " & pom_tab_TraNag_row.Item("Nip"))
                        rKontrahent = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip='" & Replace(pom_tab_TraNag_row.Item("Nip").ToString, "'", "''") & "'")
                    Else
                        JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem po akronimie, NIP jest pusty, zakładam nowego kontrahenta...")
                        rKontrahent = Dodaj_KNT(pom_tab_TraNag_row)
                    End If
                Catch ex1 As Exception
                    ' A failure of the Dodaj_KNT call in the Try above is passed on, so Dodaj_KNT
                    ' does not run a second time for the same row.
                    If pom_tab_TraNag_row.Item("Nip") = "" Then Throw
                    ' Reached only with a non-empty NIP, after the lookups by acronym and by NIP
                    ' have both failed.
                    JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem kontrahenta po NIP-ie ani po akronimie, zakładam nowego kontrahenta...")
                    rKontrahent = Dodaj_KNT(pom_tab_TraNag_row)
                End Try
            End Try
        Else
            Try
                ' An empty NIP makes the first try use the acronym instead.
                If pom_tab_TraNag_row.Item("Nip") <> "" Then
                    rKontrahent = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip='" & Replace(pom_tab_TraNag_row.Item("Nip").ToString, "'", "''") & "'")
                Else
                    JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PNIP jest pusty, szukam kontrahenta po akronimie: " & pom_tab_TraNag_row.Item("Akronim") & " , NIP: " & pom_tab_TraNag_row.Item("Nip"))
                    rKontrahent = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Replace(pom_tab_TraNag_row.Item("Akronim").ToString, "'", "''") & "'")
                End If
            Catch ex As Exception
                Try
                    ' When the NIP was empty, the first try already used the acronym, so this
                    ' repeats that lookup before Dodaj_KNT is called.
                    JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem po NIP-ie, szukam kontrahenta po akronimie: " & pom_tab_TraNag_row.Item("Akronim") & " , NIP: " & pom_tab_TraNag_row.Item("Nip"))
                    rKontrahent = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Replace(pom_tab_TraNag_row.Item("Akronim").ToString, "'", "''") & "'")
                Catch ex1 As Exception
                    JK_Bibliotekax_3_5.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem kontrahenta po NIP-ie ani po akronimie, zakładam nowego kontrahenta...")
                    ' An exception from Dodaj_KNT here is not caught and leaves Oddaj_KNT.
                    rKontrahent = Dodaj_KNT(pom_tab_TraNag_row)
                End Try
            End Try
        End If
        Oddaj_KNT = rKontrahent
    End Function
#End Region '#####################################################################################


#Region " Zmienne KNT "
    ''' <summary>
    ''' Shared by Dodaj_KNT and Uzyj_KNT_Nieokreslony, each of which replaces it with a new session
    ''' from Login. A record returned by an earlier call therefore stays tied to a session this
    ''' field no longer holds.
    ''' </summary>
    Public sesja_KNT As AdoSession
#End Region '#####################################################################################

End Module
