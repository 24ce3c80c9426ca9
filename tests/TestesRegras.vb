Imports LeituraDeRetornoRemessa.Testes.TestesRetorno

''' <summary>
''' As regras, os ramos e os erros em que os trabalhos se apoiam.
''' </summary>
Public Class TestesRegras

    ''' <summary>
    ''' The five refused files below go through the same window one after another, and each is
    ''' expected to add exactly one message, in file order, while the grid stays empty throughout.
    ''' </summary>
    <Fact>
    Sub ArquivosRecusados_OutraEmpresaNaoRetornoEVazio()
        Dim form As frmRetorno = AbrirRetorno("1")
        ' Um arquivo travado por outro programa não abre: só as mensagens de erro, sem queda.
        Directory.CreateDirectory(App_Path() & "Retorno")
        ' FileShare.None keeps this handle exclusive until the Using block ends, so the window's
        ' read of the file fails while btnProcurar runs; travado.Name is the full path that
        ' ResponderDialogos types into the open dialog.
        Using travado As New FileStream(App_Path() & "Retorno/travado.ret", FileMode.Create, FileAccess.Write, FileShare.None)
            ArquivoEscolhido = travado.Name
            form.btnProcurar.PerformClick()
        End Using
        Assert.Equal(2, Mensagens.Count)
        Assert.All(Mensagens, Sub(m) Assert.StartsWith("Erro: ", m))
        Mensagens.Clear()
        ' Header fields sit at fixed columns: record type at 1, company name at 47 and bank code
        ' at 77. The first file names another company and carries CNPJ 99999999000199; the second
        ' says "01REMESSA" instead of "02RETORNO"; the next three are an empty file, a Santander
        ' 240 file with "1" at 143, and a Caixa 240 file with "2" at 143.
        EscolherArquivo(form, "outra.ret", Linha(400, 1, "02RETORNO", 47, "OUTRA EMPRESA", 77, "341"), Linha(400, 1, "1", 4, "99999999000199"))
        EscolherArquivo(form, "remessa.ret", Linha(400, 1, "01REMESSA", 77, "341"), Linha(400, 1, "1", 4, "12345678000195"))
        EscolherArquivo(form, "vazio.ret")
        EscolherArquivo(form, "remessa240.ret", Linha(240, 1, "033", 143, "1"), Linha(240, 1, "033", 19, "12345678000195"))
        EscolherArquivo(form, "caixa240.ret", Linha(240, 1, "104", 143, "2"), Linha(240, 1, "104", 19, "12345678000195"))
        ' The expected list matches the five files in order. The company name appears padded to 30
        ' characters, and the empty file gives the same "pertence a empresa" text with no name
        ' after it. The two 240 files are refused with different wordings.
        Assert.Equal({"Atenção! Arquivo inválido, este arquivo pertence a empresa: " & "OUTRA EMPRESA".PadRight(30),
                      "Atenção!, Este Arquivo Não é De Retorno.",
                      "Atenção! Arquivo inválido, este arquivo pertence a empresa: ",
                      "Atenção!, Este Arquivo Não é De Retorno.",
                      "Este Arquivo Não é de Retorno !!!"}, Mensagens)
        ' None of the refused files may leave a row behind.
        Assert.Equal(0, form.dgvbaixamento.Rows.Count)
    End Sub

    <Fact>
    Sub Abrir400_LayoutsBradescoEInter()
        ' Cliente and Titulo1234 make the Bradesco detail's nosso número 12345678 (column 135)
        ' match a stored title, so column 0 shows the client's name.
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234)
        ' In this 237 layout the document number is at 38, the occurrence at 109 and the DDMMYY
        ' date at 111, so "150324" reads as 15/03/2024; with the credit field at 296 zeroed,
        ' column 11 is also expected to show 15/03/2024.
        EscolherArquivo(form, "bradesco.ret", Linha(400, 1, "02RETORNO", 77, "237"),
                        Linha(400, 1, "1", 4, "12345678000195", 38, "1234", 109, "06", 111, "150324", 135, "12345678", 147, "100324",
                              153, "0000000123456", 254, "0000000123456", 267, "0000000000000", 280, "0000000000000", 296, "000000", 319, "00"))
        Assert.Equal("Retorno Retorno (Bradesco)", form.Text)
        Assert.Equal({"CLIENTE UM LTDA", "00001234 ", "12345678", "15/03/2024", "LIQUIDAÇÃO NORMAL - ", "15/03/2024"},
                     {0, 1, 2, 3, 9, 11}.Select(Function(i) form.dgvbaixamento.Rows(0).Cells(i).Value.ToString))
        ' The Inter 077 layout moves the fields: nosso número at 71, occurrence at 90, date at 92,
        ' document at 98, value at 125 and credit date at 173. "0000000005000" is 5000 cents,
        ' shown as 50,00; no stored title has NumBanco 99988877766, so column 0 reports it as not
        ' found.
        EscolherArquivo(form, "inter.ret", Linha(400, 1, "02RETORNO", 77, "077"),
                        Linha(400, 1, "1", 4, "12345678000195", 71, "99988877766", 87, "112", 90, "06", 92, "150324", 98, "4321", 119, "100324",
                              125, "0000000005000", 160, "0000000005000", 173, "160324", 182, "CLIENTE DO INTER"))
        Assert.Equal("Retorno (INTER)", form.Text)
        Assert.Equal({"Não encontrado em Recebimentos", "00004321 ", "99988877766", "15/03/2024", " 50,00", " 50,00", "06", "PAGO", "10/03/2024", "16/03/2024"},
                     {0, 1, 2, 3, 4, 5, 8, 9, 10, 11}.Select(Function(i) form.dgvbaixamento.Rows(0).Cells(i).Value.ToString))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Sub Abrir240Inter_CgcLinhas59EBoletoMovido()
        Dim boleto As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads", "boleto-77766655544.pdf")
        Dim arquivo As String() = {Linha(240, 1, "077", 143, "2"), Linha(240, 1, "077", 19, "12345678000195"),
                                   Linha(240, 14, "T", 16, "06", 41, "77766655544", 55, "4321", 70, "10032024", 78, "000000000005000", 144, "CLIENTE INTER", 175, "59"),
                                   Linha(240, 14, "U", 18, "000000000000000", 78, "000000000005000", 123, "000000000000000", 138, "15032024", 146, "00000000"),
                                   Linha(240, 14, "T", 16, "06", 41, "11111111111", 55, "9999", 175, "30")}
        Dim form As frmRetorno = AbrirRetorno("1", "INSERT INTO recebimento (NumeroTitulo, NumBanco, Emissao, valor) VALUES ('00004321', '77766655544', '2024-01-10', 50)")
        Directory.CreateDirectory(Path.GetDirectoryName(boleto))
        File.WriteAllText(boleto, "pdf")
        EscolherArquivo(form, "inter240.ret", arquivo)
        Assert.Equal("Retorno (Banco Inter)", form.Text)
        Assert.Equal(1, form.dgvbaixamento.Rows.Count)
        Assert.Equal({"00004321 ", "77766655544", "15/03/2024", " 50,00", "06", "PAGO", "15/03/2024"},
                     {1, 2, 3, 5, 8, 9, 11}.Select(Function(i) form.dgvbaixamento.Rows(0).Cells(i).Value.ToString))
        form.btnBaixar.PerformClick()
        ' The U segment's credit date is all zeros, so the stored Pagamento is the occurrence date
        ' at 138, 15032024, which becomes 2024-03-15.
        Assert.Equal("2024-03-15", Consultar("SELECT Pagamento AS r FROM recebimento"))
        Assert.True(File.Exists(App_Path() & "NFE/BOLETOS/00004321.pdf"))
        Assert.False(File.Exists(boleto))
        Assert.Empty(Mensagens)

        ' A empresa 2 guarda o cgc com pontuação: o Inter compara o cgc como está gravado.
        form = AbrirRetorno("2")
        ' Company 2 was created with cgc '12.345.678/0001-95', so it does not equal the file's
        ' 12345678000195, and the message quotes the file's unpunctuated number.
        EscolherArquivo(form, "inter240.ret", arquivo)
        Assert.Equal({"Arquivo não pertence a esta empresa: 12345678000195"}, Mensagens)
        Assert.Equal(0, form.dgvbaixamento.Rows.Count)
    End Sub

    <Fact>
    Sub NumeroDoTitulo_BuscaPeloBancoEPreenche()
        Dim form As frmRetorno = AbrirRetorno("1", Titulo1234)
        ' All three details leave nosso número or title in doubt: the first has a blank title but
        ' NumBanco 12345678 of Titulo1234, the second a blank title and an unknown NumBanco, and
        ' the third only the title "12A".
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "12345678", "", "0000000123456", "00"),
                                               DetalheItau("06", "55555555", "", "0000000123456", "00"),
                                               DetalheItau("06", "22222222", "12A", "0000000123456", "00")))
        ' The first title is expected to be recovered through NumBanco as "00001234 ", the unknown
        ' one to stay " ", and "12A" to be zero-padded to eight characters plus a space:
        ' "00000012A ".
        Assert.Equal({"00001234 ", " ", "00000012A "}, form.dgvbaixamento.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value.ToString))
        Assert.Equal("Atenção!!! Título Não Possui Número de Documento: 55555555, Ocorrência: 06 Este Título não poderá ser baixado.", Mensagens(0))
    End Sub

    <Fact>
    Sub NumeroDoBancoZerado_ErroConferirNaoBaixado()
        ' The UPDATE sets the stored NumBanco to all zeros, matching the detail's "00000000", so
        ' columns 0 to 10 must all read "Erro, Conferir!".
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234, "UPDATE recebimento SET NumBanco = '00000000'")
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "00000000", "1234", "0000000123456", "00")))
        Assert.Equal(Enumerable.Repeat("Erro, Conferir!", 11), form.dgvbaixamento.Rows(0).Cells.Cast(Of DataGridViewCell).Take(11).Select(Function(c) CStr(c.Value)))
        form.btnBaixar.PerformClick()
        ' The flagged row is skipped by the baixa: zero records, R$ 0,00, Pagamento still NULL and
        ' no message.
        Assert.EndsWith("Foram Processados : 0 Registros, no Valor de R$ 0,00", form.txtOcorrencias.Text)
        Assert.Equal(DBNull.Value, Consultar("SELECT Pagamento AS r FROM recebimento"))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Sub BaixaPagamento_Codigos09_03_EOutros()
        ' Four titles are keyed by NumBanco 9, 3, 2 and 6, with Obs a to d; only the title for 6
        ' has a 2011 Emissao.
        Dim form As frmRetorno = AbrirRetorno("1", "INSERT INTO recebimento (NumeroTitulo, NumBanco, Emissao, Obs) VALUES ('00000009', '9', '2024-01-10', 'a'), ('00000003', '3', '2024-01-10', 'b'), ('00000002', '2', '2024-01-10', 'c'), ('00000006', '6', '2011-12-31', 'd')")
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("09", "9", "9", "0000000000000", "00"), DetalheItau("03", "3", "3", "0000000000000", "00"),
                                               DetalheItau("02", "2", "2", "0000000000000", "00"), DetalheItau("06", "6", "6", "0000000000000", "00")))
        form.btnBaixar.PerformClick()
        ' Occurrence 09 sets Pagamento to the credit date 160324 and prefixes Obs with date, code
        ' and description.
        Assert.Equal("2024-03-16|16/03/2024 - 09 - BAIXA SIMPLES -  - a", Consultar("SELECT Pagamento || '|' || Obs AS r FROM recebimento WHERE NumBanco = '9'"))
        ' SQLite's || yields NULL when either side is NULL, so ifnull keeps the row readable.
        ' Occurrence 03 leaves Pagamento empty and builds Obs from rejection "00" as "Erro Não
        ' Catalogado." followed by " Rejeitado: ".
        Assert.Equal("|16/03/2024 - 03 - ENTRADA REJEITADA -  - Erro Não Catalogado. - b Rejeitado: ", Consultar("SELECT ifnull(Pagamento, '') || '|' || Obs AS r FROM recebimento WHERE NumBanco = '3'"))
        ' Occurrence 02 stores today's date in Registro, compared against Today's string form.
        Assert.Equal(Today & "|16/03/2024 - 02 - ENTRADA CONFIRMADA -  - c", Consultar("SELECT Registro || '|' || Obs AS r FROM recebimento WHERE NumBanco = '2'"))
        ' The 06 title from 2011 must come through untouched: no Pagamento, Obs still "d".
        Assert.Equal("|d", Consultar("SELECT ifnull(Pagamento, '') || '|' || Obs AS r FROM recebimento WHERE NumBanco = '6'"))
    End Sub

    <Fact>
    Sub BaixaPagamento_EmpresaSQL()
        ' Company 2 is created with TipoBcoDados 'SQL' and TipoDataSQL '103'; this detail has a
        ' blank nosso número, so it must be matched by the title 00001234.
        Dim form As frmRetorno = AbrirRetorno("2", Cliente, Titulo1234)
        Assert.Equal("SQL", TipoBcoDados)
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "", "00001234", "0000000123456", "00")))
        Assert.Equal("CLIENTE UM LTDA", form.dgvbaixamento.Rows(0).Cells(0).Value)
        form.btnBaixar.PerformClick()
        ' The figures are SQLite's text for the stored values: 1234.56 for both value columns and
        ' 0.0 for Acrescimo.
        Assert.Equal("2024-03-16|1234.56|1234.56|0.0|16/03/2024 - 06 - LIQUIDAÇÃO NORMAL -  - obs", Consultar("SELECT Pagamento || '|' || valor || '|' || ValorPago || '|' || Acrescimo || '|' || Obs AS r FROM recebimento"))
        Assert.EndsWith("Foram Processados : 1 Registros, no Valor de R$ 1.234,56", form.txtOcorrencias.Text)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Sub EmpresaInexistente_UsaEmpresaPadrao()
        Dim form As frmRetorno = AbrirRetorno("7", Cliente, Titulo1234)
        Assert.Equal({"Empresa 7 não localizada, configurando empresa padrão(1)."}, Mensagens)
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "12345678", "1234", "0000000123456", "00")))
        Assert.Equal("CLIENTE UM LTDA", form.dgvbaixamento.Rows(0).Cells(0).Value)
        Assert.Equal(1, Mensagens.Count)
    End Sub
End Class
