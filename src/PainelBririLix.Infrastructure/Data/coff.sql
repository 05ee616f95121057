-- Schema of coff.dat, the local SQLite database that the C# panel (PainelBririLix.Infrastructure) and the VB panel (PainelBririLix.DAL) share.
-- The union of the tables and columns both stacks read and write. Every statement is idempotent,
-- so it can run on a new file or on an existing one.

CREATE TABLE IF NOT EXISTS cliente (
    id                      INTEGER PRIMARY KEY,
    cnpj_cliente            TEXT,
    id_cliente_bririlix     INTEGER,
    exibir_dados_relatorio  INTEGER DEFAULT 0,
    razao_social            TEXT,
    cliente_valido          TEXT,
    email                   TEXT,
    senha                   TEXT,
    numero_serie            TEXT,
    logo                    TEXT
);

CREATE TABLE IF NOT EXISTS produto_contratado (
    id                      INTEGER PRIMARY KEY AUTOINCREMENT,
    codigo                  TEXT,
    nome                    TEXT,
    logo                    TEXT,
    img                     TEXT,
    status                  TEXT,
    link_download           TEXT,
    link_informativo        TEXT,
    instalado               INTEGER,
    serial_key              TEXT,
    mes_cancelamento        TEXT,
    quantidade_empresas     NUMERIC,
    mostrar_painel          INTEGER DEFAULT 0,
    situacao_contrato       TEXT,
    caminho_instalacao      TEXT,
    caminho_logo            TEXT
);

CREATE TABLE IF NOT EXISTS produto_nao_contratado (
    id                      INTEGER PRIMARY KEY AUTOINCREMENT,
    codigo                  TEXT,
    nome                    TEXT,
    logo                    TEXT,
    img                     TEXT,
    status                  TEXT,
    link_download           TEXT,
    link_informativo        TEXT,
    instalado               INTEGER,
    serial_key              TEXT,
    mes_cancelamento        TEXT,
    quantidade_empresas     NUMERIC,
    mostrar_painel          INTEGER DEFAULT 0,
    situacao_contrato       TEXT
);

CREATE TABLE IF NOT EXISTS configuracao_painel (
    id                      INTEGER PRIMARY KEY,
    data_ultimo_acesso      TEXT,
    tipo_instalacao         TEXT,
    cnpj_cliente            TEXT,
    opt                     INTEGER DEFAULT 0,
    remoto                  INTEGER DEFAULT 0,
    vacum                   INTEGER DEFAULT 0,
    bkp                     INTEGER DEFAULT 0,
    homologacao             INTEGER DEFAULT 0,
    sat                     INTEGER DEFAULT 0,
    login_email             TEXT,
    login_senha_enc         TEXT
);

CREATE TABLE IF NOT EXISTS versao (
    id                      INTEGER PRIMARY KEY,
    versao                  TEXT,
    detalhes                TEXT,
    tipo_atualizacao        TEXT,
    url_pacote              TEXT,
    uuid                    TEXT,
    data_ultima_atualizacao TEXT,
    exibir_release          INTEGER DEFAULT 0,
    versao_disponivel_nova  TEXT,
    data_ultima_verificacao TEXT,
    estimativa_minutos      INTEGER,
    release_notes_pendente  TEXT,
    versao_notas_exibidas   TEXT,
    versao_atualizada       INTEGER DEFAULT 0,
    versaoPainel            INTEGER
);

CREATE TABLE IF NOT EXISTS aditivo_contratado (
    id                      INTEGER PRIMARY KEY AUTOINCREMENT,
    nome_aditivo            TEXT,
    produto                 TEXT,
    menu_key                TEXT,
    situacao                TEXT,
    codigo_produto          TEXT
);

CREATE TABLE IF NOT EXISTS aditivo_nao_contratado (
    id                      INTEGER PRIMARY KEY AUTOINCREMENT,
    nome_aditivo            TEXT,
    produto                 TEXT,
    menu_key                TEXT,
    situacao                TEXT,
    codigo_produto          TEXT
);

CREATE TABLE IF NOT EXISTS workstation (
    id                      INTEGER PRIMARY KEY AUTOINCREMENT,
    fingerprint             TEXT,
    processador_id          TEXT,
    placa_mae_id            TEXT,
    bios_serial             TEXT,
    system_uuid             TEXT,
    rotulo                  TEXT,
    tipo                    TEXT,
    servidor                INTEGER DEFAULT 0,
    admin                   INTEGER DEFAULT 0,
    liberar_acesso          INTEGER DEFAULT 0,
    sistema_operacional     TEXT,
    serial_instalacao       TEXT,
    versao_uuid             TEXT,
    versao_atual            TEXT,
    release_exibido         INTEGER DEFAULT 0,
    data_coleta             TEXT,
    ultimo_acesso_api       TEXT
);

CREATE TABLE IF NOT EXISTS produto_favorito (
    produto_id              INTEGER,
    workstation_id          INTEGER
);

CREATE TABLE IF NOT EXISTS workstation_produto (
    workstation_id          INTEGER,
    produto_id              INTEGER,
    serial_key              TEXT,
    ativo                   INTEGER DEFAULT 0,
    data_validacao          TEXT,
    UNIQUE (workstation_id, produto_id)
);

CREATE TABLE IF NOT EXISTS conexao (
    id                      INTEGER PRIMARY KEY AUTOINCREMENT,
    tipo_conexao            TEXT DEFAULT '0',
    descricao               TEXT,
    servidor                TEXT,
    porta                   TEXT DEFAULT '5432',
    usuario                 TEXT,
    senha                   TEXT,
    banco_dados             TEXT
);

CREATE TABLE IF NOT EXISTS atualizacao (
    Id                      INTEGER PRIMARY KEY CHECK (Id = 1),
    Atualizando             BOOLEAN NOT NULL DEFAULT 0
);
