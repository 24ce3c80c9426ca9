-- Banco de dados da empresa (emp01.mdb): os títulos a receber e os clientes.
-- Datas como 'aaaa-mm-dd'; RTRIM faz as comparações ignorarem brancos à direita.
CREATE TABLE clientes (codigocliente INTEGER PRIMARY KEY, razaosocial TEXT);
CREATE TABLE recebimento (NumeroTitulo TEXT COLLATE RTRIM, NumBanco TEXT COLLATE RTRIM,
  idcliente INTEGER, Emissao TEXT, valor DOUBLE, Pagamento TEXT, Acrescimo DOUBLE,
  ValorPago DOUBLE, Obs TEXT, Registro TEXT);
