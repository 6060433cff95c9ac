' Lets the user pick an Excel workbook, lists its worksheets, and writes one DXF rectangle for
' each row marked DISPONÍVEL on each checked sheet. Opening a workbook starts an Excel instance
' held in two fields, and btnGerar reuses it. After generating, btnGerar closes and releases both,
' so a later run reopens the file from the saved path. Output goes under a "00 - RELACAO DE
' RETALHOS" folder beside the workbook, split by sheet and then by quality. FecharExcel runs
' before each new open and when the form closes.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Form1
    ''' <summary>
    ''' Keeps the chosen path even after Excel is closed, so a later generate can reopen the same
    ''' file.
    ''' </summary>
    Dim caminhoArquivoExcel As String
    Dim appExcel As Excel.Application
    Dim wbExcel As Excel.Workbook

    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Planilhas Excel|*.xlsx;*.xlsm;*.xls"
        If ofd.ShowDialog() = DialogResult.OK Then
            caminhoArquivoExcel = ofd.FileName
            lblArquivo.Text = "Arquivo: " & Path.GetFileName(caminhoArquivoExcel)

            ' Releases any earlier instance first, so these fields hold at most one Excel process
            ' and workbook.
            FecharExcel()
            appExcel = New Excel.Application
            wbExcel = appExcel.Workbooks.Open(caminhoArquivoExcel)

            clbAbas.Items.Clear()
            ' The checklist holds sheet names, and btnGerar later looks sheets up by these names.
            For Each ws As Excel.Worksheet In wbExcel.Sheets
                clbAbas.Items.Add(ws.Name)
            Next
        End If
    End Sub


    Private Sub btnGerar_Click(sender As Object, e As EventArgs) Handles btnGerar.Click
        ' Before any file is chosen the field is Nothing, and VB's string = treats Nothing as
        ' equal to "", so this check also catches that case.
        If caminhoArquivoExcel = "" Then
            MessageBox.Show("Abra um arquivo do Excel primeiro.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If clbAbas.CheckedItems.Count = 0 Then
            MessageBox.Show("Selecione ao menos uma aba.", "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Um "Gerar DXF" anterior fechou o Excel: abre a planilha de novo
        If wbExcel Is Nothing Then
            appExcel = New Excel.Application
            wbExcel = appExcel.Workbooks.Open(caminhoArquivoExcel)
        End If

        Dim pastaBase = Path.Combine(Path.GetDirectoryName(caminhoArquivoExcel), "00 - RELACAO DE RETALHOS")
        If Not Directory.Exists(pastaBase) Then Directory.CreateDirectory(pastaBase)

        Dim abasComErro As Integer = 0
        For Each abaNome As String In clbAbas.CheckedItems
            Dim ws As Excel.Worksheet = Nothing
            Try
                ' A missing sheet is reported and counted, then skipped, while the remaining
                ' checked sheets are still processed.
                ws = wbExcel.Sheets(abaNome)
            Catch ex As Exception
                MessageBox.Show("Erro ao acessar aba: " & abaNome & vbCrLf & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                abasComErro += 1
                Continue For
            End Try

            Dim pastaAba = Path.Combine(pastaBase, abaNome)
            If Not Directory.Exists(pastaAba) Then Directory.CreateDirectory(pastaAba)

            ' Reading starts at row 4 and stops at the first row whose column A is empty or blank,
            ' so rows after a gap are never read.
            Dim linha As Integer = 4
            While ws.Cells(linha, 1).Value IsNot Nothing AndAlso ws.Cells(linha, 1).Value.ToString.Trim <> ""
                ' .Text returns the cell as displayed, so the values carry the sheet's number
                ' formatting and units.
                Dim cod = ws.Cells(linha, 1).Text.ToString.Trim
                Dim lote = ws.Cells(linha, 2).Text.ToString.Trim
                Dim qualidade = UCase(ws.Cells(linha, 3).Text.ToString.Trim)
                ' A displayed "1250 mm" becomes "1250", which parses to 1250.
                Dim lar = ws.Cells(linha, 4).Text.ToString.Replace(" mm", "").Trim
                Dim alt = ws.Cells(linha, 5).Text.ToString.Replace(" mm", "").Trim
                Dim status = UCase(ws.Cells(linha, 6).Text.ToString.Trim)

                Dim larg As Double
                Dim alt_val As Double
                ' Rows with a non-numeric width or height are skipped silently and are not counted
                ' as errors.
                If Not Double.TryParse(lar, larg) Or Not Double.TryParse(alt, alt_val) Then
                    linha += 1
                    Continue While
                End If

                ' Verifica se o status é "DISPONÍVEL"
                If status = "DISPONÍVEL" Then
                    ' Formato da área (m²) com 2 casas decimais
                    Dim area As Double = (larg * alt_val) / 1000000
                    ' For example, 1250 x 800 gives 1,000,000 / 1,000,000 = 1, which becomes
                    ' "1.00m²" (the separator follows the current culture).
                    Dim areaStr As String = Format(area, "0.00") & "m²"

                    ' Define subpasta da qualidade
                    ' Any quality other than "BOA", including blank, goes to RANHURADA.
                    Dim subQualidade = If(qualidade = "BOA", "BOA", "RANHURADA")
                    Dim pastaQualidade = Path.Combine(pastaAba, subQualidade)
                    If Not Directory.Exists(pastaQualidade) Then Directory.CreateDirectory(pastaQualidade)

                    ' Nome do arquivo
                    Dim nomeArquivo = $"[COD-{cod}]-{qualidade}-[{larg}x{alt_val}]-[{areaStr}]-{lote.Replace(" ", "")}.dxf"
                    ' Caracteres que não valem em nome de arquivo (como / ou :) viram "_"
                    nomeArquivo = String.Join("_", nomeArquivo.Split(Path.GetInvalidFileNameChars()))
                    ' WriteAllText replaces any file already at this path, so rows with identical
                    ' fields end in a single file.
                    Dim caminhoArquivo = Path.Combine(pastaQualidade, nomeArquivo)

                    ' Gerar DXF
                    ' Invariant culture keeps a dot as the decimal separator in the DXF. The
                    ' file name above uses the current culture, so 1250.5 may appear there as
                    ' "1250,5".
                    Dim largDxf As String = larg.ToString(Globalization.CultureInfo.InvariantCulture)
                    Dim altDxf As String = alt_val.ToString(Globalization.CultureInfo.InvariantCulture)
                    ' A minimal DXF with only an ENTITIES section: one LWPOLYLINE on layer 0 with
                    ' 4 vertices (group 90) and the closed flag (group 70 = 1). Its corners are
                    ' (0,0), (w,0), (w,h) and (0,h).
                    Dim dxfContent As String = "0" & vbCrLf & "SECTION" & vbCrLf & "2" & vbCrLf & "ENTITIES" & vbCrLf
                    dxfContent &= "0" & vbCrLf & "LWPOLYLINE" & vbCrLf & "8" & vbCrLf & "0" & vbCrLf
                    dxfContent &= "90" & vbCrLf & "4" & vbCrLf & "70" & vbCrLf & "1" & vbCrLf
                    dxfContent &= "10" & vbCrLf & "0.0" & vbCrLf & "20" & vbCrLf & "0.0" & vbCrLf
                    dxfContent &= "10" & vbCrLf & largDxf & vbCrLf & "20" & vbCrLf & "0.0" & vbCrLf
                    dxfContent &= "10" & vbCrLf & largDxf & vbCrLf & "20" & vbCrLf & altDxf & vbCrLf
                    dxfContent &= "10" & vbCrLf & "0.0" & vbCrLf & "20" & vbCrLf & altDxf & vbCrLf
                    dxfContent &= "0" & vbCrLf & "ENDSEC" & vbCrLf & "0" & vbCrLf & "EOF"

                    File.WriteAllText(caminhoArquivo, dxfContent)
                End If

                linha += 1
            End While
        Next

        ' The success message appears only when every checked sheet was found. An exception from a
        ' file write leaves the sub before this point.
        If abasComErro = 0 Then MessageBox.Show("Arquivos DXF gerados com sucesso!", "Sucesso", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Fechar Excel corretamente
        Try
            ' Closing here sets wbExcel to Nothing, and that is why the next generate reopens the
            ' workbook.
            If wbExcel IsNot Nothing Then
                wbExcel.Close(False)
                ReleaseComObject(wbExcel)
                wbExcel = Nothing
            End If
            If appExcel IsNot Nothing Then
                appExcel.Quit()
                ReleaseComObject(appExcel)
                appExcel = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("Erro ao fechar o Excel: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ' Fecha a planilha e o Excel abertos antes, ao abrir outra planilha ou fechar a janela
    Private Sub FecharExcel()
        ' Close(False) discards unsaved changes without prompting the user.
        If wbExcel IsNot Nothing Then wbExcel.Close(False) : ReleaseComObject(wbExcel) : wbExcel = Nothing
        If appExcel IsNot Nothing Then appExcel.Quit() : ReleaseComObject(appExcel) : appExcel = Nothing
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        FecharExcel()
    End Sub

    ''' <summary>
    ''' Releases the COM reference and then forces a collection and finalizer pass, so the Excel
    ''' process can exit. Errors from the release are ignored.
    ''' </summary>
    Private Sub ReleaseComObject(obj As Object)
        Try
            If obj IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                obj = Nothing
            End If
        Catch
            obj = Nothing
        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub
End Class
