Imports System.Linq
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' O que cada teste prepara: os três bancos feitos do esquema na pasta do programa, a empresa
''' no registro, os arquivos de retorno; e quem responde às mensagens e ao diálogo de arquivo.
''' </summary>
Module Ambiente
    Public Mensagens As New List(Of String)
    Public ArquivoEscolhido As String
    Private Relogio As Timer

    ''' <summary>
    ''' Cria os bancos (comandos extras rodam em emp01.mdb), grava o código da empresa e abre a
    ''' janela como o programa a abre: a instância padrão de frmRetorno, com Show.
    ''' </summary>
    Function AbrirRetorno(codigo As String, ParamArray comandosEmp01() As String) As frmRetorno
        ' A pasta do programa termina em "/", como a do .exe (a do test host não).
        If Not AppDomain.CurrentDomain.BaseDirectory.EndsWith("/") Then
            GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AppDomain.CurrentDomain).ApplicationBase &= "/"
        End If
        Global.LeituraDeRetornoRemessa.My.MyProject.Forms.frmRetorno = Nothing
        Directory.SetCurrentDirectory(App_Path())
        For Each pasta As String In {"Retorno", "NFE"}
            If Directory.Exists(App_Path() & pasta) Then Directory.Delete(App_Path() & pasta, True)
        Next
        TipoBcoDados = ""
        CriarBanco("empresa", "INSERT INTO empresa (Código, cgc, NomeDoBanco, TipoDataSQL, TipoBcoDados) VALUES (2, '12.345.678/0001-95', 'emp01.mdb', '103', 'SQL')")
        CriarBanco("bancos")
        CriarBanco("emp01", comandosEmp01)
        SaveSetting("Garmevio", "Empresa", "CódigoDaEmpresa", codigo)
        Mensagens.Clear()
        ArquivoEscolhido = Nothing
        If Relogio IsNot Nothing Then Relogio.Dispose()
        Relogio = New Timer With {.Interval = 50}
        AddHandler Relogio.Tick, AddressOf ResponderDialogos
        Relogio.Start()
        Dim form As frmRetorno = Global.LeituraDeRetornoRemessa.My.MyProject.Forms.frmRetorno
        form.Show()
        Return form
    End Function

    Sub CriarBanco(nome As String, ParamArray comandos() As String)
        Dim arquivo As String = App_Path() & nome & ".mdb"
        File.WriteAllBytes(arquivo, {})
        Dim con As Object = OleDb("OleDbConnection", "Data Source=" & arquivo)
        con.Open()
        For Each sql As String In {File.ReadAllText(App_Path() & "BancoDeDados/" & nome & ".sql")}.Concat(comandos)
            OleDb("OleDbCommand", sql, con).ExecuteNonQuery()
        Next
        con.Close()
    End Sub

    Function Consultar(sql As String) As Object
        Dim con As Object = OleDb("OleDbConnection", "Data Source=" & App_Path() & "emp01.mdb")
        con.Open()
        Dim dr As Object = OleDb("OleDbCommand", sql, con).ExecuteReader()
        Consultar = If(dr.Read(), dr("r"), Nothing)
        con.Close()
    End Function

    ''' <summary>
    ''' Uma classe OleDb do programa: o stand-in de stubs/ tem os nomes das de System.Data.
    ''' </summary>
    Function OleDb(classe As String, ParamArray argumentos() As Object) As Object
        Return Activator.CreateInstance(GetType(frmRetorno).Assembly.GetType("System.Data.OleDb." & classe), argumentos)
    End Function

    ''' <summary>
    ''' Grava um arquivo de retorno em Retorno/ e o escolhe no diálogo de btnProcurar.
    ''' </summary>
    Sub EscolherArquivo(form As frmRetorno, nome As String, ParamArray linhas() As String)
        Directory.CreateDirectory(App_Path() & "Retorno")
        ArquivoEscolhido = App_Path() & "Retorno/" & nome
        File.WriteAllLines(ArquivoEscolhido, linhas)
        form.btnProcurar.PerformClick()
    End Sub

    ''' <summary>
    ''' Uma linha de tamanho fixo, cada texto na sua posição (1 = primeira coluna).
    ''' </summary>
    Function Linha(tamanho As Integer, ParamArray campos() As Object) As String
        Dim s As New Text.StringBuilder(New String(" "c, tamanho))
        For i As Integer = 0 To campos.Length - 1 Step 2
            s.Remove(campos(i) - 1, campos(i + 1).Length).Insert(campos(i) - 1, campos(i + 1))
        Next
        Return s.ToString
    End Function

    Private Sub ResponderDialogos(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                Mensagens.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                f.Close()
            ElseIf f.GetType().Name = "DialogForm" Then
                Dim botao As String = "Cancel"
                If ArquivoEscolhido IsNot Nothing Then
                    f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = ArquivoEscolhido
                    botao = "Open"
                End If
                f.Controls.OfType(Of Button).First(Function(b) b.Text = botao).PerformClick()
            End If
        Next
    End Sub
End Module
