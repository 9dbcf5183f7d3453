-- Schema of the tables, views and functions the code base reads and writes (SQL Server, T-SQL).
-- Written from the statements in the code (see shared notes, database.md sections 4 and 7); the SQL Server
-- stand-in (stubs/SqlServer) builds its database from this file. Keys that the code computes itself
-- (ISNULL(MAX(Id),0)+1) are plain columns; IDENTITY only where the code reads @@IDENTITY.

-------------------------------------------------------------------------------- 007: notifications
CREATE TABLE WNotif (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Assunto varchar(250) NULL,
    Mensagem text NULL,
    DataEnt datetime NULL,
    DataEnv datetime NULL,
    DataProc datetime NULL,
    ErrorMsg varchar(max) NULL,
    ErrorCount tinyint NOT NULL DEFAULT 0,
    Enviado bit NOT NULL DEFAULT 0,
    AccountID int NULL,
    Tipo int NOT NULL DEFAULT 1,
    ModuloId int NULL,
    RegistoId varchar(2000) NULL
)
GO
CREATE TABLE WNotifDest (
    NotifID int NOT NULL,
    Ln int NOT NULL,
    Tipo tinyint NOT NULL,
    Email varchar(500) NULL,
    ColabID int NULL,
    CONSTRAINT PK_WNotifDest PRIMARY KEY (NotifID, Ln)
)
GO
CREATE TABLE WNotifAttach (
    NotifID int NOT NULL,
    Ln int NOT NULL,
    AttachName varchar(500) NULL,
    Attach image NULL,
    CONSTRAINT PK_WNotifAttach PRIMARY KEY (NotifID, Ln)
)
GO
CREATE TABLE WNotifAccount (
    ID int NOT NULL PRIMARY KEY,
    Descr varchar(200) NULL,
    SMTPFrom varchar(200) NULL,
    SMTPHost varchar(200) NULL,
    SMTPPort int NULL,
    SMTPUserName varchar(200) NULL,
    SMTPPassword varchar(200) NULL,
    IsDefault bit NOT NULL DEFAULT 0,
    EnableSSL bit NOT NULL DEFAULT 0,
    DefaultCC varchar(1000) NULL,
    DefaultBCC varchar(1000) NULL,
    EmailType int NULL,
    ReadReceipt bit NULL,
    Tls int NULL,
    TargetName varchar(200) NULL
)
GO
CREATE TABLE WNotifTemplates (
    Id int NOT NULL PRIMARY KEY,
    Description varchar(200) NULL,
    QueryVariaveis nvarchar(max) NULL,
    ContaEnvioDefault int NULL,
    Template nvarchar(max) NULL,
    Active bit NOT NULL DEFAULT 1,
    [Default] bit NOT NULL DEFAULT 0,
    Subject nvarchar(250) NULL,
    Type varchar(100) NULL,
    Tipo int NULL,
    ListagemId int NULL,
    UtCriacao int NULL,
    DataCriacao datetime NULL,
    UtAlt int NULL,
    DataAlt datetime NULL
)
GO
CREATE TABLE WNotifTemplateLanguages (
    TemplateId int NOT NULL,
    LanguageCode varchar(10) NOT NULL,
    Subject nvarchar(250) NULL,
    Template nvarchar(max) NULL,
    UtCriacao int NULL,
    DataCriacao datetime NULL,
    UtAlt int NULL,
    DataAlt datetime NULL,
    CONSTRAINT PK_WNotifTemplateLanguages PRIMARY KEY (TemplateId, LanguageCode)
)
GO
CREATE TABLE WNotifTemplateDetails (
    TemplateId int NOT NULL,
    DetailTemplateId int NOT NULL,
    CONSTRAINT PK_WNotifTemplateDetails PRIMARY KEY (TemplateId, DetailTemplateId)
)
GO

-------------------------------------------------------------------------------- company, languages, employees
CREATE TABLE WLanguages (
    ID int NOT NULL PRIMARY KEY,
    Code varchar(10) NULL,
    Descr varchar(100) NULL,
    Principal bit NULL
)
GO
CREATE TABLE Company (
    ID int NOT NULL PRIMARY KEY,
    IDLingua int NULL,
    TimeZone varchar(100) NULL,
    LogoCaixaLogin varbinary(max) NULL
)
GO
CREATE TABLE Empresa (
    EmpresaID int NOT NULL PRIMARY KEY,
    Nome varchar(200) NULL,
    NomeComercial varchar(200) NULL,
    DirVersao varchar(500) NULL,
    Versao varchar(50) NULL
)
GO
CREATE TABLE AMS_Linguas (
    CodLingua varchar(10) NOT NULL PRIMARY KEY,
    Descricao varchar(100) NULL,
    Iniciais varchar(10) NULL
)
GO
CREATE TABLE Pais (
    ID int NOT NULL PRIMARY KEY,
    LinguaId int NULL
)
GO
CREATE TABLE ModConfig (
    ModuloID int NOT NULL PRIMARY KEY,
    NomeModulo varchar(100) NULL,
    Descr varchar(200) NULL,
    URLModulo varchar(500) NULL
)
GO
CREATE TABLE EntradasMenu (
    EntradaID int NOT NULL PRIMARY KEY,
    ModuloID int NULL
)
GO
CREATE TABLE Ent (
    EntID int NOT NULL PRIMARY KEY,
    NomeComercial varchar(200) NULL
)
GO
CREATE TABLE Listagem (
    ID int NOT NULL PRIMARY KEY,
    Descr varchar(200) NULL
)
GO
CREATE TABLE Colab (
    ID int NOT NULL PRIMARY KEY,
    Nome varchar(200) NULL,
    NomeAbrev varchar(100) NULL,
    Email varchar(200) NULL,
    Activo bit NOT NULL DEFAULT 1,
    externo bit NOT NULL DEFAULT 0,
    DefaultEmail bit NULL,
    PeriodAlertasNotif int NULL,
    DataProxAlertasNotif datetime NULL,
    FotoThumb varbinary(max) NULL,
    IDLingua int NULL,
    PaisID int NULL
)
GO
CREATE TABLE ColabSec (
    ColabID int NOT NULL,
    SectorId int NOT NULL,
    CONSTRAINT PK_ColabSec PRIMARY KEY (ColabID, SectorId)
)
GO
CREATE TABLE ColabVisao (
    ColabId int NOT NULL,
    VisaoId varchar(100) NOT NULL,
    CONSTRAINT PK_ColabVisao PRIMARY KEY (ColabId, VisaoId)
)
GO
CREATE TABLE Sector (
    Id int NOT NULL PRIMARY KEY,
    Descr varchar(200) NULL
)
GO
CREATE TABLE Resp (
    Id int NOT NULL PRIMARY KEY,
    Descr varchar(200) NULL,
    activo bit NULL
)
GO
CREATE TABLE RespColab (
    RespID int NOT NULL,
    ColabID int NOT NULL,
    CONSTRAINT PK_RespColab PRIMARY KEY (RespID, ColabID)
)
GO
CREATE TABLE IM_Users (
    Id int NOT NULL PRIMARY KEY,
    Name varchar(200) NULL,
    Employee_Id int NULL,
    Email varchar(200) NULL,
    Type int NULL,
    Photo varbinary(max) NULL,
    Active bit NULL
)
GO
CREATE TABLE EquipLoc (
    EquipID int NOT NULL,
    SectorId int NULL
)
GO
CREATE TABLE Equip (
    ID int NOT NULL PRIMARY KEY,
    LocActualSectorId int NULL
)
GO
CREATE TABLE AUT_Users (IDUser int NOT NULL PRIMARY KEY, Name varchar(200) NULL, Username varchar(100) NULL)
GO
CREATE TABLE AUT_UserGroups (IDUser int NOT NULL, IDGroup int NOT NULL, CONSTRAINT PK_AUT_UserGroups PRIMARY KEY (IDUser, IDGroup))
GO
CREATE TABLE AUT_Groups (IDGroup int NOT NULL PRIMARY KEY, Name varchar(200) NULL)
GO
CREATE TABLE AMS_Funcionarios (CodUser int NOT NULL PRIMARY KEY, CodUnidade int NULL, Estado varchar(1) NULL)
GO
CREATE TABLE AMS_Unidades (CodUnidade int NOT NULL PRIMARY KEY, Nome varchar(200) NULL)
GO
CREATE VIEW vwWNotifSuggestedContacts AS
    SELECT Nome, Email, CAST(NULL AS varchar(500)) AS Observacoes FROM Colab WHERE ISNULL(Email, '') <> '' AND Activo = 1
GO

-------------------------------------------------------------------------------- 003: users and login
CREATE TABLE Utilizadores (
    ID int NOT NULL PRIMARY KEY,
    [Login] varchar(100) NULL,
    [Password] varchar(200) NULL,
    Nome varchar(200) NULL,
    Activo bit NULL,
    TipoUtilizador int NULL,
    UpdPass bit NULL,
    Email varchar(200) NULL,
    IntegrityCheck varchar(128) NULL,
    EntID int NULL,
    ColabID int NULL,
    AuthenticationMode int NULL,
    DataUpdPass datetime NULL,
    WindowTabStyle bit NULL,
    ApplicationStyle varchar(100) NULL,
    DataAtualizacaoEstiloAplicacao datetime NULL,
    ModEntrada int NULL,
    FailedLogins int NULL,
    Admin bit NULL,
    Supervisor bit NULL,
    ClientCodeAlWeb varchar(50) NULL,
    ClientTypeAlWeb int NULL,
    UsaTaskManager bit NULL,
    Autenticacao2Fatores bit NULL,
    CertDigID int NULL
)
GO
CREATE TABLE UtPref (ut int NOT NULL PRIMARY KEY, mostranotif int NULL, painelnav int NULL, painelpers int NULL)
GO
CREATE TABLE UtilizadoresLn (UtilizadorID int NOT NULL, GrupoUtID int NOT NULL, CONSTRAINT PK_UtilizadoresLn PRIMARY KEY (UtilizadorID, GrupoUtID))
GO
CREATE TABLE GruposUt (GrupoUtId int NOT NULL PRIMARY KEY, ADGroup varchar(200) NULL)
GO
CREATE TABLE Utilizador2FAMaq (
    ID varchar(50) NOT NULL PRIMARY KEY,
    UserID int NULL,
    Maquina varchar(200) NULL,
    DataValidade datetime NULL
)
GO
CREATE TABLE Config (Id int NOT NULL PRIMARY KEY, Valor varchar(max) NULL)
GO
CREATE TABLE AuditLogUsers (Id int NOT NULL PRIMARY KEY, Name varchar(200) NULL)
GO
CREATE TABLE DigitalLab_Units (Id int NOT NULL PRIMARY KEY, Name varchar(200) NULL)
GO
CREATE TABLE Databases (
    Name varchar(100) NOT NULL PRIMARY KEY,
    Server varchar(200) NULL,
    BD varchar(200) NULL,
    username varchar(100) NULL,
    password varchar(200) NULL
)
GO
CREATE TABLE CertDigConfig (
    CertID int NOT NULL PRIMARY KEY,
    ContactInfo varchar(200) NULL, Reason varchar(200) NULL, Location varchar(200) NULL, ImagePath varchar(500) NULL,
    posX int NULL, posY int NULL, posH int NULL, posW int NULL, SerialID varchar(200) NULL,
    BinarioCertificado varbinary(max) NULL, PasswordCertificado varchar(200) NULL
)
GO

-------------------------------------------------------------------------------- 003: configurations
CREATE TABLE AMS_Configuracoes_Modulo (
    Modulo varchar(100) NOT NULL,
    Chave varchar(100) NOT NULL,
    Valor varchar(max) NULL,
    IsReadOnly bit NULL,
    ControlTS rowversion,
    CONSTRAINT PK_AMS_Configuracoes_Modulo PRIMARY KEY (Modulo, Chave)
)
GO
CREATE TABLE AMS_Configuracoes_Modulo_Modulos (
    Modulo varchar(100) NOT NULL,
    Chave varchar(100) NOT NULL,
    ModuloID int NOT NULL,
    CONSTRAINT PK_AMS_Configuracoes_Modulo_Modulos PRIMARY KEY (Modulo, Chave, ModuloID)
)
GO
CREATE TABLE AMS_Configuracoes_Modulo_Users (
    Modulo varchar(100) NOT NULL,
    Chave varchar(100) NOT NULL,
    UserId int NOT NULL,
    Valor varchar(max) NULL,
    CONSTRAINT PK_AMS_Configuracoes_Modulo_Users PRIMARY KEY (Modulo, Chave, UserId)
)
GO
CREATE TABLE AMS_RemoteHelp (FileName varchar(500) NOT NULL, Language varchar(20) NOT NULL, CONSTRAINT PK_AMS_RemoteHelp PRIMARY KEY (FileName, Language))
GO

-------------------------------------------------------------------------------- 003: audit log
CREATE TABLE AuditLog (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Date] datetime NULL,
    UserId int NULL,
    ModuleName varchar(200) NULL,
    ModuleEntry varchar(200) NULL,
    Operation int NULL,
    Keys varchar(max) NULL,
    PreXML varbinary(max) NULL,
    PosXML varbinary(max) NULL,
    Reason varchar(max) NULL,
    MachineName varchar(200) NULL,
    DomainName varchar(200) NULL,
    UserAccount varchar(200) NULL,
    IP varchar(100) NULL,
    Mode int NULL
)
GO
CREATE TABLE AuditLogChanges (
    AuditLogId int NOT NULL,
    TableName varchar(200) NOT NULL,
    Field varchar(200) NOT NULL,
    Pre varchar(max) NULL,
    Post varchar(max) NULL,
    CONSTRAINT PK_AuditLogChanges PRIMARY KEY (AuditLogId, TableName, Field)
)
GO
CREATE TABLE AuditLogConfiguration (
    ModuleName varchar(200) NOT NULL,
    ModuleEntry varchar(200) NOT NULL,
    Description varchar(500) NULL,
    TableName varchar(200) NULL,
    Query nvarchar(max) NULL,
    ReasonInput int NULL,
    Active bit NULL,
    LogAccesses bit NULL,
    SearchPrefix varchar(100) NULL,
    DetailedChanges bit NULL,
    CONSTRAINT PK_AuditLogConfiguration PRIMARY KEY (ModuleName, ModuleEntry)
)
GO

-------------------------------------------------------------------------------- 003/004: layouts
CREATE TABLE DL_Layouts (
    Id int NOT NULL PRIMARY KEY,
    Description varchar(200) NULL,
    UserId int NULL,
    ModuleName varchar(200) NULL,
    Property varchar(200) NULL,
    Value nvarchar(max) NULL,
    BinaryValue varbinary(max) NULL,
    ValorBinarioOpcoesImpressao varbinary(max) NULL,
    VisibleForAll bit NULL,
    IsDefault bit NULL,
    GravadoPorSupervisor bit NULL
)
GO
CREATE TABLE DL_LayoutUsers (
    LayoutId int NOT NULL,
    UserId int NOT NULL,
    IsDefault bit NULL,
    CONSTRAINT PK_DL_LayoutUsers PRIMARY KEY (LayoutId, UserId)
)
GO
CREATE TABLE b_MultiSelectDropDownStates (
    EntradaId varchar(100) NOT NULL,
    Utilizador int NOT NULL,
    NomeControlo varchar(200) NOT NULL,
    XML varchar(max) NULL,
    XMLGrid varbinary(max) NULL,
    CONSTRAINT PK_b_MultiSelectDropDownStates PRIMARY KEY (EntradaId, Utilizador, NomeControlo)
)
GO

-------------------------------------------------------------------------------- 003: notification digest
CREATE TABLE Notif (
    NotifId int NOT NULL PRIMARY KEY,
    ColabId int NULL,
    NotifEmail bit NULL,
    ProcessadoEmail bit NULL,
    DataProc datetime NULL,
    RegistoID varchar(200) NULL,
    ModuloID int NULL,
    Assunto varchar(250) NULL,
    Msg nvarchar(max) NULL,
    Attach int NULL
)
GO
CREATE TABLE NotifAttach (
    Attach int NOT NULL PRIMARY KEY,
    DescrDoc varchar(500) NULL,
    Doc varbinary(max) NULL
)
GO
CREATE FUNCTION dbo.GetDataProxAlertasNotif (@Data datetime, @Periodo int)
RETURNS datetime
AS
BEGIN
    -- the next digest counts from today when the stored date is missing or already past
    IF @Data IS NULL OR @Data < CONVERT(date, GETDATE())
        RETURN CONVERT(date, GETDATE())
    RETURN @Data
END
GO

-------------------------------------------------------------------------------- 003: scheduler
CREATE TABLE Schedule (
    Id int NOT NULL PRIMARY KEY,
    Subject nvarchar(500) NULL,
    Location nvarchar(500) NULL,
    LabelId int NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    AllDayEvent bit NULL,
    ShowAs int NULL,
    Description nvarchar(max) NULL,
    AlertaValor int NULL,
    AlertaTipo int NULL,
    Activo bit NULL,
    Sincronizado bit NULL,
    EventoId varchar(200) NULL,
    UltimaNotificacaoAlertaId int NULL,
    DataCriacao datetime NULL,
    UtCriacao int NULL,
    DataAlt datetime NULL,
    UtAlt int NULL
)
GO
CREATE TABLE ScheduleResources (
    ScheduleId int NOT NULL,
    Ln int NOT NULL,
    ResourceId int NULL,
    Activo bit NULL,
    DataCriacao datetime NULL, UtCriacao int NULL, DataAlt datetime NULL, UtAlt int NULL,
    CONSTRAINT PK_ScheduleResources PRIMARY KEY (ScheduleId, Ln)
)
GO
CREATE TABLE ScheduleExternalResources (
    ScheduleId int NOT NULL,
    Ln int NOT NULL,
    Email varchar(200) NULL,
    Activo bit NULL,
    DataCriacao datetime NULL, UtCriacao int NULL, DataAlt datetime NULL, UtAlt int NULL,
    CONSTRAINT PK_ScheduleExternalResources PRIMARY KEY (ScheduleId, Ln)
)
GO
CREATE TABLE ScheduleExt (
    Area varchar(100) NOT NULL,
    Id varchar(100) NOT NULL,
    Subject nvarchar(500) NULL, Location nvarchar(500) NULL, LabelId int NULL, AllDayEvent bit NULL,
    StartDate datetime NULL, EndDate datetime NULL, Description nvarchar(max) NULL,
    ModuleId int NULL, ModuleEntry varchar(200) NULL, RecordId varchar(200) NULL,
    CONSTRAINT PK_ScheduleExt PRIMARY KEY (Area, Id)
)
GO
CREATE TABLE ScheduleResourcesExt (
    Area varchar(100) NOT NULL,
    ScheduleId varchar(100) NOT NULL,
    ResourceId int NOT NULL,
    CONSTRAINT PK_ScheduleResourcesExt PRIMARY KEY (Area, ScheduleId, ResourceId)
)
GO
CREATE TABLE ScheduleLabels (Id int NOT NULL PRIMARY KEY, Label varchar(200) NULL, Color varchar(50) NULL)
GO
CREATE TABLE AMS_Integra (
    Id int NOT NULL PRIMARY KEY,
    ConnectionString varchar(2000) NULL,
    IntegraAgenda bit NULL,
    IntegraEntidades bit NULL,
    IntegraColaboradores bit NULL,
    IntegraUtentesDonor bit NULL
)
GO
CREATE FUNCTION dbo.getSectoresByColab (@EmployeeId int)
RETURNS TABLE
AS
RETURN (SELECT SectorId AS Identifier FROM ColabSec WHERE ColabID = @EmployeeId)
GO

-------------------------------------------------------------------------------- 003: extensibility
CREATE TABLE AMS_Atributos (
    CodAtributo int NOT NULL PRIMARY KEY,
    Descricao varchar(100) NULL,
    DescricaoExterna varchar(100) NULL,
    TipoAtributo varchar(1) NULL,
    [SQL] nvarchar(max) NULL,
    ControlTs rowversion,
    IDConnstr int NULL,
    FormatoResultado varchar(250) NULL,
    Obrigatorio varchar(1) NULL,
    IDFormulaCalculo int NULL,
    TemplateFicheiro nvarchar(max) NULL,
    SQLValueMember nvarchar(200) NULL,
    SQLDisplayMember nvarchar(200) NULL,
    SQLLimitaLista varchar(1) NULL,
    SQLValida nvarchar(max) NULL,
    ValorDefeito nvarchar(max) NULL,
    IsReadOnly bit NULL,
    SurveyID int NULL,
    DocID int NULL,
    GrupoAtributosId int NULL,
    NumeroMaximoLinhasTabela int NULL,
    ListagemId int NULL,
    UtCriacao int NULL, DataCriacao datetime NULL, UtAlt int NULL, DataAlt datetime NULL
)
GO
CREATE TABLE AMS_AtributosModulo (
    CodAtributo int NOT NULL,
    CodModulo varchar(100) NOT NULL,
    Fixo bit NULL,
    Ordem int NULL,
    Ln int NULL,
    ControlTS rowversion,
    CONSTRAINT PK_AMS_AtributosModulo PRIMARY KEY (CodAtributo, CodModulo)
)
GO
CREATE TABLE AMS_GruposAtributos (IDGrupo int NOT NULL PRIMARY KEY, Descricao varchar(100) NULL, TipoGrupo varchar(100) NULL, ControlTS rowversion)
GO
CREATE TABLE AMS_AtributosGrupo (
    IDGrupo int NOT NULL, Ln int NOT NULL, Descricao varchar(100) NULL, CodAtributo int NULL,
    Sequencia int NULL, ValorDefault nvarchar(max) NULL, ValorDefaultRtf nvarchar(max) NULL, ControlTS rowversion,
    CONSTRAINT PK_AMS_AtributosGrupo PRIMARY KEY (IDGrupo, Ln)
)
GO
CREATE TABLE AMS_AtribTiposModulos (Modulo varchar(100) NOT NULL PRIMARY KEY, Ativo bit NULL, [Description] varchar(200) NULL, CodErro int NULL)
GO
CREATE TABLE AMS_Formulas (CodFormula int NOT NULL PRIMARY KEY, FormulaResCalc nvarchar(max) NULL)
GO
CREATE TABLE AMS_CamposAdicionaisMetAnalises (
    CodMetodo int NOT NULL, CodAtributo int NOT NULL, Obrigatorio bit NULL, ValorDefault nvarchar(max) NULL, Sequencia int NULL, [Order] int NULL,
    CONSTRAINT PK_AMS_CamposAdicionaisMetAnalises PRIMARY KEY (CodMetodo, CodAtributo)
)
GO
CREATE TABLE DL_Extensibility_Fields (
    [Key] varchar(200) NOT NULL,
    Module varchar(100) NOT NULL,
    AttributeId int NOT NULL,
    Value nvarchar(max) NULL,
    ValueRtf nvarchar(max) NULL,
    ValueData datetime NULL,
    Mandatory bit NULL,
    Sequencia int NULL,
    CONSTRAINT PK_DL_Extensibility_Fields PRIMARY KEY ([Key], Module, AttributeId)
)
GO
CREATE TABLE DL_Extensibility_FieldsHistory (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Date] datetime NULL,
    UserId int NULL,
    [Key] varchar(200) NULL,
    Value nvarchar(max) NULL,
    ValueRTF nvarchar(max) NULL,
    Module varchar(100) NULL,
    AttributeId int NULL,
    CodAttribute int NULL,
    NumLine int NULL,
    UtCriacao int NULL, DataCriacao datetime NULL, UtAlt int NULL, DataAlt datetime NULL,
    ControlTS rowversion
)
GO
CREATE TABLE WConnection (Id int NOT NULL PRIMARY KEY, Description varchar(200) NULL)
GO
CREATE TABLE WConnectionStrings (
    ConnectionId int NOT NULL PRIMARY KEY,
    Description varchar(200) NULL,
    ConnectionString varchar(2000) NULL,
    [Current] bit NULL,
    Active bit NULL
)
GO
-- attribute tables that AtributoUtilizado (003/Extensibility.AttributesAndGroups.vb) searches for a CodAtributo
CREATE TABLE AMS_CamposAdicionaisTiposCliente (CodAtributo int NULL)
GO
CREATE TABLE ProjTiposProj_CamposAdicionais (CodAtributo int NULL)
GO
CREATE TABLE AMS_TpPlanoCamposAdicionais (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisProcEnsaio (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisColheitas (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisEquipamento_Atrib (CodAtributo int NULL)
GO
CREATE TABLE ConstTipoAcaoCamposAdicionais (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisPlano (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisBoletim (CodAtributo int NULL)
GO
CREATE TABLE ConstTipoConstCamposAdicionais (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisAmostra (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisPlanoDet (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisConfParametros (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_ListaTrabalho (CodAtributo int NULL)
GO
CREATE TABLE AMS_ECLI_CamposAdicionaisEstudos (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_RelEnsaio (CodAtributo int NULL)
GO
CREATE TABLE AMS_ECLI_CamposAdicionais_TpEstudos (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_RelColheita (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisTpAmostra (CodAtributo int NULL)
GO
CREATE TABLE FormacaoTiposCamposAdicionais (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisListaTrab (CodAtributo int NULL)
GO
CREATE TABLE VersAMS_CamposAdicionais_Ent (CodAtributo int NULL)
GO
CREATE TABLE VersAMS_CamposAdicionais_Equip (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_ActPer (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Art (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_ArtDim (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Audit (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_BMExpOrdens (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Ent (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Equip (CodAtributo int NULL)
GO
CREATE TABLE AMS_ProdCamposAdicionais (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_EquipManReg (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Proj (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_ProjAtividadeTarefa (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Veiculos (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisTpColheitaTpAmostra (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionais_Cliente (CodAtributo int NULL)
GO
CREATE TABLE AMS_CamposAdicionaisListas (CodAtributo int NULL)
GO

-------------------------------------------------------------------------------- 001/004: dictionary and translations
CREATE TABLE Dictionaries (
    ID int NOT NULL PRIMARY KEY,
    UnitID varchar(50) NULL,
    UserID int NULL,
    [Key] nvarchar(2000) NULL,
    Value nvarchar(max) NULL,
    CodeLang varchar(10) NULL,
    EntID int NULL,
    ModuloID int NULL,
    ListagemID int NULL,
    ListagemPath varchar(1000) NULL,
    DataAlteracao datetime NULL,
    Sampling bit NULL,
    Origem varchar(500) NULL,
    Excluido bit NULL
)
GO
CREATE TABLE AMS_Descricao_Lingua (
    CodRegisto varchar(100) NOT NULL,
    Atributo varchar(100) NOT NULL,
    Modulo varchar(100) NOT NULL,
    CodLingua varchar(10) NOT NULL,
    Descricao nvarchar(max) NULL,
    DescricaoTxt nvarchar(max) NULL,
    UtCriacao int NULL, DataCriacao datetime NULL, UtAlt int NULL, DataAlt datetime NULL,
    CONSTRAINT PK_AMS_Descricao_Lingua PRIMARY KEY (CodRegisto, Atributo, Modulo, CodLingua)
)
GO
CREATE TABLE AMS_DicionarioPalavras (Palavra nvarchar(200) NOT NULL PRIMARY KEY)
GO

-------------------------------------------------------------------------------- Part 003: Extensibility
-- images of the multimedia galleries (Controladores.ControladorMultimedia), by module id and key
CREATE TABLE AMS_Multimedia (
    ID int NOT NULL PRIMARY KEY,
    ModuloID int NOT NULL,
    [Key] varchar(200) NOT NULL,
    Nome nvarchar(500) NULL,
    Notes_HTML nvarchar(max) NULL,
    Notes_RTF nvarchar(max) NULL,
    Notes_TXT nvarchar(max) NULL,
    Photo varbinary(max) NULL,
    Thumbnail varbinary(max) NULL
)
GO

-------------------------------------------------------------------------------- Part 003: audit log, configurations, layouts, scheduler, digest, integration
-- Their tables, dbo.GetDataProxAlertasNotif and dbo.getSectoresByColab are in the 003 sections above; Colab.DefaultEmail is the bit the digest filters on.
