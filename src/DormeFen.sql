-- The library's own tables. Flags are INT, written and compared as 0 and 1.
CREATE TABLE IF NOT EXISTS DORMEFEN_DEPARA_COLABORADOR (
    dcCodPessoa INT NOT NULL PRIMARY KEY,
    dcIdDormeFen VARCHAR(60),
    dcOrigemExportacao INT,
    dcUltimoEnvio VARCHAR(20),
    dcAceitouTermoPrivacidade INT NOT NULL DEFAULT 0,
    dcAceitouTermoConsultaSCR INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS DORMEFEN_INFORME_HEADER (
    iphCodEmpresa VARCHAR(10) NOT NULL,
    iphCompetencia INT NOT NULL,
    iphIdLote VARCHAR(60) NOT NULL,
    iphCNPJ VARCHAR(20),
    iphStatus VARCHAR(30),
    iphTotalPrevisto DECIMAL(15,2),
    iphTotalRepassado DECIMAL(15,2),
    iphTotalNaoConsignado DECIMAL(15,2),
    PRIMARY KEY (iphCodEmpresa, iphCompetencia, iphIdLote)
);

CREATE TABLE IF NOT EXISTS DORMEFEN_INFORME_DETALHE (
    ipdIdLote VARCHAR(60) NOT NULL,
    ipdCompetencia INT NOT NULL,
    ipdCodPessoa INT NOT NULL,
    ipdIdContrato VARCHAR(60) NOT NULL,
    ipdIdParcela VARCHAR(60) NOT NULL,
    ipdCPF VARCHAR(14),
    ipdValor DECIMAL(15,2),
    ipdStatus VARCHAR(30),
    ipdDataVencimento DATE,
    ipdStatusDesconto INT,
    ipdValorIncluidoNaFolha DECIMAL(15,2),
    PRIMARY KEY (ipdIdLote, ipdIdParcela)
);

-- A row per installment that payroll reports back; ipnStatus holds EInformeStatusNotificacao.
CREATE TABLE IF NOT EXISTS DORMEFEN_INFORME_NOTIFICA (
    ipnIdLote VARCHAR(60) NOT NULL,
    ipnIdParcela VARCHAR(60) NOT NULL,
    ipnStatus INT,
    ipnEnviado INT NOT NULL DEFAULT 0,
    PRIMARY KEY (ipnIdLote, ipnIdParcela)
);
