Imports JK_Bibliotekax_4

Class Form_Glowny
    Inherits Form
    Friend Button_Wczytaj As New Button With {.Text = "Wczytaj plik Excel", .Dock = DockStyle.Top}
    Public Button_Zapisz As New Button With {.Text = "Rozpocznij import", .Dock = DockStyle.Bottom, .Enabled = False}
    Friend DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}

    Public Sub New()
        Text = "Import faktur sprzedaży z Excela"
        Controls.AddRange({DGV, Button_Wczytaj, Button_Zapisz})
        ' Each new form replaces the shared grid helper and document list, so every load starts
        ' from an empty list; the tests read _Dokumenty after clicking Button_Wczytaj on the form.
        JKDGV = New JKDGV_Class(DGV)
        _Dokumenty = New JK_Struktury.Dokumenty_VAT_Class
        AddHandler Button_Wczytaj.Click, Sub() Wczytaj_XLS7(Me)
    End Sub
End Class
