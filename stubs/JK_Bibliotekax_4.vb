' Stand-in for the maker's library JK_Bibliotekax_4: only the members that the import module calls.
Namespace JK_Struktury
    Public Enum Dokument_Typ_NB_Enum
        Kontrahent
    End Enum
    Public Enum StawkaVAT_Flaga_Enum
        bez_VAT
    End Enum

    Public Class Dokumenty_VAT_Class
        Public Dokumenty_VAT() As Dokument_VAT_Class
        Public Sub AddNew(dokument As Dokument_VAT_Class)
            ReDim Preserve Dokumenty_VAT(If(Dokumenty_VAT?.Length, 0))
            Dokumenty_VAT(Dokumenty_VAT.Length - 1) = dokument
        End Sub
    End Class

    Public Class Dokument_VAT_Class
        Public Enum _TypRejestru
            Sprzedaż
        End Enum
        Public Class Pozycja
            Public Netto, StawkaVAT, VAT As Double
            Public StawkaVAT_Flaga As StawkaVAT_Flaga_Enum
        End Class
        Public NrDokumentu, Rejestr, Waluta, FormaPlatnosci, Kategoria_Opis, RodzajTransakcji As String
        Public TypRejestru As _TypRejestru
        Public DataWystawienia, DataOperacji As Date?
        Public Termin As Date
        Public Typ_NB As Dokument_Typ_NB_Enum
        Public Podmiot As New Podmiot_Class
        Public Pozycje As New List(Of Pozycja)
        Public Sub Pozycje_AddNew(pozycja As Pozycja)
            Pozycje.Add(pozycja)
        End Sub
    End Class

    Public Class Podmiot_Class
        Public Class Adres_Class
            Public Miasto As String
        End Class
        Public Nazwa1, Nazwa2, Nazwa3, Kraj, NIP As String
        Public Adres As New Adres_Class
        Public Sub Nazwa_rozbij_na_123(nazwa As String)
            Nazwa1 = Mid(nazwa, 1, 50).Trim : Nazwa2 = Mid(nazwa, 51, 50).Trim : Nazwa3 = Mid(nazwa, 101, 50).Trim
        End Sub
        Public Sub NIP_rozbij_na_NIP_i_kraj(tekst As String)
            NIP = tekst.ToUpper.Replace(" ", "").Replace("-", "")
            Kraj = If(NIP Like "[A-Z][A-Z]*", NIP.Substring(0, 2), "")
            NIP = NIP.Substring(Kraj.Length)
        End Sub
    End Class
End Namespace

Public Module JK_Module_Optima
    Public Function Ustal_Eksport(podmiot As JK_Struktury.Podmiot_Class) As String
        If podmiot.Kraj = "" Or podmiot.Kraj = "PL" Then Return "krajowa"
        If "AT BE BG CY CZ DE DK EE EL ES FI FR HR HU IE IT LT LU LV MT NL PT RO SE SI SK XI".Contains(podmiot.Kraj) Then Return "wewnątrzwspólnotowa"
        Return "eksport"
    End Function
End Module

Public Module Module_JK_Licencja
    Public Const _Czy_Wersja_Demo = True
End Module

Public Module JK_Rejestry
    Public Function Rejestr_Odczytaj(nazwa As String, flaga As Boolean) As String
        Return Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\JK", nazwa, "") & ""
    End Function
End Module

Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        Czerwone
    End Enum
    Public Enum _Ikona
        Cyrkiel_i_ekierka
    End Enum
    Public Enum _Button_Ikona
        Brak
        OK
    End Enum
    Public Function JK_Data_Parse(tekst As String, format As String) As Date?
        Dim data As Date
        Return If(Date.TryParse(tekst, data), data, New Date?)
    End Function
    Public Sub JK_Komunikat(tlo As _Tlo, ikona As _Ikona, tytul As String, tekst As String, ParamArray opcje() As Object)
        MessageBox.Show(tekst, tytul)
    End Sub
End Module

Public Class JK_Progress
    Inherits Form
End Class

Public Module Module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(form As Form, progres As JK_Progress)
        progres.Show()
        progres.Location = New Point(form.Left + (form.Width - progres.Width) \ 2, form.Top + (form.Height - progres.Height) \ 2)
    End Sub
    Public Sub JK_Progres_Ukryj(progres As JK_Progress)
        progres.Hide()
    End Sub
End Module

Public Class JKDGV_Class
    Private ReadOnly Tabela As New DataTable
    Public Sub New(dgv As DataGridView)
        For Each kolumna In "Numer|Wystawiono|Dostawa|Nazwa|Kraj|NIP|Miasto|Transakcja|Termin|Netto|Waluta|Opis".Split("|"c)
            Tabela.Columns.Add(kolumna)
        Next
        dgv.DataSource = Tabela
    End Sub
    Public Sub Usun_Filtry_DGV()
        Tabela.DefaultView.RowFilter = ""
    End Sub
    Public Sub Odswiez_DGV(flaga As Boolean, dokumenty() As JK_Struktury.Dokument_VAT_Class, flaga2 As Boolean)
        Tabela.Clear()
        For Each d In dokumenty
            Tabela.Rows.Add(d.NrDokumentu, d.DataWystawienia, d.DataOperacji, d.Podmiot.Nazwa1 & d.Podmiot.Nazwa2 & d.Podmiot.Nazwa3, d.Podmiot.Kraj, d.Podmiot.NIP,
                            d.Podmiot.Adres.Miasto, d.RodzajTransakcji, d.Termin, d.Pozycje.Sum(Function(p) p.Netto), d.Waluta, d.Kategoria_Opis)
        Next
    End Sub
End Class
