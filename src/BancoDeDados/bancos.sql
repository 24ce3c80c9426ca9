-- bancos.mdb: a descrição de cada código de ocorrência, por banco.
CREATE TABLE ocorrencias (ocorrenciaCod TEXT, bancosCod INTEGER, ocorrenciaDesc TEXT);
INSERT INTO ocorrencias (ocorrenciaCod, bancosCod, ocorrenciaDesc)
SELECT o.column1, b.column1, o.column2 FROM (VALUES
  ('02', 'ENTRADA CONFIRMADA'), ('03', 'ENTRADA REJEITADA'), ('06', 'LIQUIDAÇÃO NORMAL'),
  ('07', 'LIQUIDAÇÃO PARCIAL'), ('08', 'LIQUIDAÇÃO EM CARTÓRIO'), ('09', 'BAIXA SIMPLES'),
  ('15', 'LIQUIDAÇÃO EM CARTÓRIO'), ('17', 'LIQUIDAÇÃO APÓS BAIXA')) o,
  (VALUES (341), (237), (33)) b;
