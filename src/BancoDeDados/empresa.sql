-- empresa.mdb: o cadastro de empresas do ERP, uma coluna por campo de Model.Empresa.
CREATE TABLE empresa (Código INTEGER PRIMARY KEY, NomeDaEmpresa TEXT, cgc TEXT, IEstadual TEXT,
  Endereço TEXT, Numero TEXT, Bairro TEXT, Cidade TEXT, Estado TEXT, Cep TEXT, Contato TEXT,
  Fone TEXT, Fax TEXT, EndCobrança TEXT, EndEntrega TEXT, Atualiza_Pedido TEXT, Ibge TEXT,
  Fantasia TEXT, CodMunicipio TEXT, Regime TEXT, BancoDeDados TEXT, NomeDoUsuario TEXT,
  Servidor TEXT, NomeDoBanco TEXT, Usuario TEXT, Senha TEXT, TipoDataSQL TEXT,
  TipoBcoDados TEXT, Porta TEXT);
INSERT INTO empresa (Código, NomeDaEmpresa, cgc, BancoDeDados, TipoDataSQL)
VALUES (1, 'EMPRESA PADRAO', '12345678000195', 'emp01.mdb', '103');
