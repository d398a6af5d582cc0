-- Rows for the tests: employees 41 and 42 with a whole contract (42's open-ended, with no end
-- date), 43 without a start date, which the web service refuses.
INSERT INTO TabContratoCL (IdTabCtr, CodTabCtr) VALUES (1, '10');
INSERT INTO Contrato (IdContrato, IdTabCtr) VALUES (1, 1);
INSERT INTO LocalTrabalho (IdLocalTrabalho, CodLocalTrabalho) VALUES (1, '1');
INSERT INTO Profissoes (IdProfissao, CodProfissao) VALUES (1, '2.5.1.1.0');
INSERT INTO Funcionario (IdPessoa, NumBenefPessoa, DtNascPessoa, InicioContratoPessoa, FimContratoPessoa, TipoTWSPessoa,
    VencBasePessoa, NumDiuturPessoa, ValorDiuturPessoa, IdContrato, IdLocalTrabalho, IdProfissao) VALUES
    (41, '12345678901', '1980-05-01', '2020-01-01', '', 1, 1272.50, 3, 25.00, 1, 1, 1),
    (42, '12345678902', '1981-06-02', '2021-02-01', NULL, 2, 1272.50, 3, 25.00, 1, 1, 1),
    (43, '12345678903', '1975-01-01', '', '', 3, 900.00, 0, 0, 1, 1, 1);
