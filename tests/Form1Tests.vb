Imports System.Globalization
Imports System.IO
Imports System.Reflection

' Drives the program through its own window, buttons and dialogs. Mono's file dialog and message
' boxes are forms in Application.OpenForms, so a WinForms timer answers them while they are modal.
Public Class Form1Tests
    ''' <summary>
    ''' Each instance gets its own random folder under the temp path, so one test's workbook and
    ''' generated DXF folders never mix with another's.
    ''' </summary>
    Private ReadOnly pasta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly planilha As String = Path.Combine(pasta, "retalhos.xlsx")

    Public Sub New()
        Directory.CreateDirectory(pasta)
        ' Rows 2 and 3 are Nothing and so absent from the file, leaving the data from row 4 under
        ' a title. The expected files show that only 101 and 102 are written from Chapas: 103 is
        ' sold, 104's width is not a number, and no file comes from the row without a code or from
        ' 105 after it. Status matches in any letter case. 2500 is an Integer, so its cell carries
        ' the format 0" mm".
        PlanilhaDeTeste.Gravar(planilha,
            ("Chapas", {
                Linha("Relação de retalhos"), Nothing, Nothing,
                Linha("101", "L 2024 01", "boa", 2500, 1200.0, "Disponível"),
                Linha("102", "L7", "Riscada", 1250.5, 800.0, "DISPONÍVEL"),
                Linha("103", "L7", "BOA", 900.0, 600.0, "VENDIDO"),
                Linha("104", "L7", "BOA", "?", 600.0, "DISPONÍVEL"),
                Linha(Nothing, "L7", "BOA", 500.0, 500.0, "DISPONÍVEL"),
                Linha("105", "L7", "BOA", 500.0, 500.0, "DISPONÍVEL")}),
            ("Sobras", {Nothing, Nothing, Nothing, Linha("201", "L9", "BOA", 300.0, 200.0, "disponível"), Linha("202", "12/2024", "BOA", 300.0, 200.0, "DISPONÍVEL")}),
            ("Outra", {Nothing, Nothing, Nothing, Linha("301", "L9", "BOA", 300.0, 200.0, "DISPONÍVEL")}))
    End Sub

    Private Shared Function Linha(ParamArray celulas() As Object) As Object()
        Return celulas
    End Function

    ' Clicks a button of the form; the file dialog it opens is given the workbook, and each
    ' message box is closed. Returns the messages shown.
    Private Function Clicar(form As Form1, botao As String) As List(Of String)
        Dim mensagens As New List(Of String)
        ' A WinForms timer ticks on the UI thread, so it still runs while PerformClick below is
        ' blocked in a modal dialog's message loop.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' The list is copied with ToArray because closing a dialog changes OpenForms; the
                ' form under test is skipped.
                For Each dialogo In Application.OpenForms.OfType(Of Form)().Where(Function(f) f IsNot form AndAlso f.Visible).ToArray()
                    ' A form whose type has the private msgbox_text field is taken as a message
                    ' box; any other visible form is taken as the file dialog.
                    Dim texto = dialogo.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If texto IsNot Nothing Then
                        mensagens.Add(CStr(texto.GetValue(dialogo)))
                        dialogo.Close()
                    Else
                        ' The file name goes into the dialog's editable combo box, and its accept
                        ' button then confirms it.
                        dialogo.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = planilha
                        CType(dialogo.AcceptButton, Button).PerformClick()
                    End If
                Next
            End Sub
        timer.Start()
        ' PerformClick returns only after the button's handler, and every dialog it opened, has
        ' finished; Dispose then stops the timer so it touches no later forms.
        CType(form.Controls(botao), Button).PerformClick()
        timer.Dispose()
        Return mensagens
    End Function

    <Fact>
    Sub ProgramaAbreForm1ComBotoesELista()
        Dim controles As String() = Nothing
        ' The timer records each open Form1's controls as "type name text" and closes the form,
        ' which lets the entry point below return.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each form In Application.OpenForms.OfType(Of Form1)().ToArray()
                    controles = form.Controls.Cast(Of Control)().Select(Function(c) $"{c.GetType().Name} {c.Name} {c.Text}").ToArray()
                    form.Close()
                Next
            End Sub
        timer.Start()
        GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        timer.Dispose()
        Assert.Contains("Button btnAbrir Abrir Excel", controles)
        Assert.Contains("Button btnGerar Gerar DXF", controles)
        ' The list has no text, hence the trailing space.
        Assert.Contains("CheckedListBox clbAbas ", controles)
    End Sub

    <Fact>
    Sub AbrirExcelMostraArquivoEListaAbas()
        Using form As New Form1
            form.Show()
            Clicar(form, "btnAbrir")
            ' The label shows only the file name, not the temp folder.
            Assert.Equal("Arquivo: retalhos.xlsx", form.Controls("lblArquivo").Text)
            Assert.Equal({"Chapas", "Sobras", "Outra"}, CType(form.Controls("clbAbas"), CheckedListBox).Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Sub GerarDxfEscrevePecasDisponiveisDasAbasMarcadas()
        ' File names follow the current culture: in pt-BR, 1250.5 reads "1250,5". The DXF keeps the dot.
        Dim cultura = CultureInfo.CurrentCulture
        Dim pastaBase = Path.Combine(pasta, "00 - RELACAO DE RETALHOS")
        ' The old culture is restored in Finally, so later tests run in the culture they started
        ' with.
        CultureInfo.CurrentCulture = New CultureInfo("pt-BR")
        Try
            Using form As New Form1
                form.Show()
                Clicar(form, "btnAbrir")
                Dim abas = CType(form.Controls("clbAbas"), CheckedListBox)
                ' Only Chapas and Sobras are checked, so Outra's 301 must give no file.
                abas.SetItemChecked(0, True)
                abas.SetItemChecked(1, True)
                Assert.Equal({"Arquivos DXF gerados com sucesso!"}, Clicar(form, "btnGerar"))
                ' A second click, without opening the workbook again, writes the files anew.
                Directory.Delete(pastaBase, True)
                ' The listing below runs after this click, so it proves that all four files are
                ' written again.
                Assert.Equal({"Arquivos DXF gerados com sucesso!"}, Clicar(form, "btnGerar"))
            End Using
        Finally
            CultureInfo.CurrentCulture = cultura
        End Try
        ' Area is width times height in mm², shown in m² with two decimals: 2500 × 1200 =
        ' 3,000,000 mm² gives 3,00; 1250.5 × 800 = 1,000,400 gives 1,00; 300 × 200 = 60,000 gives
        ' 0,06. Lots lose their spaces, a slash becomes _, and Riscada goes to RANHURADA. The
        ' ordinal sort fixes the order.
        Assert.Equal({
            "Chapas/BOA/[COD-101]-BOA-[2500x1200]-[3,00m²]-L202401.dxf",
            "Chapas/RANHURADA/[COD-102]-RISCADA-[1250,5x800]-[1,00m²]-L7.dxf",
            "Sobras/BOA/[COD-201]-BOA-[300x200]-[0,06m²]-L9.dxf",
            "Sobras/BOA/[COD-202]-BOA-[300x200]-[0,06m²]-12_2024.dxf"},
            Directory.GetFiles(pastaBase, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(pastaBase.Length + 1)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' One closed (70 = 1) four-vertex (90 = 4) LWPOLYLINE on layer 0, with corners (0,0),
        ' (1250.5,0), (1250.5,800) and (0,800) as 10/20 pairs, and lines joined by CRLF.
        Assert.Equal(String.Join(vbCrLf, "0", "SECTION", "2", "ENTITIES", "0", "LWPOLYLINE", "8", "0", "90", "4", "70", "1",
                                 "10", "0.0", "20", "0.0", "10", "1250.5", "20", "0.0", "10", "1250.5", "20", "800", "10", "0.0", "20", "800",
                                 "0", "ENDSEC", "0", "EOF"),
                     File.ReadAllText(Path.Combine(pastaBase, "Chapas/RANHURADA/[COD-102]-RISCADA-[1250,5x800]-[1,00m²]-L7.dxf")))
    End Sub

    <Fact>
    Sub GerarDxfSemArquivoOuSemAbaAvisaENaoEscreve()
        Using form As New Form1
            form.Show()
            ' Before any workbook is open, the click only warns.
            Assert.Equal({"Abra um arquivo do Excel primeiro."}, Clicar(form, "btnGerar"))
            Clicar(form, "btnAbrir")
            ' With the workbook open but no sheet checked, it warns again.
            Assert.Equal({"Selecione ao menos uma aba."}, Clicar(form, "btnGerar"))
        End Using
        ' The folder holds only the workbook, so neither click wrote output.
        Assert.Equal({"retalhos.xlsx"}, Directory.GetFileSystemEntries(pasta).Select(AddressOf Path.GetFileName))
    End Sub
End Class
