-- Sample rows of the host's tables, for the example: one company with its paying branch and four
-- employees (Ana supervises the others; Bruno has another consigned loan last month; Carla lacks
-- her RG; Davi is dismissed). Loading it again resets them and empties the library's tables.
DELETE FROM EMPRESA; DELETE FROM EMPRESA_DESCRITOR; DELETE FROM FILIAL; DELETE FROM PARAMETRO_EMPRESA;
DELETE FROM PARAMETRO_GLOBAL; DELETE FROM PARAMETRO_FILIAL; DELETE FROM MATRICULA_EXTERNA; DELETE FROM PESSOA_PESS;
DELETE FROM PESSOA_FISICA; DELETE FROM PESSOA_FUNC; DELETE FROM PESSOA_FIS_FUNC; DELETE FROM TIPO_PESSOA;
DELETE FROM CES_CARGO; DELETE FROM TPLOGRAD; DELETE FROM NACIONAL; DELETE FROM ESTCIVIL; DELETE FROM FICHAFINANC_DETALHE;
DELETE FROM DORMEFEN_DEPARA_COLABORADOR; DELETE FROM DORMEFEN_INFORME_HEADER; DELETE FROM DORMEFEN_INFORME_DETALHE;
DELETE FROM DORMEFEN_INFORME_NOTIFICA;

INSERT INTO EMPRESA VALUES ('1', 'Metalúrgica Exemplo Ltda');
INSERT INTO EMPRESA_DESCRITOR VALUES ('1', '1');
INSERT INTO FILIAL VALUES ('1', 1, 'Matriz São Paulo', '12345678000195'), ('1', 2, 'Filial Campinas', '12345678000276');
INSERT INTO PARAMETRO_EMPRESA VALUES ('1', 87, '1');
INSERT INTO PARAMETRO_GLOBAL VALUES (101, '501,502');
INSERT INTO TIPO_PESSOA VALUES ('1', 'Empregado');
INSERT INTO CES_CARGO VALUES ('1', '10', 'Analista de RH'), ('1', '20', 'Supervisora de Produção'), ('1', '30', 'Operador de Máquinas');
INSERT INTO TPLOGRAD VALUES ('1', 'Rua'), ('2', 'Avenida');
INSERT INTO NACIONAL VALUES ('10', 'Brasileira');
INSERT INTO ESTCIVIL VALUES ('1', '1'), ('2', '2');
INSERT INTO MATRICULA_EXTERNA VALUES (1, '1', 1, 1001, 'Ana Souza', '1', 0), (2, '1', 1, 1002, 'Bruno Lima', '1', 0),
    (3, '1', 2, 1003, 'Carla Dias', '1', 0), (4, '1', 1, 1004, 'Davi Rocha', '3', 0);
INSERT INTO PESSOA_PESS VALUES
    (1, '1', '01310100', '2', 'Paulista', '1000', 'Apto 51', 'Bela Vista', 'ana.souza@exemplo.com.br'),
    (2, '1', '04538132', '1', 'Funchal', '200', NULL, 'Vila Olímpia', 'bruno.lima@exemplo.com.br'),
    (3, '1', '13010111', '1', 'Barão de Jaguara', '45', NULL, 'Centro', 'carla.dias@exemplo.com.br'),
    (4, '1', '01001000', '1', 'Direita', '12', NULL, 'Sé', 'davi.rocha@exemplo.com.br');
INSERT INTO PESSOA_FISICA VALUES
    (1, '52998224725', '1985-03-12', '2', '2', '10', 'Maria Souza', '123456789', 'SSP', '2005-06-01', 'SP', '3550308'),
    (2, '11144477735', '1992-11-30', '1', '1', '10', 'Joana Lima', '987654321', 'SSP', '2010-09-20', 'SP', '3550308'),
    (3, '86288366757', '1990-07-04', '2', '1', '10', 'Rita Dias', NULL, 'SSP', '2008-02-14', 'SP', '3509502'),
    (4, '39053344705', '1988-01-25', '1', '2', '10', 'Lúcia Rocha', '456789123', 'SSP', '2006-05-10', 'SP', '3550308');
INSERT INTO PESSOA_FUNC VALUES (1, 0, '2015-02-01', '101'), (2, 1, '2019-08-15', '101'), (3, 1, '2021-04-05', '101'),
    (4, 1, '2018-01-10', '101');
INSERT INTO PESSOA_FIS_FUNC VALUES (1, '20', 8200.00, 1), (2, '30', 3900.00, 1), (3, '10', 4500.00, 1), (4, '30', 3100.00, 1);
INSERT INTO FICHAFINANC_DETALHE VALUES (2, DATE_FORMAT(CURDATE() - INTERVAL 1 MONTH, '%Y%m'), 501);
