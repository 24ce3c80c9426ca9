''' <summary>
''' Os trabalhos da janela Retorno, pelos seus botões, como o usuário os faz.
''' </summary>
Public Class TestesRetorno
    Const Cliente As String = "INSERT INTO clientes VALUES (1, 'CLIENTE UM LTDA')"
    Const Titulo1234 As String = "INSERT INTO recebimento (NumeroTitulo, NumBanco, idcliente, Emissao, valor, Obs) VALUES ('00001234', '12345678', 1, '2024-01-10', 1234.56, 'obs')"

    Shared Function Itau(ParamArray detalhes() As String) As String()
        Return {Linha(400, 1, "02RETORNO01COBRANCA", 47, "EMPRESA PADRAO", 77, "341")}.Concat(detalhes).Concat({Linha(400, 1, "9")}).ToArray()
    End Function

    ''' <summary>Um detalhe 341: ocorrência, nosso número, título, valores em centavos.</summary>
    Shared Function DetalheItau(ocorrencia As String, numBanco As String, titulo As String, valor As String, rejeicao As String) As String
        Return Linha(400, 1, "1", 4, "12345678000195", 86, numBanco, 109, ocorrencia, 111, "150324", 117, titulo, 147, "100324",
                     153, valor, 254, valor, 267, "0000000000000", 280, "0000000000000", 296, "160324", 319, rejeicao)
    End Function

    <Fact>
    Sub Inicio_CarregaEmpresaDoRegistro()
        Dim form As frmRetorno = AbrirRetorno("1")
        Assert.Equal("103", TipoDataSql)
        Assert.Contains("emp01.mdb", ConnectionString)
        Assert.Equal(12, form.dgvbaixamento.ColumnCount)
        Assert.True(Directory.Exists(App_Path() & "Retorno/Processados"))
        Assert.True(Directory.Exists(App_Path() & "NFE/BOLETOS"))
        Assert.Empty(Mensagens)
        form.btnSair.PerformClick()
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Sub Abrir400Itau_MostraTitulosTotaisERejeitados()
        Dim form As frmRetorno = AbrirRetorno("1", Cliente, Titulo1234)
        EscolherArquivo(form, "itau.ret", Itau(DetalheItau("06", "12345678", "1234", "0000000123456", "00"), DetalheItau("03", "87654321", "5678", "0000000010000", "08")))
        Dim linhas = form.dgvbaixamento.Rows
        Assert.Equal(2, linhas.Count)
        Assert.Equal({"CLIENTE UM LTDA", "00001234 ", "12345678", "15/03/2024", " 1.234,56", " 1.234,56", " 0,00", " 0,00", "06", "LIQUIDAÇÃO NORMAL - ", "10/03/2024", "16/03/2024"},
                     linhas(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value.ToString))
        Assert.Equal("Não encontrado em Recebimentos", linhas(1).Cells(0).Value)
        Assert.Matches("ENTRADA REJEITADA.*Nosso número inválido", linhas(1).Cells(9).Value)
        Assert.Equal(" 1.234,56", form.lblTotalPago.Text)
        Assert.Equal(" 1.234,56", form.lblTotalTit.Text)
        Assert.Equal(Color.Red, linhas(1).DefaultCellStyle.ForeColor)
        Assert.NotEqual(Color.Red, linhas(0).DefaultCellStyle.ForeColor)
        Assert.Equal({"Existem Titulos Rejeitados!" & vbNewLine & "Verifique Os Titulos Destacados"}, Mensagens)
    End Sub
End Class
