Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports LeituraDeRetornoRemessa.Model
Imports System.Data.SqlClient

Module ModuloRetorno


    ''' <summary>
    ''' The connection strings are built once, when the module is first touched, and point at .mdb
    ''' files in the executable's folder through the Jet 4.0 OLE DB provider, which runs only in a
    ''' 32-bit process.
    ''' </summary>
    Public ConnectionString As Object = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & App_Path() & "\emp01.mdb;User Id=admin;Password=;"

    Public ConnectionStringempresa As Object = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & App_Path() & "\empresa.mdb;User Id=admin;Password=;"

    Public ConnectionStringBanco As Object = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & App_Path() & "\bancos.mdb;User Id=admin;Password=;"
    Public Retorno As String
    Public valorpagolog As String
    Public valortitulolog As String
    ''' <summary>
    ''' The connection is only constructed here on bancos.mdb; nothing in this module opens or
    ''' closes it.
    ''' </summary>
    Public conOcorrencia As OleDbConnection = New OleDbConnection(ConnectionStringBanco)
    Public dataOcorrenciaFormatada As String
    Public clientesErro As ArrayList = New ArrayList
    Public titulosErro As ArrayList = New ArrayList
    ''' <summary>
    ''' letra and numeros are shared accumulators that separaLetra appends to, so each caller must
    ''' reset both to "" before calling it, as formataCodigo does.
    ''' </summary>
    Public letra As String = ""
    Public numeros As String = ""
    Public caminhoPDF As String = App_Path() & "\NFE\BOLETOS\"
    Public Downloads As String = "c:\users\" & Environment.UserName & "\Downloads\"
    Public conexaoempresa As OleDbConnection

    Public cmd As OleDbCommand
    Public mydr As OleDbDataReader

    Public DescriçãoRejeição As String

    Public Servidor As String
    Public NomeDoBanco As String
    Public UsuarioSql As String
    Public senhaSQL As String
    Public TipoDataSql As String
    Public TipoBcoDados As String
    Public ArquivoIni As String
    Public mysql As String
    Public CódigoDaEmpresa As String
    Public CodigoDoUsuario As String

    Public PathSistema As String
    Public Pathempresa As String
    Public identificador As String
    Public NumDoc As String

    ''' <summary>
    ''' Declare Auto uses the Unicode entry points; the API writes into the buffer string and
    ''' returns how many characters it copied, not counting the terminator.
    ''' </summary>
    Public Declare Auto Function GetPrivateProfileString Lib "Kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Auto Function WritePrivateProfileString Lib "Kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Reads a key from the file named by ArquivoIni, so ArquivoIni must be set first; a missing
    ''' key returns the empty default. With VL_Size 50 and a stored value of 8 characters, the API
    ''' returns 8 and Left keeps only those 8, dropping the space padding; longer values are cut to
    ''' VL_Size minus one.
    ''' </summary>
    Public Function Fu_le_Meuini(ByVal VL_Sec As String, ByVal VL_Key As String, ByVal VL_Size As Integer) As String
        On Error GoTo err_nome

        Dim VL_Buffer As String   'Buffer de Espacos
        Dim VL_Len As Integer     'Tamanho
        Dim VL_res As Integer
        Dim VL_Defa As String = ""   'Default
        Dim VL_Ini As String      'Arquivo.Ini

        VL_Buffer = Space(VL_Size)   'cria buffer
        VL_Len = Len(VL_Buffer)      'recebe o tamanho

        VL_Ini = ArquivoIni

        VL_res = GetPrivateProfileString(VL_Sec, VL_Key, VL_Defa, VL_Buffer, VL_Len, VL_Ini)
        Fu_le_Meuini = Left(VL_Buffer, VL_res)   'tira espaço em branco da variavel
        Exit Function

err_nome:
        Fu_le_Meuini = VL_Defa
        Resume Next
    End Function
    Public Function App_Path() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ''' <summary>
    ''' Pads the numeric part of a document code to 8 digits and puts any letters after it, so "12A"
    ''' gives "00000012A". When cod is Nothing, the code is looked up by bank number; a blank result
    ''' shows a message and returns Nothing.
    ''' </summary>
    Public Function formataCodigo(ByVal cod As String, ByVal numerobanco As String, ByVal codocorrencia As String) As String
        If cod Is Nothing Then
            cod = frmRetorno.getBuscaNumBanco(numerobanco)
            If cod.Trim = "" Then
                MsgBox("Atenção!!! Título Não Possui Número de Documento: " & _
                       numerobanco & ", Ocorrência: " & codocorrencia & " Este Título não poderá ser baixado.", MsgBoxStyle.Critical)
                Exit Function
            End If
        End If

        letra = ""
        numeros = ""
        cod = separaLetra(cod)
        ' Codes with 8 or more digit characters, or none, skip padding and come back as numbers
        ' followed by letters, as produced by separaLetra.
        If Len(numeros) < 8 Then
            If Len(numeros) = 1 Then
                cod = "0000000" & Mid(numeros, 1, 1) & letra
            ElseIf Len(numeros) = 2 Then
                cod = "000000" & Mid(numeros, 1, 2) & letra
            ElseIf Len(numeros) = 3 Then
                cod = "00000" & Mid(numeros, 1, 3) & letra
            ElseIf Len(numeros) = 4 Then
                cod = "0000" & Mid(numeros, 1, 4) & letra
            ElseIf Len(numeros) = 5 Then
                cod = "000" & Mid(numeros, 1, 5) & letra
            ElseIf Len(numeros) = 6 Then
                cod = "00" & Mid(numeros, 1, 6) & letra
            ElseIf Len(numeros) = 7 Then
                cod = "0" & Mid(numeros, 1, 7) & letra
            End If
        End If


        Return cod

    End Function

    ''' <summary>
    ''' Every character that is not a letter, including digits, spaces and hyphens, goes to numeros,
    ''' so "A1-2" yields "1-2A". Results accumulate across calls unless the caller clears the shared
    ''' fields.
    ''' </summary>
    Public Function separaLetra(ByVal cod As String) As String
        For i As Integer = 0 To cod.Length - 1
            If Char.IsLetter(cod.Chars(i)) Then
                letra = letra & cod.Chars(i)
            Else
                numeros = numeros & cod.Chars(i)
            End If
        Next
        Return numeros & letra
    End Function
    ''' <summary>
    ''' Applies a fixed look to the grid and makes it read-only with whole-row selection.
    ''' </summary>
    Public Sub colorirGrid(ByRef datagrid As DataGridView)
        datagrid.CellBorderStyle = DataGridViewCellBorderStyle.None
        datagrid.BackgroundColor = Color.LightGray
        datagrid.DefaultCellStyle.SelectionBackColor = Color.Green
        datagrid.DefaultCellStyle.SelectionForeColor = Color.Yellow
        datagrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        datagrid.ForeColor = Color.Black

        datagrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        datagrid.AllowUserToResizeColumns = False

        datagrid.RowsDefaultCellStyle.BackColor = Color.Bisque
        datagrid.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige
        datagrid.ReadOnly = True
    End Sub
    ''' <summary>
    ''' Expects a 10-character date with fixed positions. Input "AA/BB/CCCC" becomes "CCCC/BB/AA"
    ''' for style "101", and "CCCC/AA/BB" for "103" or any other value.
    ''' </summary>
    Public Function ConverteDataSQL(ByVal data As String)
        Select Case TipoDataSql
            Case "103"
                Return Mid(data, 7, 4) & "/" & Mid(data, 1, 2) & "/" & Mid(data, 4, 2)
            Case "101"
                Return Mid(data, 7, 4) & "/" & Mid(data, 4, 2) & "/" & Mid(data, 1, 2)
            Case Else
                Return Mid(data, 7, 4) & "/" & Mid(data, 1, 2) & "/" & Mid(data, 4, 2)
        End Select

    End Function
    ''' <summary>
    ''' XORs each character code with twice its 1-based position, so "AB" becomes Chr(65 Xor 2) and
    ''' Chr(66 Xor 4), giving "CF". An empty or all-blank input returns Nothing, because the
    ''' accumulator is never assigned.
    ''' </summary>
    Public Function CripSenha(ByVal strSenha As String) As String
        Dim intCont As Integer
        Dim strLetra As String
        Dim strNewSenha As String

        strSenha = Trim(strSenha)
        For intCont = 1 To Len(strSenha)
            strLetra = Asc(Mid$(strSenha, intCont, 1))
            ' Str adds a leading space for positive numbers, and Trim removes it before Chr
            ' converts the number back to a character.
            strLetra = Chr(Trim(Str(CLng(Val(strLetra)) Xor (intCont * 2))))
            strNewSenha = strNewSenha + strLetra
        Next intCont
        Return strNewSenha
    End Function
    '** TIRA PONTO OU BARRAS DAS COMPRAS **'
    Public Function EliminaPontoseBarras(ByVal texto As String)
        Dim textoOriginal As String
        textoOriginal = Trim(texto)
        texto = ""
        ' Keeps only the characters that IsNumeric accepts one at a time, so "12/34" becomes
        ' "1234"; input with no such characters returns "".
        For Loop_Index = 1 To Len(textoOriginal)
            'Uso do If para eliminar os pontos ou barras!
            If IsNumeric(Mid(textoOriginal, Loop_Index, 1)) = True Then
                texto = texto + Mid(textoOriginal, Loop_Index, 1)
            End If
        Next
        Return texto
    End Function
End Module
