' Reads a bank return file in either a 400-column or a 240-column layout, shows one grid row per
' title record, and then writes each row's payment or status back into the recebimento table.
' btnProcurar_Click opens the file and checks that its company identifier matches the loaded
' company. It then calls populaGrid, which reopens the file and hands it to populaGrid400,
' populaGrid240 or populaGrid240Inter according to the first line. Those parsers fill form-level
' fields from fixed character positions and pass them to addLinha, which looks up occurrence
' descriptions and adds the row. btnBaixar_Click walks the grid, calls baixaPagamento for each
' usable row, and moves the file into Retorno\Processados. frmRetorno_Load must run first, because
' it loads the company and sets ConnectionString and TipoBcoDados, which every query relies on.
Imports System.IO
Imports System.Data.OleDb
Imports LeituraDeRetornoRemessa.Model

Public Class frmRetorno
    ''' <summary>
    ''' OEmpresas does the company lookups. EMpresas holds the current company record:
    ''' CarregarEmpresas replaces it, and AbreBancoDados may replace it again. Its cgc is what each
    ''' opened file is checked against.
    ''' </summary>
    Dim OEmpresas As New BLL.Empresa
    Dim EMpresas As New Model.Empresa
    Dim AbrirComo As New OpenFileDialog
    Dim caminho As DialogResult
    ''' <summary>
    ''' Shared reader. It is opened in btnProcurar_Click and again in populaGrid, and the parser
    ''' subs keep reading from wherever the previous reader call left off.
    ''' </summary>
    Dim fluxoTexto As StreamReader
    Dim Arquivo As String
    ''' <summary>
    ''' addLinha and getDescricaoOcorrencia read positions 319-320 from this field, so it must hold
    ''' the current detail line when they are called.
    ''' </summary>
    Dim retorno As String                                'Armazena linha a linha do restorno 
    Dim Nome As String
    Dim NúmeroSeqDoArquivo As String
    Dim DataCrédito As String
    Dim NumeroDoTitulo As String
    Dim DacNumeroDoTitulo As String
    Dim ocorrencia As String
    Dim Dataocorrencia As String
    Dim DataCredito As String
    ''' <summary>
    ''' Monetary fields are parsed from fixed-width digit runs divided by 100, so "0000000012345"
    ''' becomes 123.45.
    ''' </summary>
    Dim ValorTítulo As Double
    Dim ValorPago As Double
    Dim QtdePagos As Integer
    Dim MultaJuros As Double
    Dim CodLiquidação As String
    Dim SeqRegistros As String
    Dim valor As Double
    ''' <summary>
    ''' Running total of paid amounts. baixaPagamento adds to it for each payment row, and
    ''' btnBaixar_Click resets it to zero before its loop.
    ''' </summary>
    Dim TotalPago As Decimal
    Dim Valor2 As Double
    Dim contareg As Integer
    Dim tipoLinha As String
    Dim numeroBanco As String
    Dim ocorrenciaTitulo As String
    Dim vecto As String
    Dim carteira As String
    Dim tarifaCobranca As Double
    Dim outrosCreditos As Double
    ''' <summary>
    ''' Bank code taken from the header. It selects the field layout in populaGrid400, the
    ''' description source in getDescricaoOcorrencia, and whether baixaPagamento looks for a
    ''' downloaded document.
    ''' </summary>
    Dim codBanco As String
    ''' <summary>
    ''' Built up by getDescricaoOcorrencia and cleared by addLinha after each row, so each row's
    ''' text starts empty.
    ''' </summary>
    Dim descOcorrencia As String
    ''' <summary>
    ''' Form-level connection used by populaGrid400 and AbreBancoDados. btnBaixar_Click and
    ''' baixaPagamento declare their own local connections with the same name.
    ''' </summary>
    Dim conexao As OleDbConnection
    Dim cmd As OleDbCommand
    Dim mydr As OleDbDataReader
    Dim NomeArquivo As String

    ''' <summary>
    ''' Picks a return file, validates it against the current company and fills the grid. Cancelling
    ''' the dialog leaves the form exactly as it was.
    ''' </summary>
    Private Sub btnProcurar_Click(sender As Object, e As EventArgs) Handles btnProcurar.Click

        AbrirComo.InitialDirectory = App_Path() & "Retorno"
        AbrirComo.Title = "Abrir como"
        AbrirComo.FileName = "Nome Arquivo"
        AbrirComo.Filter = "Arquivos de Retorno|*.ret; *.txt"
        caminho = AbrirComo.ShowDialog()
        If caminho = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' The form is cleared before validation. A rejected file therefore leaves an empty grid
        ' and an empty txtCaminho.
        limpar()
        Arquivo = AbrirComo.FileName
        ' Only the bare file name is kept. btnBaixar_Click moves a file of this name out of
        ' App_Path\Retorno, whatever folder it was actually opened from.
        NomeArquivo = AbrirComo.SafeFileName
        '== Obter Nome da Empresa
        Try
            fluxoTexto = New StreamReader(Arquivo)
            retorno = fluxoTexto.ReadLine
            Dim Empresa As String
            ' Positions 47-76 of the first line are used only to name the file's owner in the
            ' rejection message.
            Empresa = Mid(retorno, 47, 30)
            retorno = fluxoTexto.ReadLine
            ' Positions 4-17 of the second line (19-32 of a 240-column lot header) hold a 14-character
            ' company identifier, compared with cgc once its dots, slashes and dashes are removed.
            ' On a mismatch the sub exits with the grid cleared and txtCaminho empty, so btnBaixar
            ' refuses to run.
            If EliminaPontoseBarras(EMpresas.cgc) <> Trim(Mid(retorno, If(Len(retorno) = 400, 4, 19), 14)) Then
                MsgBox("Atenção! Arquivo inválido, este arquivo pertence a empresa: " & Empresa, MsgBoxStyle.Critical)
                Exit Sub
            End If
        Catch excpt As Exception
            ' An exception here does not stop the sub. Execution continues below: txtCaminho is
            ' filled and populaGrid tries to read the file again.
            MsgBox("Erro: " & excpt.Message, MsgBoxStyle.Information, "Garmevio!")
        Finally
            ' Finally also runs after the Exit Sub above, so the reader is closed on the
            ' rejected-company path too. A file that could not be opened leaves no reader to close.
            fluxoTexto?.Close()
        End Try

        If Arquivo = Nothing Then
            MessageBox.Show("Arquivo Invalido", "Abrir Como", MessageBoxButtons.OK)
        Else
            txtCaminho.Text = AbrirComo.FileName
        End If

        ' Order matters. calculaValorTotal and destacarTitulos read cells 4, 5 and 8 of the rows
        ' that populaGrid has just added.
        populaGrid()
        calculaValorTotal()
        ' Rows whose Cod. Ocorrencia is "03" are painted red.
        destacarTitulos("03", Color.Red)

    End Sub

    ''' <summary>
    ''' Compares the trimmed column 8 of every row with the given code and paints each match in the
    ''' given colour. The message box appears once, however many rows matched; for example, two "03"
    ''' rows give two red rows and one message.
    ''' </summary>
    Public Sub destacarTitulos(ocorrencia As String, cor As Color)
        Dim Existe As Boolean = False
        For Each linha As DataGridViewRow In dgvbaixamento.Rows
            ' Cells loaded from a database can hold DBNull. Skipping them here keeps Trim from
            ' being called on that value.
            If IsDBNull(linha.Cells(8).Value) = False Then
                If Trim(linha.Cells(8).Value) = ocorrencia Then
                    linha.DefaultCellStyle.ForeColor = cor
                    Existe = True
                End If
            End If
        Next
        If Existe = True Then
            MsgBox("Existem Titulos Rejeitados!" & vbNewLine & "Verifique Os Titulos Destacados", MsgBoxStyle.Information, "Garmevio!")
        End If
    End Sub

    Private Sub btnBaixar_Click(sender As Object, e As EventArgs) Handles btnBaixar.Click

        ' txtCaminho is filled only after a file passes the company check in btnProcurar_Click. An
        ' empty box means there is nothing valid to post.
        If txtCaminho.Text = "" Then
            MsgBox("Nenhum Arquivo Selecionado !")
            Exit Sub
        End If

        Dim conexao As OleDbConnection = New OleDbConnection(ConnectionString)
        Me.Cursor = Cursors.WaitCursor

        Try
            If conexao.State = ConnectionState.Closed Then conexao.Open()
            ' These counters are incremented inside baixaPagamento. Assigning Nothing to the
            ' Decimal total sets it to zero.
            QtdePagos = 0
            TotalPago = Nothing
            For Each linha As DataGridViewRow In dgvbaixamento.Rows
                ' Rows are skipped when addLinha marked them as errors (Nome cell "Erro,
                ' Conferir!") or when the title number contains "/", which the parsers warned
                ' about. Arguments are passed by column: name, paid (5), credit date (11, received
                ' as the Date DataOcorrencia), title (1), bank number (2), code (8), description
                ' (9), fine/interest (6, as acrescimo) and title value (4).
                If Not dgvbaixamento.Rows(linha.Index).Cells(0).Value.ToString() = "Erro, Conferir!" AndAlso Not dgvbaixamento.Rows(linha.Index).Cells(1).Value.ToString().Contains("/") Then
                    baixaPagamento(dgvbaixamento.Rows(linha.Index).Cells(0).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(5).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(11).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(1).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(2).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(8).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(9).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(6).Value.ToString(), dgvbaixamento.Rows(linha.Index).Cells(4).Value.ToString())
                End If
            Next
            ' The summary line reports the count and total that baixaPagamento accumulated during
            ' the loop.
            txtOcorrencias.Text &= vbNewLine & "Operação Concluída, Foram Processados : " & QtdePagos & " Registros, no Valor de R$ " & Format(TotalPago, "##,##0.00")
            rolarBarra()
            If conexao.State = ConnectionState.Open Then conexao.Close()
            ' File.Move throws when the destination already exists, so an earlier processed copy
            ' with the same name is deleted first.
            If File.Exists(App_Path() & "\Retorno\Processados\" & NomeArquivo) Then
                File.Delete(App_Path() & "\Retorno\Processados\" & NomeArquivo)
            End If
            ' If the move fails, the Catch shows the error. The database updates already made by
            ' the loop stay in place.
            File.Move(App_Path() & "\Retorno\" & NomeArquivo, App_Path() & "\Retorno\Processados\" & NomeArquivo)
        Catch excep As Exception
            MsgBox("Erro: " & excep.Message, MsgBoxStyle.Information, "Garmevio")

        Finally
            conexao.Close()
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Expects retorno to hold the header line of a 400-column file. Positions 3-9 must read
    ''' "RETORNO", and positions 77-79 give the bank code used to choose the detail layout.
    ''' </summary>
    Public Sub populaGrid400()

        If Mid(retorno, 3, 7) <> "RETORNO" Then
            MsgBox("Atenção!, Este Arquivo Não é De Retorno.", MsgBoxStyle.Critical)
            fluxoTexto.Close()
            Exit Sub
        Else
            codBanco = Trim(Mid(retorno, 77, 3))
        End If
        '==Consiste Códigos de ocorrencias
        ocorrencia = Trim(Mid(retorno, 1, 2))
        'Abertura Conexao de Ocorrencias
        If conOcorrencia.State = ConnectionState.Closed Then
            conOcorrencia.Open()
        End If

        ' Connection for the recebimento lookup that labels each row with the client name.
        conexao = New OleDbConnection(ConnectionString)
        If conexao.State = ConnectionState.Closed Then conexao.Open()
        ' Reads every remaining line. Only lines whose first character is "1" are parsed as title
        ' records; the other lines pass through to the "/" check at the end of the loop body.
        While fluxoTexto.EndOfStream = False
            retorno = fluxoTexto.ReadLine
            tipoLinha = Mid(retorno, 1, 1)
            If tipoLinha = "1" Then
                ' Field positions depend on codBanco. A code matching none of the cases leaves
                ' every field with the value from the previous detail record.
                Select Case codBanco
                    Case 341
                        Nome = Trim(Mid(retorno, 325, 30))
                        numeroBanco = Trim(Mid(retorno, 86, 9))
                        NumeroDoTitulo = Trim(Mid(retorno, 117, 10))
                        ocorrenciaTitulo = Trim(Mid(retorno, 109, 2))
                        ' Joins the six-digit DDMMYY field into dd/mm/yy form with "20" prefixed
                        ' to the year.
                        vecto = Mid(retorno, 147, 2) & "/" & Mid(retorno, 149, 2) & "/20" & Mid(retorno, 151, 2)
                        carteira = Mid(retorno, 108, 1)
                        Dataocorrencia = Mid(retorno, 111, 2) & "/" & Mid(retorno, 113, 2) & "/20" & Mid(retorno, 115, 2)
                        DataCredito = Mid(retorno, 296, 2) & "/" & Mid(retorno, 298, 2) & "/20" & Mid(retorno, 300, 2)
                        ' A blank or all-zero credit date falls back to the occurrence date, so
                        ' the Data Credito column is never left as a placeholder.
                        If DataCredito = "  /  /20  " Or DataCredito = "00/00/2000" Then DataCredito = Dataocorrencia
                        ' The 13-digit field divided by 100 gives reais. It is formatted as
                        ' currency, "." is removed, and the result is converted back to Double on
                        ' assignment; a field of 0000000123456 gives 1234.56.
                        ValorPago = FormatCurrency(Mid(retorno, 254, 13) / 100, , , , ).Replace(".", "")
                        MultaJuros = FormatCurrency(Mid(retorno, 267, 13) / 100, , , , ).Replace(".", "")
                        outrosCreditos = FormatCurrency(Mid(retorno, 280, 13) / 100, , , , ).Replace(".", "")
                        ValorTítulo = FormatCurrency(Mid(retorno, 153, 13) / 100, , , , ).Replace(".", "")

                    Case 237
                        Nome = "Nao Informado"
                        numeroBanco = Trim(Mid(retorno, 135, 12))
                        NumeroDoTitulo = Trim(Mid(retorno, 117, 10))
                        ' The caption is appended on every detail record of this bank.
                        Me.Text &= " Retorno (Bradesco)"
                        ' When positions 117-126 are blank, the title number is taken from
                        ' positions 38-47 instead.
                        If NumeroDoTitulo.Trim = "" Then NumeroDoTitulo = Trim(Mid(retorno, 38, 10))
                        ocorrenciaTitulo = Trim(Mid(retorno, 109, 2))
                        vecto = Mid(retorno, 147, 2) & "/" & Mid(retorno, 149, 2) & "/20" & Mid(retorno, 151, 2)
                        carteira = Mid(retorno, 108, 1)
                        Dataocorrencia = Mid(retorno, 111, 2) & "/" & Mid(retorno, 113, 2) & "/20" & Mid(retorno, 115, 2)
                        DataCredito = Mid(retorno, 296, 2) & "/" & Mid(retorno, 298, 2) & "/20" & Mid(retorno, 300, 2)
                        If DataCredito = "  /  /20  " Or DataCredito = "00/00/2000" Then DataCredito = Dataocorrencia
                        ValorPago = FormatCurrency(Mid(retorno, 254, 13) / 100, , , , ).Replace(".", "")
                        MultaJuros = FormatCurrency(Mid(retorno, 267, 13) / 100, , , , ).Replace(".", "")
                        outrosCreditos = FormatCurrency(Mid(retorno, 280, 13) / 100, , , , ).Replace(".", "")
                        ValorTítulo = FormatCurrency(Mid(retorno, 153, 13) / 100, , , , ).Replace(".", "")

                    ' This layout has no fine or other-credit fields, so both are zero. The
                    ' adjustment below then leaves ValorPago unchanged.
                    Case "077"
                        Nome = Trim(Mid(retorno, 182, 40))
                        numeroBanco = Trim(Mid(retorno, 71, 11))
                        Me.Text = "Retorno (INTER)"
                        ocorrenciaTitulo = Trim(Mid(retorno, 90, 2))
                        vecto = Mid(retorno, 119, 2) & "/" & Mid(retorno, 121, 2) & "/20" & Mid(retorno, 123, 2)
                        carteira = Mid(retorno, 87, 3)
                        NumeroDoTitulo = Trim(Mid(retorno, 98, 10))
                        Dataocorrencia = Mid(retorno, 92, 2) & "/" & Mid(retorno, 94, 2) & "/20" & Mid(retorno, 96, 2)
                        DataCredito = Mid(retorno, 173, 2) & "/" & Mid(retorno, 175, 2) & "/20" & Mid(retorno, 177, 2)
                        If DataCredito = "  /  /20  " Or DataCredito = "00/00/2000" Then DataCredito = Dataocorrencia
                        ValorPago = FormatCurrency(Mid(retorno, 160, 13) / 100, , , , ).Replace(".", "")
                        MultaJuros = 0
                        outrosCreditos = 0
                        ValorTítulo = FormatCurrency(Mid(retorno, 125, 13) / 100, , , , ).Replace(".", "")
                        MultaJuros += outrosCreditos
                        ValorPago -= MultaJuros
                End Select

                ' On SQL databases the title is looked up by its number; on others it is looked up
                ' by the bank's number. Both queries only consider titles issued after 2017-01-01.
                Dim filtro As String
                If TipoBcoDados = "SQL" Then
                    mysql = "select * from recebimento,clientes where numerotitulo=? and idcliente=codigocliente and emissao >'2017/01/01' "
                    filtro = NumeroDoTitulo
                Else
                    mysql = "select * from recebimento,clientes where numbanco=? and idcliente=codigocliente and emissao >#2017/01/01# "
                    filtro = numeroBanco
                End If

                cmd = New OleDbCommand(mysql, conexao)
                ' A Nothing filter is sent as an empty string, so the query runs and simply finds
                ' no row.
                cmd.Parameters.AddWithValue("?", If(filtro, ""))
                Try
                    ' Only the first matching row is used. The name is cut to 35 characters, and
                    ' when a positive paid amount differs from the stored valor, the stored value
                    ' is appended for visual checking; for example, stored 100 and paid 102.5 give
                    ' "NAME     ==> valor 100".
                    mydr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                    If mydr.Read Then
                        Nome = Mid(mydr("razaosocial"), 1, 35)
                        If ValorPago > 0 Then
                            If mydr("valor") <> ValorPago Then Nome = Nome & "     ==> valor " & mydr("valor")
                        End If
                    Else
                        Nome = "Não encontrado em Recebimentos"
                    End If
                Catch excEmp As Exception
                    ' On a query error the row is still added, carrying the name parsed from the
                    ' file.
                    MsgBox("Erro: " & Err.Description)
                End Try
                ' The grid row is built from the values as they stand here. The adjustment just
                ' below changes only the form fields, after the row has been added.
                addLinha(Nome, NumeroDoTitulo, numeroBanco, Dataocorrencia, Replace(FormatCurrency(ValorTítulo, , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(ValorPago), , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(MultaJuros), , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(outrosCreditos), , , , ), "R$", ""), ocorrenciaTitulo, vecto, DataCredito)
                MultaJuros += outrosCreditos
                ValorPago -= MultaJuros

            End If
            ' This runs after every line, including non-detail lines, using the last parsed title
            ' number. Rows with "/" are later skipped by btnBaixar_Click.
            If NumeroDoTitulo.Contains("/") Then
                MsgBox("Titulo Nº " & NumeroDoTitulo & vbNewLine & "Contem o Caracter '/'. Favor Verificar")
            End If

        End While

        ' Both connections are closed only when conOcorrencia is open. populaGrid's Finally closes
        ' them again in any case.
        If conOcorrencia.State = ConnectionState.Open Then
            conOcorrencia.Close()
            conexao.Close()
        End If

    End Sub

    ''' <summary>
    ''' Expects retorno to hold the file header. A header beginning with "077" is handed to
    ''' populaGrid240Inter. Any other header must have "2" at position 143 to be accepted.
    ''' </summary>
    Public Sub populaGrid240()
        If Mid(retorno, 1, 3) = "077" Then
            populaGrid240Inter()
            Exit Sub
        End If

        If Mid(retorno, 143, 1) <> "2" Then
            MsgBox("Atenção!, Este Arquivo Não é De Retorno.", MsgBoxStyle.Critical)
            fluxoTexto.Close()
            Exit Sub
        Else
            ' The next line is the lot header. Its first three characters become codBanco and its
            ' first two become ocorrencia.
            retorno = fluxoTexto.ReadLine

            codBanco = Trim(Mid(retorno, 1, 3))
            If codBanco = "033" Then
                Me.Text = ("Retorno (Santander)")
            End If

            ocorrencia = Trim(Mid(retorno, 1, 2))
        End If

        ' Records are parsed only when the lot header starts with "03". Otherwise the Else branch
        ' reports that the file is not a return file.
        If ocorrencia = "03" Then
            If conOcorrencia.State = ConnectionState.Closed Then
                conOcorrencia.Open()
            End If
            While fluxoTexto.EndOfStream = False

                retorno = fluxoTexto.ReadLine
                ' Position 14 holds the segment letter. Each "T" line is taken to be followed
                ' directly by its companion line, which is read just below without its segment
                ' being checked.
                tipoLinha = Mid(retorno, 14, 1)
                If tipoLinha = "T" Then

                    ' The 15-digit field divided by 100 gives reais, so "000000000012345" becomes
                    ' 123.45. Dates here use four-digit years (DDMMYYYY).
                    ValorTítulo = Mid(retorno, 78, 15) / 100
                    vecto = Mid(retorno, 70, 2) & "/" & Mid(retorno, 72, 2) & "/" & Mid(retorno, 74, 4)

                    Nome = Trim(Mid(retorno, 144, 40))
                    numeroBanco = Trim(Mid(retorno, 41, 13))
                    NumeroDoTitulo = Trim(Mid(retorno, 55, 15))
                    ocorrenciaTitulo = Trim(Mid(retorno, 16, 2))

                    retorno = fluxoTexto.ReadLine
                    Dataocorrencia = Mid(retorno, 138, 2) & "/" & Mid(retorno, 140, 2) & "/" & Mid(retorno, 142, 4)
                    DataCredito = Mid(retorno, 146, 2) & "/" & Mid(retorno, 148, 2) & "/" & Mid(retorno, 150, 4)
                    ' Same fallback as the 400-column path: an empty or zero credit date is
                    ' replaced by the occurrence date.
                    If DataCredito = "  /  /    " Or DataCredito = "00/00/0000" Then DataCredito = Dataocorrencia
                    ' The paid value comes from the companion line, formatted as currency and
                    ' converted back to Double on assignment.
                    ValorPago = FormatCurrency(Mid(retorno, 78, 15) / 100, , , , )


                    MultaJuros = Mid(retorno, 18, 15) / 100
                    outrosCreditos = Mid(retorno, 123, 15) / 100

                    ' Every rejected title ("03") pops a message box while the grid is being
                    ' filled.
                    If ocorrenciaTitulo = "03" Then
                        MsgBox("Titulo: " & NumeroDoTitulo & "")
                    End If

                    addLinha(Nome, NumeroDoTitulo, numeroBanco, Dataocorrencia, Replace(FormatCurrency(ValorTítulo, , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(ValorPago), , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(MultaJuros), , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(outrosCreditos), , , , ), "R$", ""), ocorrenciaTitulo, vecto, DataCredito)
                    MultaJuros += outrosCreditos
                    ValorPago -= MultaJuros
                End If

                If NumeroDoTitulo.Contains("/") Then
                    MsgBox("Titulo Nº " & NumeroDoTitulo & vbNewLine & "Contem o Caracter '/'. Favor Verificar")
                End If

            End While


            If conOcorrencia.State = ConnectionState.Open Then
                conOcorrencia.Close()
            End If
        Else
            MsgBox("Este Arquivo Não é de Retorno !!!")
        End If

    End Sub

    ''' <summary>
    ''' Reopens the file from the start, because btnProcurar_Click has already closed its reader. A
    ''' first line of exactly 400 characters selects the 400-column parser; any other length goes to
    ''' populaGrid240. On an empty file ReadLine returns Nothing, and the Length call throws into
    ''' the Catch.
    ''' </summary>
    Public Sub populaGrid()
        If txtCaminho.Text <> "" Then
            Try
                fluxoTexto = New StreamReader(Arquivo)
                retorno = fluxoTexto.ReadLine
                If retorno.Length = 400 Then
                    populaGrid400()
                Else
                    populaGrid240()
                End If
            Catch excpt As Exception
                MsgBox("Erro: " & excpt.Message, MsgBoxStyle.Information, "Garmevio!")
            Finally
                ' The reader is closed whichever parser ran and however it ended.
                fluxoTexto?.Close()
                ' A reader stopped by an error leaves its connections open; they are closed here.
                conOcorrencia.Close()
                conexao?.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Called with retorno holding the file header. It reads the lot header and then parses each
    ''' pair of detail lines with the same positions as populaGrid240.
    ''' </summary>
    Public Sub populaGrid240Inter()


        retorno = fluxoTexto.ReadLine

        codBanco = Trim(Mid(retorno, 1, 3))
        If codBanco = "077" Then
            Me.Text = ("Retorno (Banco Inter)")
        End If

        ' Unlike btnProcurar_Click, this compares positions 19-32 with cgc as stored, without
        ' removing punctuation. A mismatch returns before conOcorrencia is opened, and no rows are
        ' added.
        If Mid(retorno, 19, 14) <> EMpresas.cgc Then
            MsgBox("Arquivo não pertence a esta empresa: " & Mid(retorno, 19, 14))
            Exit Sub
        End If

        If conOcorrencia.State = ConnectionState.Closed Then
            conOcorrencia.Open()
        End If
        While fluxoTexto.EndOfStream = False

            retorno = fluxoTexto.ReadLine
            ' Detail records are recognised by "59" at positions 175-176, not by a segment letter.
            ' The line after each one is read as its companion.
            tipoLinha = Mid(retorno, 175, 2)
            If tipoLinha = "59" Then

                ValorTítulo = Mid(retorno, 78, 15) / 100
                vecto = Mid(retorno, 70, 2) & "/" & Mid(retorno, 72, 2) & "/" & Mid(retorno, 74, 4)

                Nome = Trim(Mid(retorno, 144, 40))
                numeroBanco = Trim(Mid(retorno, 41, 13))
                NumeroDoTitulo = Trim(Mid(retorno, 55, 15))
                ocorrenciaTitulo = Trim(Mid(retorno, 16, 2))

                retorno = fluxoTexto.ReadLine
                Dataocorrencia = Mid(retorno, 138, 2) & "/" & Mid(retorno, 140, 2) & "/" & Mid(retorno, 142, 4)
                DataCredito = Mid(retorno, 146, 2) & "/" & Mid(retorno, 148, 2) & "/" & Mid(retorno, 150, 4)
                If DataCredito = "  /  /    " Or DataCredito = "00/00/0000" Then DataCredito = Dataocorrencia
                ValorPago = FormatCurrency(Mid(retorno, 78, 15) / 100, , , , )


                MultaJuros = Mid(retorno, 18, 15) / 100
                outrosCreditos = Mid(retorno, 123, 15) / 100

                If ocorrenciaTitulo = "03" Then
                    MsgBox("Titulo: " & NumeroDoTitulo & "")
                End If

                addLinha(Nome, NumeroDoTitulo, numeroBanco, Dataocorrencia, Replace(FormatCurrency(ValorTítulo, , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(ValorPago), , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(MultaJuros), , , , ), "R$", ""), Replace(FormatCurrency(Convert.ToString(outrosCreditos), , , , ), "R$", ""), ocorrenciaTitulo, vecto, DataCredito)
                MultaJuros += outrosCreditos
                ValorPago -= MultaJuros
            End If

        End While

        If conOcorrencia.State = ConnectionState.Open Then
            conOcorrencia.Close()
        End If

    End Sub

    ''' <summary>
    ''' Maps a two-character rejection code to its text. The result is stored in the shared
    ''' DescriçãoRejeição and also returned; getDescricaoOcorrencia reads the shared variable
    ''' instead of the return value. Unlisted codes give "Erro Não Catalogado.".
    ''' </summary>
    Public Function VerificarErrosDeRejeição(ByVal Código As String)
        Select Case Código
            Case "02"
                DescriçãoRejeição = "Código do registro detalhe inválido"
            Case "03"
                DescriçãoRejeição = "Código da ocorrência inválida"
            Case "04"
                DescriçãoRejeição = "Código de ocorrência não permitida para a carteira"
            Case "05"
                DescriçãoRejeição = "Código de ocorrência não numérico"
            Case "07"
                DescriçãoRejeição = "Agência/conta/Digito - |Inválido"
            Case "08"
                DescriçãoRejeição = "Nosso número inválido "
            Case "09"
                DescriçãoRejeição = "Nosso número duplicado "
            Case "10"
                DescriçãoRejeição = "carteira(inválida)"
            Case "16"
                DescriçãoRejeição = "Data de vencimento inválida "
            Case "18"
                DescriçãoRejeição = "Vencimento fora do prazo de operação "
            Case "20"
                DescriçãoRejeição = "Valor do Título inválido "
            Case "21"
                DescriçãoRejeição = "Espécie do Título inválida "
            Case "22"
                DescriçãoRejeição = "Espécie não permitida para a carteira "
            Case "24"
                DescriçãoRejeição = "Data de emissão inválida "
            Case "38"
                DescriçãoRejeição = "Prazo para protesto inválido "
            Case "44"
                DescriçãoRejeição = "Agência Cedente não prevista "
            Case "50"
                DescriçãoRejeição = "CEP irregular - Banco Correspondente "
            Case "63"
                DescriçãoRejeição = "Entrada para Título já cadastrado "
            Case "68"
                DescriçãoRejeição = "Débito não agendado - erro nos dados de remessa "
            Case "69"
                DescriçãoRejeição = "Débito não agendado - Sacado não consta no cadastro de autorizante "
            Case "70"
                DescriçãoRejeição = "Débito não agendado - Cedente não autorizado pelo Sacado "
            Case "71"
                DescriçãoRejeição = "Débito não agendado - Cedente não participa do débito Automático "
            Case "72"
                DescriçãoRejeição = "Débito não agendado - Código de moeda diferente de R$ "
            Case "73"
                DescriçãoRejeição = "Débito não agendado - Data de vencimento inválida "
            Case "74"
                DescriçãoRejeição = "Débito não agendado - Conforme seu pedido, Título não registrado "
            Case "75"
                DescriçãoRejeição = "Débito não agendado – Tipo de número de inscrição do debitado inválido "
            Case Else
                DescriçãoRejeição = "Erro Não Catalogado."
        End Select
        Return DescriçãoRejeição
    End Function

    ''' <summary>
    ''' Reuses the caller's command, overwriting its text and parameters. It returns numeroBanco
    ''' when a recebimento row holds exactly that NumBanco, and "" when no row exists, when NumBanco
    ''' is null or when the query fails.
    ''' </summary>
    Public Function verificaNumBanco(cmdRec As OleDbCommand, numeroBanco As String, drRec As OleDbDataReader) As String
        Dim resp As String = ""
        Dim comando As String = "SELECT NumBanco FROM recebimento WHERE NumBanco = ?"
        cmdRec.CommandText = comando
        cmdRec.Parameters.Clear()
        cmdRec.Parameters.AddWithValue("?", If(numeroBanco, ""))
        Try
            drRec = cmdRec.ExecuteReader()
            If drRec.Read() Then
                If Not IsDBNull(drRec("NumBanco")) AndAlso drRec("NumBanco") = numeroBanco Then
                    resp = numeroBanco
                End If
            End If
        Catch excpt As Exception
            MsgBox("Erro: " & excpt.Message, MsgBoxStyle.Information, "Garmevio!")
        Finally
            drRec.Close()
        End Try
        Return resp
    End Function

    ''' <summary>
    ''' Returns obs followed by " - " and the title's stored Obs, so new return text is added in
    ''' front of the existing notes; for example, "X - 06 - PAGO" and stored "note" give "X - 06 -
    ''' PAGO - note". The lookup is by NumBanco when one is given, otherwise by the trimmed title
    ''' number. When no row is found the result is Nothing.
    ''' </summary>
    Public Function montaObs(obs As String, conObs As OleDbConnection, numBanco As String, numTitulo As String) As String
        Dim comando As String
        Dim filtro As String
        If numBanco <> "" Then
            comando = "SELECT Obs FROM recebimento WHERE NumBanco = ?"
            filtro = numBanco
        Else
            comando = "SELECT Obs FROM recebimento WHERE NumeroTitulo = ?"
            filtro = Trim(numTitulo)
        End If
        Dim cmdObs As OleDbCommand = New OleDbCommand(comando, conObs)
        cmdObs.Parameters.AddWithValue("?", filtro)
        Dim drObs As OleDbDataReader
        Try
            drObs = cmdObs.ExecuteReader()
            If drObs.Read Then
                montaObs = obs & " - " & drObs("obs").ToString
            End If
        Catch excpt As Exception
            MsgBox("Erro no Título: " & numTitulo & ", (Monta Obs)" & excpt.Message, MsgBoxStyle.Information, "Nortetra!")
        End Try
        Return montaObs
    End Function

    ''' <summary>
    ''' Posts one grid row to recebimento on a connection of its own. Nothing is written unless a
    ''' row with this NumeroTitulo exists. The UPDATE depends on the database type and the
    ''' occurrence code: 06, 07, 08, 15 and 17 record a payment and add to the totals, 09 sets only
    ''' the payment date, 03 marks the title as rejected, and other codes update only the notes.
    ''' </summary>
    Public Sub baixaPagamento(ByVal nome As String, ByVal ValorPago As String, DataOcorrencia As Date, ByVal NumeroTitulo As String, ByVal numeroBanco As String, ByVal codOcorrencia As String, ByVal descOcorrencia As String, acrescimo As String, ByVal ValorTítulo As Double)
        ' The note prefix is "date - code - description", built from the grid values passed in.
        Dim obsRetorno As String = DataOcorrencia & " - " & codOcorrencia & " - " & descOcorrencia
        Dim comando As String
        Dim conexao As OleDbConnection = New OleDbConnection(ConnectionString)
        ' Removes "." thousands separators from the grid text, so " 1.234,56" becomes " 1234,56".
        ValorPago = ValorPago.Replace(".", "")
        Try
            Dim comando3 As String = "SELECT NumeroTitulo, NumBanco FROM recebimento WHERE   NumeroTitulo = ?"
            Dim cmd3 As OleDbCommand = New OleDbCommand(comando3, conexao)
            cmd3.Parameters.AddWithValue("?", NumeroTitulo)
            If conexao.State = ConnectionState.Closed Then conexao.Open()
            Dim dr3 As OleDbDataReader = cmd3.ExecuteReader()
            If dr3.Read Then
                Dim verificar As String
                If IsDBNull(dr3("NumBanco")) = False Then
                    verificar = dr3("NumBanco")
                Else
                    verificar = ""
                End If
                dr3.Close()
                Dim obsTexto As String
                Dim filtro As String
                ' OleDb parameters are positional. The payment branches add acrescimo, valor and
                ' ValorPago first; Obs, NumBanco and the filter are added after the branch,
                ' matching the "?" order in every UPDATE built below.
                Dim cmd4 As OleDbCommand = New OleDbCommand()
                cmd4.Connection = conexao
                If TipoBcoDados = "SQL" Then
                    ' For SQL, amounts are turned into dot-decimal text, so "1.234,56" becomes
                    ' "1234.56". The filter is the trimmed title number.
                    acrescimo = acrescimo.Replace(".", "").Replace(",", ".")
                    ValorPago = Replace(ValorPago, ",", ".")
                    filtro = Trim(NumeroTitulo)

                    If codOcorrencia = "06" Or codOcorrencia = "07" Or codOcorrencia = "08" Or codOcorrencia = "17" Or codOcorrencia = "15" Then
                        comando = "UPDATE recebimento set Pagamento='" & ConverteDataSQL(DataOcorrencia) & "', Acrescimo = ?,valor=?, ValorPago= ?, Obs= ?, NumBanco= ?  WHERE NumeroTitulo = ? AND Emissao >= '2012/01/01'"
                        cmd4.Parameters.AddWithValue("?", acrescimo.Replace(",", "."))
                        cmd4.Parameters.AddWithValue("?", ValorPago)
                        cmd4.Parameters.AddWithValue("?", ValorPago)
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo)
                        ' Paid amount and surcharge are each divided by 100 before being added to
                        ' the running total.
                        TotalPago = (Convert.ToDouble(TotalPago) + ValorPago / 100) + (acrescimo / 100)
                        QtdePagos += 1
                    ElseIf codOcorrencia = "09" Then
                        comando = "UPDATE recebimento set Pagamento='" & ConverteDataSQL(DataOcorrencia) & "' , Obs= ?, NumBanco= ?  WHERE NumeroTitulo = ? AND Emissao >= '2012/01/01'"
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo)

                    ElseIf codOcorrencia = "03" Then
                        comando = "UPDATE recebimento set Obs= ?, NumBanco= ?  WHERE NumeroTitulo = ? AND Emissao >='2012/01/01'"
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo) & " Rejeitado: "

                    Else
                        comando = "UPDATE recebimento set Obs= ?, NumBanco= ?  WHERE NumeroTitulo = ? AND Emissao >= '2012/01/01'"
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo)
                    End If
                Else
                    ' On non-SQL databases the UPDATE filters by the bank's number instead of the
                    ' title number, and payment dates are written as #MM-dd-yyyy# literals.
                    filtro = Trim(numeroBanco)
                    If codOcorrencia = "06" Or codOcorrencia = "07" Or codOcorrencia = "08" Or codOcorrencia = "17" Or codOcorrencia = "15" Then
                        comando = "UPDATE recebimento set Pagamento=#" & Format(DataOcorrencia, "MM-dd-yyyy") & "#, Acrescimo = ?,valor=?, ValorPago= ?, Obs= ?, NumBanco= ?  WHERE numbanco = ? AND Emissao >= #01/01/2012#"
                        cmd4.Parameters.AddWithValue("?", acrescimo)
                        ' Both valor and ValorPago are stored as the paid amount plus the
                        ' surcharge; in a culture with "," decimals, "100,00" plus "2,50" gives
                        ' 102.5.
                        cmd4.Parameters.AddWithValue("?", CStr(CDbl(ValorPago) + CDbl(FormatCurrency(CDbl(acrescimo), , , , ).Replace(".", ""))))
                        cmd4.Parameters.AddWithValue("?", CStr(CDbl(ValorPago) + CDbl(acrescimo)))
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo)
                        TotalPago = Convert.ToDouble(TotalPago) + CDbl(ValorPago) + CDbl(acrescimo)
                        QtdePagos += 1
                    ElseIf codOcorrencia = "09" Then
                        comando = "UPDATE recebimento set Pagamento=#" & Format(DataOcorrencia, "MM-dd-yyyy") & "# , Obs= ?, NumBanco= ?  WHERE numbanco = ? AND Emissao >= #01/01/2012#"
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo)
                    ElseIf codOcorrencia = "03" Then
                        comando = "UPDATE recebimento set Obs= ?, NumBanco= ?  WHERE numbanco = ? AND Emissao >= #01/01/2012#"
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo) & " Rejeitado: "

                    Else
                        ' For codes that are not handled explicitly, this path also stamps
                        ' Registro with today's date.
                        comando = "UPDATE recebimento set Registro='" & Today & "',Obs= ?, NumBanco= ?  WHERE numbanco = ? AND Emissao >= #01/01/2012#"
                        obsTexto = montaObs(obsRetorno, conexao, "", NumeroTitulo)
                    End If
                End If

                cmd4.CommandText = comando
                cmd4.Parameters.AddWithValue("?", If(obsTexto, ""))
                cmd4.Parameters.AddWithValue("?", numeroBanco)
                cmd4.Parameters.AddWithValue("?", filtro)
                ' This only warns; the update still runs. The check applies to codes 06, 07 and
                ' 08, where the title value is greater than the amount paid.
                If ValorTítulo > Convert.ToDouble(ValorPago) And (codOcorrencia = "06" Or codOcorrencia = "07" Or codOcorrencia = "08") Then
                    MsgBox("Valor do Título Maior é que o Valor do Pagamento!!!..." & vbNewLine & "Numero do Título: " & NumeroTitulo & " - Valor do Título: " & Replace(FormatCurrency(Convert.ToString(ValorTítulo), , , , ), "R$", "") & " | Valor Pago: " & ValorPago)
                End If
                rolarBarra()
                ' Both branches run the same statement, so every found title is updated whatever
                ' its code.
                If codOcorrencia.Trim = "02" And verificar.Trim <> Nothing Then
                    cmd4.ExecuteNonQuery()
                Else
                    cmd4.ExecuteNonQuery()
                End If

                txtOcorrencias.Text &= vbNewLine & "Titulo Numero: " & NumeroTitulo & " Processado com Sucesso!!!"
                rolarBarra()

            Else
                ' A title number with no matching recebimento row is logged and left untouched.
                txtOcorrencias.Text &= vbNewLine & "Titulo Numero: " & NumeroTitulo & " Não Encontrado !!!"

            End If
        Catch excp As Exception
            MsgBox("Erro, Título : " & NumeroTitulo & " " & excp.Message, MsgBoxStyle.Information, "Garmevio!")
        Finally
            If conexao.State() = ConnectionState.Open Then
                conexao.Close()
            End If

        End Try

        ' For bank "077", after the database step, a downloaded document matching the bank's
        ' number is moved into caminhoPDF and renamed after the title.
        If codBanco = "077" Then
            ProcurarDocumento(numeroBanco, NumeroTitulo.Trim, caminhoPDF)
        End If
    End Sub

    ''' <summary>
    ''' Procura um documento em uma pasta com base em um identificador.
    ''' </summary>
    ''' <param name="Identificador">Identificador único para localizar o documento.</param>
    ''' <param name="Destino">Caminho de destino onde o documento será movido.</param>
    Public Sub ProcurarDocumento(Identificador As String, Numdoc As String, Destino As String)

        ' Obter o caminho para a pasta 'Downloads'
        Dim pastaDownloads As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads")

        ' The Downloads folder under the user profile is searched.
        If System.IO.Directory.Exists(pastaDownloads) Then
            ' Procurar por arquivos que contenham o identificador exato no nome
            Dim arquivos As String() = System.IO.Directory.GetFiles(pastaDownloads, "*" & Identificador & "*")

            If arquivos.Length > 0 Then
                ' Iterar sobre os arquivos encontrados e movê-los para a pasta de destino
                For Each arquivo In arquivos
                    ' Every match is renamed to Numdoc plus its own extension. A second match with
                    ' the same extension finds that name already taken and only produces the
                    ' warning.
                    Dim novoNome As String = IO.Path.Combine(Destino, Numdoc & System.IO.Path.GetExtension(arquivo))
                    ' When novoNome is already rooted, Path.Combine returns it unchanged, so
                    ' novoCaminho is the same path.
                    Dim novoCaminho As String = IO.Path.Combine(Destino, novoNome)

                    If Not System.IO.File.Exists(novoCaminho) Then
                        System.IO.File.Move(arquivo, novoCaminho)
                    Else
                        MsgBox("Atenção! o documento " & Numdoc & ", já exista na pasta.")
                    End If
                Next

            Else
                ' Caso nenhum arquivo seja encontrado, exibir mensagem de erro
                MsgBox("Nenhum arquivo encontrado na pasta 'Downloads' com o número do documento: " & Identificador & ", verificar", MsgBoxStyle.Information)
            End If
        Else
            MsgBox("Pasta 'Downloads' não encontrada. " & Identificador, MsgBoxStyle.Critical)

        End If

    End Sub

    ''' <summary>
    ''' Moves the caret to the end of the log and scrolls to it, keeping the newest line in view.
    ''' </summary>
    Public Sub rolarBarra()
        txtOcorrencias.SelectionStart = txtOcorrencias.Text.Length
        txtOcorrencias.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Adds text to the shared descOcorrencia. For bank "077" the text is fixed and replaces what
    ''' was there. Otherwise the ocorrencias table is queried with the code and the numeric bank
    ''' code (Val("033") is 33).
    ''' </summary>
    Public Sub getDescricaoOcorrencia(codOcorrencia As String, codBanco As String)
        If codBanco = "077" Then
            Select Case codOcorrencia
                Case "06"
                    descOcorrencia = "PAGO"
                Case "02"
                    descOcorrencia = "Entrada confirmada"
                Case Else
                    descOcorrencia = " "
            End Select

        Else

            Dim comando As String = "SELECT ocorrenciaDesc FROM ocorrencias where ocorrenciaCod = ? and bancosCod = ?"
            Dim cmd As OleDbCommand = New OleDbCommand(comando, conOcorrencia)
            cmd.Parameters.AddWithValue("?", codOcorrencia)
            cmd.Parameters.AddWithValue("?", Val(codBanco))

            ' A two-character code is looked up once, and the result is put in front of any text
            ' already collected, as "found - previous". A longer code is split on "-", so "02-09"
            ' is looked up as "02" and "09", and the texts are appended one after another with no
            ' separator.
            If codOcorrencia.Length = 2 Then

                Try
                    Dim dr As OleDbDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        descOcorrencia = dr("ocorrenciaDesc") & " - " & descOcorrencia
                        If codOcorrencia = "03" Then
                            ' For code "03" the rejection reason comes from positions 319-320 of
                            ' the current retorno line, not from the argument.
                            VerificarErrosDeRejeição(Mid(retorno, 319, 2))
                            descOcorrencia = descOcorrencia & " - " & DescriçãoRejeição
                        End If
                    End If
                Catch excpt As Exception
                    MsgBox("Erro: " & excpt.Message, MsgBoxStyle.Information, "Garmevio!")
                End Try
            Else
                Dim listaOcorrencias As String() = Split(codOcorrencia, "-")
                For i As Short = 0 To listaOcorrencias.Length - 1
                    Try
                        cmd.Parameters(0).Value = listaOcorrencias(i)
                        Dim dr2 As OleDbDataReader = cmd.ExecuteReader()
                        If dr2.Read() Then
                            descOcorrencia &= dr2("ocorrenciaDesc")
                        End If
                        dr2.Close()
                    Catch excpt As Exception
                        MsgBox("Erro: " & excpt.Message, MsgBoxStyle.Information, "Garmevio!")
                    End Try

                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the numerotitulo of the first recebimento row with this numbanco, or "" when there
    ''' is none. If the query throws, Nothing is returned.
    ''' </summary>
    Public Function getBuscaNumBanco(NumBanco As String)
        Dim conbusca As New OleDbConnection(ConnectionString)
        Dim numeroTitulo As Object
        Dim cmdbusca As New OleDbCommand("SELECT numerotitulo,numbanco from recebimento where numbanco=?", conbusca)
        cmdbusca.Parameters.AddWithValue("?", If(NumBanco, ""))
        If conbusca.State = ConnectionState.Closed Then conbusca.Open()
        Try
            Dim dadosbusca As OleDbDataReader = cmdbusca.ExecuteReader
            If dadosbusca.Read Then
                numeroTitulo = dadosbusca("numerotitulo")
            Else
                numeroTitulo = ""
            End If
        Catch excepl As Exception
            MsgBox("Erro: " & excepl.Message, MsgBoxStyle.Information, "Garmevio!")
        Finally
            conbusca.Close()
        End Try
        Return numeroTitulo
    End Function

    ''' <summary>
    ''' Adds one grid row from the parsed values. Any text stored for positions 319-320 is described
    ''' first, and then the main occurrence code. A bank number of "00000000" produces an error row,
    ''' which btnBaixar_Click skips.
    ''' </summary>
    Private Sub addLinha(ByVal nome As String, ByVal numeroDoTitulo As String, ByVal numeroBanco As String, ByVal dataOcorrencia As String, ByVal valorTitulo As String, ByVal valorPago As String, ByVal multa As String, ByVal outrosCreditos As String, codOcorrencia As String, vecto As String, datcredito As String)
        Dim ocorrenciaNumerica As String
        ' Positions 319-320 other than "00" have their code described first. A line shorter than
        ' 320 characters yields a short or empty Mid result, which also differs from "00" and
        ' takes this branch.
        If Mid(retorno.Trim, 319, 2) <> "00" Then
            ocorrenciaNumerica = codOcorrencia
            codOcorrencia = Mid(retorno, 319, 2)
            getDescricaoOcorrencia(codOcorrencia, codBanco)
            codOcorrencia = ocorrenciaNumerica
        End If
        If numeroBanco <> "00000000" Then
            ' Looks up the form field ocorrenciaTitulo. Because getDescricaoOcorrencia puts its
            ' result in front, the row reads "main description - rejection text".
            getDescricaoOcorrencia(ocorrenciaTitulo, codBanco)

            ' Spaces are removed from the title number before formataCodigo, and a trailing space
            ' is appended to its result.
            numeroDoTitulo = formataCodigo(Replace(numeroDoTitulo, " ", ""), numeroBanco, codOcorrencia) & " "
            ' The twelve cells follow the column order set in frmRetorno_Load. Column 4 is
            ' formatted from the form field ValorTítulo, and each amount is shown as currency
            ' without "R$".
            Dim NovaLinha() As String = {nome,
                                         numeroDoTitulo,
                                         numeroBanco,
                                         dataOcorrencia,
                                         Replace(FormatCurrency(ValorTítulo, , , , ), "R$", ""),
                                         Replace(FormatCurrency(valorPago, , , , ), "R$", ""),
                                         Replace(FormatCurrency(multa, , , , ), "R$", ""),
                                         Replace(FormatCurrency(outrosCreditos, , , , ), "R$", ""),
                                         codOcorrencia,
                                         descOcorrencia,
                                         vecto,
                                         datcredito}
            dgvbaixamento.Rows.Add(NovaLinha)
        Else
            ' The error row fills the first 11 of the 12 columns. btnBaixar_Click recognises it by
            ' its Nome cell.
            Dim linhaErro() As String = {"Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!",
                                          "Erro, Conferir!"}
            dgvbaixamento.Rows.Add(linhaErro)


        End If
        ' Cleared so that getDescricaoOcorrencia's accumulation starts empty for the next row.
        descOcorrencia = ""

    End Sub

    ''' <summary>
    ''' Sums recebimento.valor: op 1 sums titles with a payment date, op 2 sums titles without one,
    ''' and op 3 sums those paid on data, using a literal format that suits the database. A null sum
    ''' returns a hint message; no row, an unknown op or a failed query returns Nothing.
    ''' </summary>
    Public Function pegaValorTitulo(conVal As OleDbConnection, op As Short, Optional ByRef data As String = "") As String
        Dim dr As OleDbDataReader
        Dim comando As String
        Select Case op
            Case 1
                comando = "SELECT Sum(valor)  as valortot FROM recebimento   " &
                          "WHERE Not isnull(pagamento)"
            Case 2
                comando = "SELECT Sum(valor) as valortot FROM recebimento   " &
                          "WHERE isnull(pagamento)"
            Case 3
                If TipoBcoDados = "SQL" Then
                    comando = "SELECT  Sum(valor) as valortot FROM recebimento   " &
                          "WHERE pagamento=" & "'" & data & "'" & " "
                Else
                    comando = "SELECT  Sum(valor) as valortot FROM recebimento   " &
                          "WHERE pagamento=" & "#" & data & "#" & " "
                End If
        End Select
        Dim cmd6 As OleDbCommand = New OleDbCommand(comando)
        cmd6.Connection = conVal

        Try
            dr = cmd6.ExecuteReader
            If dr.Read Then

                If IsDBNull(dr("valortot")) = False Then
                    pegaValorTitulo = Replace(FormatCurrency(dr("valortot"), , , , ), "R$", "")
                Else
                    pegaValorTitulo = "Verifique se o mesmo existe no banco !"
                End If
            End If
        Catch e As Exception
            MsgBox("Erro: (Leitura de valores!)" & e.Message, MsgBoxStyle.Information, "Garmevio !")
        End Try
        Return pegaValorTitulo
    End Function

    Private Sub frmRetorno_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            With dgvbaixamento
                ' The grid gets 12 columns whose indexes the rest of the form relies on: 1 title,
                ' 2 bank number, 4 title value, 5 paid, 6 fine/interest, 8 code, 11 credit date.
                .ColumnCount = 12
                .Columns(0).Name = "Nome"
                .Columns(1).Name = "Numero Do Titulo"
                .Columns(2).Name = "Numero Do Banco"
                .Columns(3).Name = "Data Da Ocorrencia"
                .Columns(4).Name = "Valor Titulo"
                .Columns(5).Name = "Valor Pago"
                .Columns(6).Name = "Multa Juros"
                .Columns(7).Name = "Outros Créditos"
                .Columns(8).Name = "Cod. Ocorrencia"
                .Columns(9).Name = "Ocorrencia"
                .Columns(10).Name = "Vencimento"
                .Columns(11).Name = "Data Credito"

                .Columns(0).Width = 250
                .Columns(1).Width = 100
                .Columns(2).Width = 100
                .Columns(3).Width = 90
                .Columns(4).Width = 90
                .Columns(5).Width = 90
                .Columns(6).Width = 100
                .Columns(7).Width = 80
                .Columns(8).Width = 80
                .Columns(9).Width = 650
                .Columns(10).Width = 103
                .Columns(11).Width = 103

                .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With
            colorirGrid(dgvbaixamento)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        '== Definir banco de dados desta empresa
        Try
            ' Company code, user code and paths come from the application's VB registry settings.
            ' A failure here ends the program.
            CódigoDaEmpresa = GetSetting("Garmevio", "Empresa", "CódigoDaEmpresa", "")
            CodigoDoUsuario = GetSetting("Garmevio", "Usuário", "CódigoDoUsuário", "")
            PathSistema = GetSetting("Garmevio", "Empresa", "PathSistema", "")
            Pathempresa = GetSetting("Garmevio", "Empresa", "Path", "")
        Catch
            MsgBox("Empresa Não Localizada.", MsgBoxStyle.Critical)
            End
        End Try

        ArquivoIni = App_Path() & "estoque.ini"
        ' CarregarEmpresas must run before AbreBancoDados, because it sets EMpresas and
        ' TipoBcoDados, from which the connection string is built.
        CarregarEmpresas()
        AbreBancoDados(EMpresas.Código)
        If System.IO.File.Exists(App_Path() & "Retorno.ex") Then
            Dim dataArquivo As Date = FileSystem.FileDateTime(App_Path() & "\Retorno.ex")
            ' When Retorno.ex exists, its timestamp is added to the caption.
            Me.Text &= " - " & dataArquivo
        End If
        ' Retorno\Processados must exist for the move in btnBaixar_Click. The NFE\BOLETOS folders
        ' are created alongside it.
        If Not System.IO.Directory.Exists(App_Path() & "\Retorno\Processados") Then
            System.IO.Directory.CreateDirectory(App_Path() & "\Retorno\Processados")
        End If

        If Not IO.Directory.Exists(App_Path() & "\NFE") Then
            IO.Directory.CreateDirectory(App_Path() & "\NFE")
        End If

        If Not IO.Directory.Exists(App_Path() & "\NFE\BOLETOS") Then
            IO.Directory.CreateDirectory(App_Path() & "\NFE\BOLETOS")
        End If

    End Sub


    ''' <summary>
    ''' Loads the company by the saved code and falls back to company 1. If neither is found the
    ''' program ends.
    ''' </summary>
    Private Sub CarregarEmpresas()
        EMpresas = OEmpresas.ConsultarEmpresaPorCódigo(CódigoDaEmpresa)
        If EMpresas Is Nothing Then
            MsgBox("Empresa " & CódigoDaEmpresa & " não localizada, configurando empresa padrão(1).", MsgBoxStyle.Critical)
            EMpresas = OEmpresas.ConsultarEmpresaPorCódigo(1)
            If EMpresas Is Nothing Then
                MsgBox("Empresa " & CódigoDaEmpresa & " não localizada.", MsgBoxStyle.Critical)
                End
            End If
        End If
        ' Only "SQL" and "POSTGRESQL" set TipoBcoDados. Any other value leaves it unchanged, and
        ' such a database takes the non-SQL branches everywhere.
        If EMpresas.TipoBcoDados = "SQL" Then
            TipoBcoDados = "SQL"
        ElseIf EMpresas.TipoBcoDados = "POSTGRESQL" Then
            TipoBcoDados = "POSTGRESQL"
        End If
        TipoDataSql = EMpresas.TipoDataSQL
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' For SQL, an SQLOLEDB connection string is built from the company record, with its password
    ''' passed through CripSenha, and then opened once as a test and closed. A failure ends the
    ''' program. Every other type re-reads the company by the given code and uses a Jet connection
    ''' to the file in BancoDeDados; a missing file ends the program.
    ''' </summary>
    Public Sub AbreBancoDados(Empresa As String)
        If TipoBcoDados = "SQL" Then
            Try
                ConnectionString = "Provider=SQLOLEDB.1;Persist Security Info=False;Connect Timeout=900; User ID=" & EMpresas.Usuario & ";Password=" & CripSenha(EMpresas.Senha) & ";Initial Catalog=" & EMpresas.NomeDoBanco & ";Data Source=" & EMpresas.Servidor
                conexao = New OleDbConnection(ConnectionString)
                conexao.Open()
            Catch excp As Exception

                MsgBox(Err.Description)
                End
            End Try
            conexao.Close()
        Else
            EMpresas = OEmpresas.ConsultarEmpresaPorCódigo(Empresa)
            If EMpresas Is Nothing Then
                MsgBox("Empresa não localizada.", MsgBoxStyle.Critical)
                Exit Sub
            End If
            ConnectionString = ("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & EMpresas.BancoDeDados & ";User Id=admin;Password=;")
            conexao = New OleDbConnection(ConnectionString)
            If Not System.IO.File.Exists(EMpresas.BancoDeDados) Then
                MsgBox("Atenção! Banco de Dados: " & EMpresas.BancoDeDados & ", Não Encontrado.", MsgBoxStyle.Critical)
                End
            End If
        End If

    End Sub

    ''' <summary>
    ''' Empties the log, the caption and the grid, and clears txtCaminho, which also stops
    ''' btnBaixar_Click until a new file is validated.
    ''' </summary>
    Public Sub limpar()
        txtOcorrencias.Text = ""
        Me.Text = "Retorno"
        With dgvbaixamento
            ' Setting ColumnCount to zero removes every column together with all rows before the
            ' 12 columns are rebuilt.
            .ColumnCount = 0
            .ColumnCount = 12
            .Columns(0).Name = "Nome"
            .Columns(1).Name = "Numero Do Titulo"
            .Columns(2).Name = "Numero Do Banco"
            .Columns(3).Name = "Data Da Ocorrencia"
            .Columns(4).Name = "Valor Titulo"
            .Columns(5).Name = "Valor Pago"
            .Columns(6).Name = "Multa Juros"
            .Columns(7).Name = "Outros Créditos"
            .Columns(8).Name = "Cod. Ocorrencia"
            .Columns(9).Name = "Ocorrencia"
            .Columns(10).Name = "Vencimento"
            .Columns(11).Name = "Data Credito"
            .Columns(0).Width = 300
            .Columns(1).Width = 100
            .Columns(2).Width = 100
            .Columns(3).Width = 80
            .Columns(4).Width = 100
            .Columns(5).Width = 100
            .Columns(6).Width = 100
            .Columns(7).Width = 80
            .Columns(8).Width = 100
            .Columns(9).Width = 200
            .Columns(10).Width = 103
            .Columns(11).Width = 103

            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End With
        txtCaminho.Text = ""
    End Sub

    Private Sub bntLimpar_Click(sender As Object, e As EventArgs) Handles bntLimpar.Click
        limpar()
    End Sub

    Private Sub btnSair_Click(sender As Object, e As EventArgs) Handles btnSair.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Calcular o valor total dos títulos. Função exibida em um grid para conferência e comparação 
    ''' com o valor dos títulos no arquivo de retorno. 
    ''' </summary>
    Public Sub calculaValorTotal()
        ' The totals add up only rows coded 06, 07 or 08. Error rows hold text in cell 8 and are
        ' left out.
        Dim totalPG As Double
        Dim totalTit As Double
        'atualizar totais
        For Each linha As DataGridViewRow In dgvbaixamento.Rows
            ' Cells 4 and 5 hold formatted text such as " 1.234,56", which is converted to Double
            ' using the current culture when it is added.
            If linha.Cells(8).Value.ToString = "06" Or linha.Cells(8).Value.ToString = "07" Or linha.Cells(8).Value.ToString = "08" Then
                totalTit += linha.Cells(4).Value
                totalPG += linha.Cells(5).Value
            End If

        Next
        ' Shows the totals as currency without "R$", for comparison with the totals in the file.
        lblTotalPago.Text = Replace(FormatCurrency(totalPG, , , , ), "R$", "")
        lblTotalTit.Text = Replace(FormatCurrency(totalTit, , , , ), "R$", "")
    End Sub


End Class
