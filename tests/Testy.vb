Imports JK_ImportVAT_XLS7

Module Testy
    ''' <summary>
    ''' Blad records that an error box titled "Błąd" appeared; Anuluj makes Odpowiedz cancel the
    ''' file dialog instead of accepting Plik.
    ''' </summary>
    Dim Blad, Anuluj As Boolean, Plik As String = AppDomain.CurrentDomain.BaseDirectory & "faktury.xlsx"

    Sub Main()
        ' Polish culture makes 1234.56 print as "1234,56", as the expected strings assume.
        My.Application.ChangeCulture("pl-PL")
        Dim zle = 0
        Dim testy As Action() = {AddressOf Wczytanie_faktur, AddressOf Wersja_demo, AddressOf Anulowanie, AddressOf Netto_nie_liczba}
        For Each test In testy
            Try
                test()
                Console.WriteLine("ok   " & test.Method.Name)
            Catch ex As Exception
                Console.WriteLine("FAIL " & test.Method.Name & ": " & ex.Message)
                zle += 1
            End Try
        Next
        Console.WriteLine($"{testy.Length - zle} passed, {zle} failed")
        ' The exit code is the number of failed tests, so 0 means all passed.
        Environment.Exit(zle)
    End Sub

    ' Answers the file dialog and the error box.
    Sub Odpowiedz()
        ' The list is copied first because closing a form changes OpenForms during the loop.
        For Each o In Application.OpenForms.Cast(Of Form).ToArray
            If o.Text = "Błąd" Then
                Blad = True : o.Close()
            ElseIf o.Visible AndAlso o.AcceptButton IsNot Nothing Then
                ' In a one-line If, the Else covers both statements after it, so accepting types
                ' Plik into the focused control and then presses the accept button.
                If Anuluj Then o.CancelButton.PerformClick() Else o.ActiveControl.Text = Plik : o.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Function Wczytaj(arkusz As String) As Form_Glowny
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\JK", "Nazwa arkusza do importu", arkusz)
        Dim f As New Form_Glowny, t As New Timer With {.Interval = 200}
        AddHandler t.Tick, AddressOf Odpowiedz
        ' The second "=" compares, so an empty sheet name means cancel.
        Blad = False : Anuluj = arkusz = ""
        f.Show()
        t.Start()
        ' The click runs the import synchronously; the modal dialogs pump messages, so the timer
        ' still ticks and Odpowiedz answers them.
        f.Button_Wczytaj.PerformClick()
        t.Dispose()
        Return f
    End Function

    Sub Rowne(oczekiwane As String, jest As String)
        If oczekiwane <> jest Then Throw New Exception($"{oczekiwane} <> {jest}")
    End Sub

    Sub Wczytanie_faktur()
        ' Single throws unless the second document has exactly one position.
        Dim f = Wczytaj("Faktury"), dok = _Dokumenty.Dokumenty_VAT, d = dok(1), p = d.Pozycje.Single
        Rowne("FV/1 krajowa FV/2 wewnątrzwspólnotowa FV/3 eksport", String.Join(" ", dok.Select(Function(x) x.NrDokumentu & " " & x.RodzajTransakcji)))
        ' Expects the name split after 50 characters ("…Anlagente" is character 50) and the "DE"
        ' prefix moved from the NIP to Kraj.
        Rowne("Handelsgesellschaft für Maschinenbau und Anlagente|chnik Nord GmbH||DE|123456789|Berlin", String.Join("|", d.Podmiot.Nazwa1, d.Podmiot.Nazwa2, d.Podmiot.Nazwa3, d.Podmiot.Kraj, d.Podmiot.NIP, d.Podmiot.Adres.Miasto))
        Rowne("2024-03-15 2024-03-16 2024-04-15 EUR przelew Pismo 7/2024 1234,56 0 0 bez_VAT", $"{d.DataWystawienia:yyyy-MM-dd} {d.DataOperacji:yyyy-MM-dd} {d.Termin:yyyy-MM-dd} {d.Waluta} {d.FormaPlatnosci} {d.Kategoria_Opis} {p.Netto} {p.StawkaVAT} {p.VAT} {p.StawkaVAT_Flaga}")
        Rowne("3 True Rozpocznij import, liczba dokumentów: 3", $"{f.DGV.Rows.Count} {f.Button_Zapisz.Enabled} {f.Button_Zapisz.Text}")
    End Sub

    Sub Wersja_demo()
        Wczytaj("Demo")
        ' With _Czy_Wersja_Demo True, exactly 10 documents are expected.
        Rowne(10, _Dokumenty.Dokumenty_VAT.Length)
    End Sub

    Sub Anulowanie()
        Dim f = Wczytaj("")
        ' Cancelling adds nothing, so Dokumenty_VAT stays Nothing.
        Rowne("False False False", $"{_Dokumenty.Dokumenty_VAT IsNot Nothing} {f.Button_Zapisz.Enabled} {Blad}")
    End Sub

    Sub Netto_nie_liczba()
        Dim f = Wczytaj("Bledne")
        Rowne("True False", $"{Blad} {f.Button_Zapisz.Enabled}")
        Wczytaj("Brak")
        ' File.OpenWrite shares nothing, so it throws if the import left the workbook open after
        ' the missing-sheet error.
        IO.File.OpenWrite(Plik).Dispose()
    End Sub
End Module
