Imports System.Globalization
Imports System.IO
Imports System.IO.Compression

' Writes a small .xlsx for the tests. Each sheet is a name and its rows from row 1; a row that is
' Nothing is left out of the file. In a row, Nothing is an empty cell, a String is text, a Double
' a number and an Integer a number in the format 0" mm".
Module PlanilhaDeTeste
    Sub Gravar(caminho As String, ParamArray abas() As (Nome As String, Linhas As Object()()))
        Const ns = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Dim livro = "", relacoes = "<Relationship Id=""s"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/styles"" Target=""styles.xml""/>"
        Using zip = ZipFile.Open(caminho, ZipArchiveMode.Create)
            For i = 1 To abas.Length
                livro &= $"<sheet name=""{abas(i - 1).Nome}"" sheetId=""{i}"" r:id=""r{i}""/>"
                relacoes &= $"<Relationship Id=""r{i}"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet{i}.xml""/>"
                Dim dados = ""
                For r = 1 To abas(i - 1).Linhas.Length
                    If abas(i - 1).Linhas(r - 1) Is Nothing Then Continue For
                    dados &= $"<row r=""{r}"">"
                    For Each celula In abas(i - 1).Linhas(r - 1)
                        If celula Is Nothing Then
                            dados &= "<c/>"
                        ElseIf TypeOf celula Is String Then
                            dados &= $"<c t=""inlineStr""><is><t>{celula}</t></is></c>"
                        Else
                            dados &= $"<c{If(TypeOf celula Is Integer, " s=""1""", "")}><v>{Convert.ToString(celula, CultureInfo.InvariantCulture)}</v></c>"
                        End If
                    Next
                    dados &= "</row>"
                Next
                Escrever(zip, $"xl/worksheets/sheet{i}.xml", $"<worksheet xmlns=""{ns}""><sheetData>{dados}</sheetData></worksheet>")
            Next
            Escrever(zip, "xl/workbook.xml", $"<workbook xmlns=""{ns}"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets>{livro}</sheets></workbook>")
            Escrever(zip, "xl/_rels/workbook.xml.rels", $"<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">{relacoes}</Relationships>")
            Escrever(zip, "xl/styles.xml", $"<styleSheet xmlns=""{ns}""><numFmts><numFmt numFmtId=""164"" formatCode=""0&quot; mm&quot;""/></numFmts><cellXfs><xf numFmtId=""0""/><xf numFmtId=""164"" applyNumberFormat=""1""/></cellXfs></styleSheet>")
        End Using
    End Sub

    Private Sub Escrever(zip As ZipArchive, nome As String, xml As String)
        Using escritor As New StreamWriter(zip.CreateEntry(nome).Open())
            escritor.Write(xml)
        End Using
    End Sub
End Module
