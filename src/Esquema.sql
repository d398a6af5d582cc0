-- Payroll tables that ClsEnvio.AlterarContratoTrabalhador reads and marks, with the keys and
-- columns it names. Plain T-SQL; the SQL Server stand-in in stubs/ runs it into SQLite.
CREATE TABLE TabContratoCL (
    IdTabCtr INT NOT NULL PRIMARY KEY,
    CodTabCtr NVARCHAR(10)
);

CREATE TABLE Contrato (
    IdContrato INT NOT NULL PRIMARY KEY,
    IdTabCtr INT NOT NULL REFERENCES TabContratoCL (IdTabCtr)
);

CREATE TABLE LocalTrabalho (
    IdLocalTrabalho INT NOT NULL PRIMARY KEY,
    CodLocalTrabalho NVARCHAR(10)
);

CREATE TABLE Profissoes (
    IdProfissao INT NOT NULL PRIMARY KEY,
    CodProfissao NVARCHAR(20)
);

CREATE TABLE TabMotivoCL (
    IdTabMot INT NOT NULL PRIMARY KEY
);

CREATE TABLE Funcionario (
    IdPessoa INT NOT NULL PRIMARY KEY,
    NumBenefPessoa NVARCHAR(11),
    DtNascPessoa NVARCHAR(10),
    InicioContratoPessoa NVARCHAR(10),
    FimContratoPessoa NVARCHAR(10),
    TipoTWSPessoa INT,
    VencBasePessoa DECIMAL(12, 2),
    NumDiuturPessoa INT,
    ValorDiuturPessoa DECIMAL(12, 2),
    IdContrato INT NOT NULL REFERENCES Contrato (IdContrato),
    IdLocalTrabalho INT NOT NULL REFERENCES LocalTrabalho (IdLocalTrabalho),
    IdProfissao INT NOT NULL REFERENCES Profissoes (IdProfissao),
    IdTabMot INT REFERENCES TabMotivoCL (IdTabMot),
    EnvTWSPessoa INT NOT NULL DEFAULT 0,
    DataTWSPessoa NVARCHAR(10)
);
