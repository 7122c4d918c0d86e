' Reads a sales register from an Excel sheet into VAT document objects and shows them in a grid
' before import. Wczytaj_XLS7 asks for a file and queries the configured sheet over OLE DB into a
' DataTable. Each row with a non-empty Numer becomes one EUR document with a single zero-rate
' line, appended to the shared _Dokumenty collection. _Dokumenty and JKDGV are module-level and
' must be assigned before the call. The form's save button is disabled during loading and
' re-enabled with the document count only when loading succeeds.
Imports JK_Bibliotekax_4

Module JK_ImportVAT_XLS7


    Public JKDGV As JKDGV_Class
    Private excelConnection As Data.OleDb.OleDbConnection

    Public _Dokumenty As JK_Struktury.Dokumenty_VAT_Class = Nothing

    Public Licznik_Application_DoEvents As Integer = 0

    Public JK_Progres As New JK_Progress

    ''' <summary>
    ''' _form is late-bound and must expose a Button_Zapisz control.
    ''' </summary>
    Public Sub Wczytaj_XLS7(ByVal _form As Object)

        _form.Button_Zapisz.Enabled = False
        _form.Button_Zapisz.text = "Rozpocznij import"

        Dim fn As New OpenFileDialog

        fn.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        ' The wildcard name is kept as is when the dialog is cancelled, which the check below uses
        ' to skip loading.
        fn.FileName = "*.xls"
        fn.ShowDialog()
        _form.Refresh()

        ' Earlier results are cleared even when the dialog is then cancelled.
        _Dokumenty.Dokumenty_VAT = Nothing


        If fn.FileName <> "*.xls" And fn.FileName <> "*.xlsx" Then

            Module_jk_progres.JK_Progres_Pokaz_Center_Form(_form, JK_Progres)
            Try
                Dim ConString As String
                ' HDR=Yes turns the first sheet row into the column names read below, such as
                ' Numer and netto; IMEX=1 reads mixed-type columns as text.
                ConString = "Provider=Microsoft.ACE.OLEDB.12.0;" &
                      "Data Source=" & fn.FileName & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1"""


                excelConnection = New Data.OleDb.OleDbConnection(
                ConString)

                excelConnection.Open()
                Dim dt As New DataTable
                ' Demo mode limits the query to 10 rows. The registry sheet name has "]" stripped
                ' so it cannot end the bracketed name early, and "$" addresses it as a worksheet.
                Dim query As String = "SELECT " & IIf(Module_JK_Licencja._Czy_Wersja_Demo, " TOP  10 ", "") & " * FROM [" & JK_Rejestry.Rejestr_Odczytaj("Nazwa arkusza do importu", False).ToString.Trim.Replace("]", "") & "$]   "
                Dim com As New Data.OleDb.OleDbCommand(query, excelConnection)
                Dim da As New Data.OleDb.OleDbDataAdapter(com)
                da.Fill(dt)
                da.Dispose()
                com.Dispose()

                excelConnection.Close()
                excelConnection.Dispose()


                Dim _Doc_VAT As New JK_Struktury.Dokument_VAT_Class

                For i = 0 To dt.Rows.Count - 1
                    Dim row As DataRow = dt.Rows(i)

                    ' Appending "" turns DBNull into an empty string, so rows with a blank Numer
                    ' are skipped.
                    If (row.Item("Numer") & "").ToString.Trim <> "" Then
                        _Doc_VAT = New JK_Struktury.Dokument_VAT_Class
                        _Doc_VAT.NrDokumentu = row.Item("Numer") & ""
                        _Doc_VAT.TypRejestru = JK_Struktury.Dokument_VAT_Class._TypRejestru.Sprzedaż
                        _Doc_VAT.Rejestr = "Sprzedaż"

                        If (row.Item("wystawienia") & "").ToString.Trim <> "" Then
                            _Doc_VAT.DataWystawienia = JK_Data_Parse(row.Item("wystawienia") & "", "")
                        End If

                        If (row.Item("dostawy") & "").ToString.Trim <> "" Then
                            _Doc_VAT.DataOperacji = JK_Data_Parse(row.Item("dostawy") & "", "")
                        End If
                        _Doc_VAT.Podmiot.Nazwa_rozbij_na_123((row.Item("Nazwa") & "").ToString.Trim)
                        _Doc_VAT.Podmiot.NIP_rozbij_na_NIP_i_kraj((row.Item("NIP") & "").ToString.Trim)


                        _Doc_VAT.Typ_NB = JK_Bibliotekax_4.JK_Struktury.Dokument_Typ_NB_Enum.Kontrahent
                        _Doc_VAT.Podmiot.Adres.Miasto = row.Item("miejscowość") & ""
                        ' Runs after the name and NIP are split and the city is set, since it
                        ' reads them from Podmiot.
                        _Doc_VAT.RodzajTransakcji = JK_Bibliotekax_4.JK_Module_Optima.Ustal_Eksport(_Doc_VAT.Podmiot)

                        _Doc_VAT.Waluta = "EUR"
                        _Doc_VAT.FormaPlatnosci = "przelew"

                        If (row.Item("Termin płatności") & "").ToString.Trim <> "" Then
                            _Doc_VAT.Termin = CDate(row.Item("Termin płatności") & "")
                        End If

                        _Doc_VAT.Kategoria_Opis = row.Item("Numer pisma") & ""

                        Dim poz As New JK_Struktury.Dokument_VAT_Class.Pozycja
                        ' Dots become commas before CDbl, so "12.50" parses as 12.5 only where the
                        ' current culture uses a comma decimal separator. An empty cell throws,
                        ' and the catch aborts the whole load.
                        poz.Netto = CDbl(row.Item("netto").ToString.Replace(".", ","))

                        poz.StawkaVAT = 0
                        poz.StawkaVAT_Flaga = JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.bez_VAT
                        poz.VAT = 0

                        _Doc_VAT.Pozycje_AddNew(poz)


                        _Dokumenty.AddNew(_Doc_VAT)

                    End If
                    ' Integer and real division agree only for multiples of 10 (0, 10, 20…), so
                    ' the UI pumps messages every tenth row.
                    If i / 10 = i \ 10 Then Application.DoEvents()
                Next


                JKDGV.Usun_Filtry_DGV()
                JKDGV.Odswiez_DGV(True, _Dokumenty.Dokumenty_VAT, False)

                _form.Button_Zapisz.Enabled = True
                _form.Button_Zapisz.text = "Rozpocznij import, liczba dokumentów: " & _Dokumenty.Dokumenty_VAT.Length

            Catch ex As Exception
                ' The null-conditional call covers a connection that was never created.
                excelConnection?.Dispose()
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Cyrkiel_i_ekierka, "Błąd", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            End Try

            ' Also runs after an error, when the progress window was already hidden in the catch.
            JK_Progres_Ukryj(JK_Progres)

        End If

    End Sub


End Module
