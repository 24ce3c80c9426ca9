''' <summary>
''' Os trabalhos da janela Retorno, pelos seus botões, como o usuário os faz.
''' </summary>
Public Class TestesRetorno
    ''' <summary>
    ''' The row is given positionally, so its values follow the schema's column order: id 1 and the
    ''' name that rows matched to this client show in column 0.
    ''' </summary>
    Public Const Cliente As String = "INSERT INTO clientes VALUES (1, 'CLIENTE UM LTDA')"
    ''' <summary>
    ''' NumeroTitulo 00001234 and NumBanco 12345678 are the keys the Itau, Bradesco and Santander
    ''' details use to find this title; valor 1234.56 is what a found payment of 123456 cents is
    ''' compared with.
    ''' </summary>
    Public Const Titulo1234 As String = "INSERT INTO recebimento (NumeroTitulo, NumBanco, idcliente, Emissao, valor, Obs) VALUES ('00001234', '12345678', 1, '2024-01-10', 1234.56, 'obs')"

    ''' <summary>
    ''' The header carries "02RETORNO01COBRANCA", the company at 47 and bank 341 at 77; the details
    ''' follow, and a trailer with "9" closes the file.
    ''' </summary>
    Shared Function Itau(ParamArray detalhes() As String) As String()
        Return {Linha(400, 1, "02RETORNO01COBRANCA", 47, "EMPRESA PADRAO", 77, "341")}.Concat(detalhes).Concat({Linha(400, 1, "9")}).ToArray()
    End Function

    ''' <summary>Um detalhe 341: ocorrência, nosso número, título, valores em centavos.</summary>
    Shared Function DetalheItau(ocorrencia As String, numBanco As String, titulo As String, valor As String, rejeicao As String) As String
        ' Nosso número is at 86, occurrence at 109, DDMMYY dates at 111, 147 and 296 (occurrence,
        ' due, credit), and the title at 117. The value goes to both 153 and 254, and 267 and 280
        ' are zeroed, so "0000000123456" shows as 1.234,56 twice and 0,00 twice.
        Return Linha(400, 1, "1", 4, "12345678000195", 86, numBanco, 109, ocorrencia, 111, "150324", 117, titulo, 147, "100324",
                     153, valor, 254, valor, 267, "0000000000000", 280, "0000000000000", 296, "160324", 319, rejeicao)
    End Function

    <Fact>
    Sub Inicio_CarregaEmpresaDoRegistro()
        Dim form As frmRetorno = AbrirRetorno("1")
        ' Registry code 1 must load that company's TipoDataSql and a connection string naming
        ' emp01.mdb.
        Assert.Equal("103", TipoDataSql)
        Assert.Contains("emp01.mdb", ConnectionString)
        Assert.Equal(12, form.dgvbaixamento.ColumnCount)
        ' AbrirRetorno deletes Retorno and NFE beforehand, so these folders existing proves that
        ' opening the window creates them.
        Assert.True(Directory.Exists(App_Path() & "Retorno/Processados"))
        Assert.True(Directory.Exists(App_Path() & "NFE/BOLETOS"))
        Assert.Empty(Mensagens)
        form.btnSair.PerformClick()
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Sub Abrir400Itau_MostraTitulosTotaisERejeitados()
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234)
        ' The second detail has occurrence 03, rejection "08" and a NumBanco that no stored title
        ' has.
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "12345678", "1234", "0000000123456", "00"), DetalheItau("03", "87654321", "5678", "0000000010000", "08")))
        Dim linhas = form.dgvbaixamento.Rows
        Assert.Equal(2, linhas.Count)
        ' Row 0 is checked cell by cell: dates as dd/MM/yyyy and money with a leading space and
        ' pt-BR separators.
        Assert.Equal({"CLIENTE UM LTDA", "00001234 ", "12345678", "15/03/2024", " 1.234,56", " 1.234,56", " 0,00", " 0,00", "06", "LIQUIDAÇÃO NORMAL - ", "10/03/2024", "16/03/2024"},
                     linhas(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value.ToString))
        Assert.Equal("Não encontrado em Recebimentos", linhas(1).Cells(0).Value)
        Assert.Matches("ENTRADA REJEITADA.*Nosso número inválido", linhas(1).Cells(9).Value)
        ' Both totals count only row 0's 1.234,56, not the rejected title's 100,00.
        Assert.Equal(" 1.234,56", form.lblTotalPago.Text)
        Assert.Equal(" 1.234,56", form.lblTotalTit.Text)
        Assert.Equal(Color.Red, linhas(1).DefaultCellStyle.ForeColor)
        Assert.NotEqual(Color.Red, linhas(0).DefaultCellStyle.ForeColor)
        ' A single warning is expected for the rejected rows, while the rejected row is painted
        ' red.
        Assert.Equal({"Existem Titulos Rejeitados!" & vbNewLine & "Verifique Os Titulos Destacados"}, Mensagens)
    End Sub

    <Fact>
    Sub Baixar400Itau_GravaPagamentoEMoveArquivo()
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234)
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "12345678", "1234", "0000000123456", "00")))
        form.btnBaixar.PerformClick()
        ' Pagamento takes the credit date 160324, ValorPago the paid 1234.56, and Obs is prefixed
        ' with date, code and description.
        Assert.Equal("2024-03-16|1234.56|1234.56|16/03/2024 - 06 - LIQUIDAÇÃO NORMAL -  - obs", Consultar("SELECT Pagamento || '|' || valor || '|' || ValorPago || '|' || Obs AS r FROM recebimento"))
        Assert.Contains("Titulo Numero: 00001234  Processado com Sucesso!!!", form.txtOcorrencias.Text)
        Assert.EndsWith("Foram Processados : 1 Registros, no Valor de R$ 1.234,56", form.txtOcorrencias.Text)
        ' After the baixa the processed file must sit under Processados and no longer in Retorno.
        Assert.True(File.Exists(App_Path() & "Retorno/Processados/itau.ret"))
        Assert.False(File.Exists(App_Path() & "Retorno/itau.ret"))
        Assert.Empty(Mensagens)
    End Sub

    Shared Function Santander(ParamArray titulos()() As String) As String()
        ' The header has "2" at 143 and the lot header the CNPJ at 19; each title's T and U lines
        ' then follow in order.
        Return {Linha(240, 1, "033", 143, "2"), Linha(240, 1, "033", 19, "12345678000195")}.Concat(titulos.SelectMany(Function(t) t)).ToArray()
    End Function

    ''' <summary>Os segmentos T e U de um título 240: datas DDMMAAAA, valores em centavos.</summary>
    Shared Function TituloSantander(ocorrencia As String, numBanco As String, titulo As String, valor As String, dataOcorrencia As String, dataCredito As String) As String()
        ' T carries occurrence at 16, nosso número at 41, title at 55, due date at 70, value at 78
        ' and name at 144; U carries the paid value at 78, occurrence date at 138 and credit date
        ' at 146.
        Return {Linha(240, 14, "T", 16, ocorrencia, 41, numBanco, 55, titulo, 70, "10032024", 78, valor, 144, "CLIENTE DO ARQUIVO"),
                Linha(240, 14, "U", 18, "000000000000000", 78, valor, 123, "000000000000000", 138, dataOcorrencia, 146, dataCredito)}
    End Function

    <Fact>
    Sub Abrir240Santander_DataDeCreditoEmBrancoEBaixa()
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234, "INSERT INTO recebimento (NumeroTitulo, NumBanco, idcliente, Emissao, valor) VALUES ('00005678', '87654321', 1, '2024-01-10', 50), ('01234567', '12345670', 1, '2024-01-10', 9)")
        EscolherArquivo(form, "santander.ret", Santander(TituloSantander("02", "87654321", "5678", "000000000000000", "12032024", "        "),
                                                         TituloSantander("06", "12345678", "1234", "000000000123456", "15032024", "16032024"),
                                                         TituloSantander("09", "12345670", "1234567", "000000000000000", "14032024", "00000000")))
        Assert.Equal("Retorno (Santander)", form.Text)
        Dim linhas = form.dgvbaixamento.Rows
        ' Column 0 is expected to show the name from the T segment even though the title is stored
        ' with client 1; the blank credit date makes column 11 repeat 12/03/2024.
        Assert.Equal({"CLIENTE DO ARQUIVO", "00005678 ", "87654321", "12/03/2024", "02", "ENTRADA CONFIRMADA - ", "12/03/2024"},
                     {0, 1, 2, 3, 8, 9, 11}.Select(Function(i) linhas(0).Cells(i).Value.ToString))
        Assert.Equal({"00001234 ", "15/03/2024", " 1.234,56", " 1.234,56", "06", "10/03/2024", "16/03/2024"},
                     {1, 3, 4, 5, 8, 10, 11}.Select(Function(i) linhas(1).Cells(i).Value.ToString))
        ' Sete algarismos também ganham o zero à esquerda; crédito zerado usa a data da ocorrência.
        Assert.Equal({"01234567 ", "14/03/2024"}, {1, 11}.Select(Function(i) linhas(2).Cells(i).Value.ToString))
        ' Only the 06 title carries a value, so the paid total is its 1.234,56 alone.
        Assert.Equal(" 1.234,56", form.lblTotalPago.Text)
        form.btnBaixar.PerformClick()
        Assert.Equal(Today & "|12/03/2024 - 02 - ENTRADA CONFIRMADA -  - ", Consultar("SELECT Registro || '|' || Obs AS r FROM recebimento WHERE NumBanco = '87654321'"))
        Assert.Equal("2024-03-16|1234.56", Consultar("SELECT Pagamento || '|' || ValorPago AS r FROM recebimento WHERE NumBanco = '12345678'"))
        ' The zeroed credit date makes Pagamento fall back to the occurrence date 14032024.
        Assert.Equal("2024-03-14", Consultar("SELECT Pagamento AS r FROM recebimento WHERE NumBanco = '12345670'"))
        Assert.True(File.Exists(App_Path() & "Retorno/Processados/santander.ret"))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Sub Limpar_EBaixarSemArquivoRecusado()
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234)
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "12345678", "1234", "0000000123456", "00")))
        ' Limpar must empty both grid and path, after which btnBaixar refuses with one message and
        ' writes nothing.
        form.bntLimpar.PerformClick()
        Assert.Equal(0, form.dgvbaixamento.Rows.Count)
        Assert.Equal("", form.txtCaminho.Text)
        form.btnBaixar.PerformClick()
        Assert.Equal({"Nenhum Arquivo Selecionado !"}, Mensagens)
        Assert.Equal(DBNull.Value, Consultar("SELECT Pagamento AS r FROM recebimento"))
    End Sub

    <Fact>
    Sub PegaValorTituloEVerificaNumBanco()
        ' The inserted rows add values 100, 50 and 30; 100 and 50 have a Pagamento, 1234.56 and 30
        ' have none.
        Dim form As frmRetorno = AbrirRetorno("1", Titulo1234,
            "INSERT INTO recebimento (NumBanco, Emissao, valor, Pagamento) VALUES ('1', '2024-01-10', 100, '2024-03-15'), ('2', '2024-01-10', 50, '2024-03-16'), (NULL, '2024-01-10', 30, NULL)")
        Dim con As Object = OleDb("OleDbConnection", ConnectionString)
        con.Open()
        ' The expected figures are sums of those values: 100+50=150 for the paid rows,
        ' 1234.56+30=1264.56 for the unpaid ones, and 100 for the row paid on 03/15/2024, written
        ' month first; 03/17/2024 matches no row.
        Assert.Equal(" 150,00", form.pegaValorTitulo(con, 1))
        Assert.Equal(" 1.264,56", form.pegaValorTitulo(con, 2))
        Assert.Equal(" 100,00", form.pegaValorTitulo(con, 3, "03/15/2024"))
        Assert.Equal("Verifique se o mesmo existe no banco !", form.pegaValorTitulo(con, 3, "03/17/2024"))
        Dim cmd As Object = OleDb("OleDbCommand", "", con)
        ' verificaNumBanco is expected to return the NumBanco when a stored title has it and ""
        ' when none does.
        Assert.Equal("12345678", form.verificaNumBanco(cmd, "12345678", Nothing))
        Assert.Equal("", form.verificaNumBanco(cmd, "99999999", Nothing))
        con.Close()
        Assert.Empty(Mensagens)
    End Sub
End Class
