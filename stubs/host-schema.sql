-- Stand-in for the host HR system's tables: only the columns that the library's SQL names.
CREATE TABLE IF NOT EXISTS EMPRESA (empCodEmpresa VARCHAR(10) PRIMARY KEY, empRazaoSocial VARCHAR(100));
CREATE TABLE IF NOT EXISTS EMPRESA_DESCRITOR (dcrCodEmpresa VARCHAR(10) PRIMARY KEY, dcrCodEmpCargo VARCHAR(10));
CREATE TABLE IF NOT EXISTS FILIAL (filCodEmpresa VARCHAR(10), filNroFilial INT, filNomeFilial VARCHAR(100),
    filCGCCompleto VARCHAR(20), PRIMARY KEY (filCodEmpresa, filNroFilial));
-- Sequence 87 of PARAMETRO_EMPRESA names the paying branch.
CREATE TABLE IF NOT EXISTS PARAMETRO_EMPRESA (parEmpCodEmpresa VARCHAR(10), parEmpNroSequencial INT,
    parEmpConteudoParam VARCHAR(255), PRIMARY KEY (parEmpCodEmpresa, parEmpNroSequencial));
-- Sequence 101 of PARAMETRO_GLOBAL lists the payroll codes of other consigned loans.
CREATE TABLE IF NOT EXISTS PARAMETRO_GLOBAL (parGloNroSequencial INT PRIMARY KEY, parGloConteudoParam VARCHAR(255));
CREATE TABLE IF NOT EXISTS PARAMETRO_FILIAL (parFilCodEmpresa VARCHAR(10), parFilNroFilial INT, parFilNroSequencial INT,
    parFilConteudoParam VARCHAR(255), PRIMARY KEY (parFilCodEmpresa, parFilNroFilial, parFilNroSequencial));
CREATE TABLE IF NOT EXISTS MATRICULA_EXTERNA (mteCodPessoa INT PRIMARY KEY, mteCodEmpresa VARCHAR(10), mteNroFilial INT,
    mteNroMatrExterno INT, mteNomeExtenso VARCHAR(100), mteUltSituacao VARCHAR(2), mteCandidato INT NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS PESSOA_PESS (pesCodPessoa INT PRIMARY KEY, pesTipoPessoa VARCHAR(5), pesEndCEP VARCHAR(10),
    pesESEndTpLogradouro VARCHAR(10), pesEndRua VARCHAR(100), pesEndNumero VARCHAR(10), pesEndComplem VARCHAR(50),
    pesEndBairro VARCHAR(60), pesEmail VARCHAR(100));
CREATE TABLE IF NOT EXISTS PESSOA_FISICA (pfiCodPessoa INT PRIMARY KEY, pfiCPFNumeroDigito VARCHAR(14), pfiDataNascim DATE,
    pfiSexo VARCHAR(2), pfiEstadoCivil VARCHAR(10), pfiNacionalidade VARCHAR(10), pfiNomeMae VARCHAR(100),
    pfiDINumero VARCHAR(20), pfiDIOrgaoEmissor VARCHAR(20), pfiDIDtEmissao DATE, pfiDIEstado VARCHAR(2),
    pfiESNascCodMunicipio VARCHAR(10));
CREATE TABLE IF NOT EXISTS PESSOA_FUNC (pfuCodPessoa INT PRIMARY KEY, pfuCodPessoaSuperv INT, pfuDtInicioContrato DATE,
    pfuESCodCateg VARCHAR(5));
CREATE TABLE IF NOT EXISTS PESSOA_FIS_FUNC (pffCodPessoa INT PRIMARY KEY, pffCodCargo VARCHAR(10),
    pffValorSalario DECIMAL(15,2), pffESTpRegimeTrab INT);
CREATE TABLE IF NOT EXISTS TIPO_PESSOA (tppCodTipoPessoa VARCHAR(5) PRIMARY KEY, tppDenominacao VARCHAR(60));
CREATE TABLE IF NOT EXISTS CES_CARGO (CodEmpresa VARCHAR(10), CodCargo VARCHAR(10), Denominacao VARCHAR(60),
    PRIMARY KEY (CodEmpresa, CodCargo));
CREATE TABLE IF NOT EXISTS TPLOGRAD (cadCodDetAssunto VARCHAR(10) PRIMARY KEY, cadDenominacao VARCHAR(60));
CREATE TABLE IF NOT EXISTS NACIONAL (cadCodDetAssunto VARCHAR(10) PRIMARY KEY, cadDenominacao VARCHAR(60));
CREATE TABLE IF NOT EXISTS ESTCIVIL (cadCodDetAssunto VARCHAR(10) PRIMARY KEY, cadCodRais VARCHAR(2));
CREATE TABLE IF NOT EXISTS FICHAFINANC_DETALHE (finCodPessoa INT, finDataCompet INT, finCodigoRubrica INT);
