Imports System.Data.OleDb

Namespace BLL
Public Class Empresa
    ''' <summary>
    ''' Lê em empresa.mdb a empresa com este código, cada campo de Model.Empresa da coluna de
    ''' mesmo nome (NULL vira ""). Retorna Nothing quando nenhuma empresa tem o código.
    ''' </summary>
    Public Function ConsultarEmpresaPorCódigo(ByVal Código As String) As Model.Empresa
        Dim OEmpresa As Model.Empresa = Nothing
        conexaoempresa = New OleDbConnection(ConnectionStringempresa)
        cmd = New OleDbCommand("SELECT * FROM empresa WHERE Código = ?", conexaoempresa)
        cmd.Parameters.AddWithValue("?", If(Código, ""))
        Try
            conexaoempresa.Open()
            mydr = cmd.ExecuteReader()
            If mydr.Read Then
                OEmpresa = New Model.Empresa
                For Each campo As Reflection.FieldInfo In GetType(Model.Empresa).GetFields()
                    If IsDBNull(mydr(campo.Name)) Then
                        campo.SetValue(OEmpresa, "")
                    Else
                        campo.SetValue(OEmpresa, mydr(campo.Name).ToString)
                    End If
                Next
            End If
            mydr.Close()
        Finally
            conexaoempresa.Close()
        End Try
        Return OEmpresa
    End Function
End Class

End Namespace
