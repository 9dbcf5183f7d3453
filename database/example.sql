-- Data of the example host (example/, README "Start the example"): the plainest rows that the sign-in and the dialogs of
-- part 004 read. Run after database/schema.sql (the SQL Server stand-in loads it with SQLSTUB_DATA=database/example.sql).
-- The example user is "exemplo" with the password "Exemplo#2026" (also "exemplo.2fa", who signs in with a second factor).

-------------------------------------------------------------------------------- company, application, languages
-- Configurations.GetApplication: the company of the lowest EmpresaID and Global/AppKey (4 = GalveTor) make the database answer.
INSERT INTO Empresa (EmpresaID, Nome, NomeComercial, Versao) VALUES (1, 'Empresa Exemplo, Lda.', 'Empresa Exemplo', '2026.2.100')
-- the logo of the sign-in screen (frmLogin, LoginRegras.CarregaImagemLogin): a 64x32 PNG
INSERT INTO Company (ID, IDLingua, TimeZone, LogoCaixaLogin) VALUES (1, 1, 'GMT Standard Time', CONVERT(varbinary(max), '89504E470D0A1A0A0000000D49484452000000400000002008020000002DFFE9D3000000374944415478DAEDCF410900000804B04B6230D319D50C3E85C10A2CD5F35A0404040404040404040404040404040404040404040404AE163772C079ECA5A82E0000000049454E44AE426082', 2))
INSERT INTO Ent (EntID, NomeComercial) VALUES (1, 'Empresa Exemplo')
INSERT INTO WLanguages (ID, Code, Descr, Principal) VALUES (1, 'pt-PT', 'Português', 1), (2, 'es-ES', 'Español', 0), (3, 'en-US', 'English', 0), (4, 'pt-BR', 'Português (Brasil)', 0)
INSERT INTO AMS_Linguas (CodLingua, Descricao, Iniciais) VALUES ('pt-PT', 'Português', 'PT'), ('es-ES', 'Español', 'ES'), ('en-US', 'English', 'EN'), ('pt-BR', 'Português (Brasil)', 'BR')
INSERT INTO ModConfig (ModuloID, NomeModulo, Descr) VALUES (1, 'Colab', 'Colaboradores')
INSERT INTO EntradasMenu (EntradaID, ModuloID) VALUES (1, 1)
INSERT INTO Listagem (ID, Descr) VALUES (1, 'Lista de colaboradores')
INSERT INTO ScheduleLabels (Id, Label, Color) VALUES (1, 'Reunião', '#4F81BD')

-------------------------------------------------------------------------------- collaborators, sectors, responsibilities
INSERT INTO Colab (ID, Nome, NomeAbrev, Email, Activo, externo, IDLingua) VALUES
    (1, 'Ana Exemplo', 'Ana', 'ana@exemplo.local', 1, 0, 1),
    (2, 'Bruno Exemplo', 'Bruno', 'bruno@exemplo.local', 1, 0, 1),
    (3, 'Carla Externa', 'Carla', 'carla@exemplo.local', 1, 1, 3)
INSERT INTO Sector (Id, Descr) VALUES (1, 'Laboratório'), (2, 'Qualidade')
INSERT INTO ColabSec (ColabID, SectorId) VALUES (1, 1), (2, 2), (3, 1)
INSERT INTO Resp (Id, Descr, activo) VALUES (1, 'Responsável da Qualidade', 1)
INSERT INTO RespColab (RespID, ColabID) VALUES (1, 2)

-------------------------------------------------------------------------------- users
-- The password is stored as 003's UtilidadesPassword.HashPassword gives it (Argon2id); IntegrityCheck is the MD5 that
-- Profile.CheckLogin compares. AuthenticationMode 1: the sign-in type is Global/AUTHTYPE.
INSERT INTO Utilizadores (ID, [Login], [Password], Nome, Activo, EntID, ColabID, AuthenticationMode, Email, Autenticacao2Fatores, UpdPass, FailedLogins, Admin) VALUES
    (1, 'exemplo', '$argon2id$v=19$m=19456,t=2,p=1$GBzBeBcz5vRQrkXE+PBrpw$eBnO/QQR8E8zsSVHewUPQof+lyJrq+iyVK9mmc8AHQM', 'Ana Exemplo', 1, 1, 1, 1, 'ana@exemplo.local', 0, 1, 0, 1),
    (2, 'exemplo.2fa', '$argon2id$v=19$m=19456,t=2,p=1$GBzBeBcz5vRQrkXE+PBrpw$eBnO/QQR8E8zsSVHewUPQof+lyJrq+iyVK9mmc8AHQM', 'Bruno Exemplo', 1, 1, 2, 1, 'bruno@exemplo.local', 1, 1, 0, 0)
UPDATE Utilizadores SET IntegrityCheck = CONVERT(VARCHAR(128), HASHBYTES('MD5', (CAST(ID AS VARCHAR) + [Login] + ISNULL([Password], '') + CAST(ISNULL(EntID, 0) AS VARCHAR) + CAST(ISNULL(ColabID, 0) AS VARCHAR))), 2)

-------------------------------------------------------------------------------- configuration
INSERT INTO AMS_Configuracoes_Modulo (Modulo, Chave, Valor) VALUES
    ('Global', 'AppKey', '4'),
    ('Global', 'AUTHTYPE', '0'),
    -- screen layouts of the dialogs (APopUpForm, LayoutFormularioServico)
    ('Global', 'SistemaLayoutsEcra', '1'),
    -- failed sign-ins: at 3 the DPO (responsibility 1) is told by e-mail (template ProfileNotification)
    ('Auth', 'MaxFailedLogin', '3'),
    ('GDPR', 'DPO', '1'),
    -- external sign-in (users with AuthenticationMode 5 or 6), answered by stubs/SignIn
    ('AutenticacaoOkta', 'Authority', 'https://exemplo.okta.local/oauth2/default'),
    ('AutenticacaoOkta', 'ClientId', 'exemplo'),
    ('AutenticacaoOkta', 'Scope', 'openid profile email'),
    ('AutenticacaoOkta', 'RedirectUri', 'http://localhost/exemplo'),
    ('AutenticacaoOkta', 'ClientSecret', 'exemplo'),
    ('AutenticacaoAzureAD', 'ClientId', 'exemplo'),
    ('AutenticacaoAzureAD', 'TenantId', 'exemplo.local'),
    -- AI helpers through Ollama's chat calls, answered by stubs/LlmService on 127.0.0.1 (2 would leave them off)
    ('Global', 'ServicoLLM', '3'),
    ('Global', 'ServicoLLM_Url', 'http://127.0.0.1:14390/'),
    ('Global', 'ServicoLLM_Modelo', 'exemplo'),
    ('Global', 'ServicoLLM_AutoresReescrita', 'Camões;Pessoa'),
    -- dictation and read-aloud (stubs/Speech: SPEECH_STANDIN_INPUT / SPEECH_STANDIN_OUTPUT); 2: Ctrl+Alt+Y starts dictation
    ('Azure', 'RegiaoVozParaTexto', 'exemplo'),
    ('Azure', 'ChaveVozParaTexto', 'exemplo'),
    ('Azure', 'TipoTranscricao', '2')

-------------------------------------------------------------------------------- audit log (003): the collaborators' audit configuration, a change of Ana's record and an access (no record)
-- PreXML/PosXML are the snapshots as 003 keeps them (GZip of the record's XML: Ana's e-mail before and after; empty text for the access)
INSERT INTO AuditLogConfiguration (ModuleName, ModuleEntry, Description, TableName, Query, ReasonInput, Active, LogAccesses, SearchPrefix, DetailedChanges) VALUES
    ('Colab', 'Colab', 'Colaboradores', 'Colab', 'select ''<Colab><Registo><NodeKey>'' + cast(@ID as varchar(10)) + ''</NodeKey><Nome>'' + @Nome + ''</Nome><Email>'' + @Email + ''</Email></Registo></Colab>''', 1, 1, 1, '', 1)
INSERT INTO AuditLog ([Date], UserId, ModuleName, ModuleEntry, Operation, Keys, PreXML, PosXML, Reason, MachineName, DomainName, UserAccount, IP, Mode) VALUES
    (DATEADD(DAY, -1, GETDATE()), 1, 'Colab', 'Colab', 2, '[ID:1]', CONVERT(varbinary(max), '1F8B0800000000000203B3B1AFC8CD51284B2D2ACECCCFB35532D433505248CD4BCE4FC9CC4BB7550A0D71D3B550B2B7B371CECF494CB2B3094A4DCF2C2EC9B7B3F1CB4F49F54EADB433B4D187318162B9A9768E79890AAE15A9B90539F92029A0888D6B6E62668E5D625EA2432A4442AFA0C4461F226AA30F37521F6207007FBBA7AC91000000', 2), CONVERT(varbinary(max), '1F8B08000000000002033D8D410AC2400C45AF32CCDE8EDDB9485345EA467021F600B10D6520938815696FDFCA60779FF7E07DA8A724EECBEF319A56BE2CF6DEB176D6471D2ADF3E2EBB83AF11CE26F444B8F310C78F21DCACE72BCF5842F8CF9525C693926B264E2FB19F5A093489A220291D398B42AC2381900584AD1AF2CD02690217F094000000', 2), 'Correção do e-mail', 'exemplo', 'exemplo', 'exemplo', '127.0.0.1', 1),
    (GETDATE(), 1, 'Colab', 'Colab', 4, '', CONVERT(varbinary(max), '1F8B080000000000020303000000000000000000', 2), CONVERT(varbinary(max), '1F8B080000000000020303000000000000000000', 2), '', 'exemplo', 'exemplo', 'exemplo', '127.0.0.1', 1)

-------------------------------------------------------------------------------- e-mail: the account and the templates of the sign-in messages
INSERT INTO WNotifAccount (ID, Descr, SMTPFrom, SMTPHost, SMTPPort, SMTPUserName, SMTPPassword, IsDefault) VALUES (1, 'Geral', 'exemplo@localhost', 'localhost', 25, 'exemplo', '', 1)
INSERT INTO WNotifTemplates (Id, [Description], Template, Active, [Default], Subject, [Type], Tipo) VALUES
    (1, 'TwoFactorAuthentication', 'Código de validação: §Codigo§.', 1, 1, 'Código de validação', 'TwoFactorAuthentication', 1),
    (2, 'ProfileNotification', 'Tentativas de entrada falhadas: §Username§.', 1, 1, 'Tentativas de entrada falhadas', 'ProfileNotification', 1)

-------------------------------------------------------------------------------- dictionary (001): translations of terms the sign-in and the dialogs use
INSERT INTO Dictionaries (ID, [Key], Value, CodeLang, DataAlteracao, Sampling) VALUES
    (1, 'Utilizador', 'User', 'en-US', '2026-01-01', 0),
    (2, 'Palavra-Passe', 'Password', 'en-US', '2026-01-01', 0),
    (3, 'Versão', 'Version', 'en-US', '2026-01-01', 0),
    (4, 'Licenciado a', 'Licensed to', 'en-US', '2026-01-01', 0),
    (5, 'Introduza as suas credenciais', 'Enter your credentials', 'en-US', '2026-01-01', 0),
    (6, 'Mensagem de exemplo.', 'Sample message.', 'en-US', '2026-01-01', 0),
    (7, 'Utilizador', 'Usuario', 'es-ES', '2026-01-01', 0),
    (8, 'Palavra-Passe', 'Contraseña', 'es-ES', '2026-01-01', 0),
    (9, 'Mensagem de exemplo.', 'Mensaje de ejemplo.', 'es-ES', '2026-01-01', 0)

-------------------------------------------------------------------------------- scheduler: the users the Schedule control lists and an appointment of Ana's today at 10:00
INSERT INTO IM_Users (Id, Name, Employee_Id, Email, Type, Active) VALUES (1, 'Ana Exemplo', 1, 'ana@exemplo.local', 1, 1), (2, 'Bruno Exemplo', 2, 'bruno@exemplo.local', 1, 1)
INSERT INTO Schedule (Id, Subject, Location, LabelId, StartDate, EndDate, AllDayEvent, ShowAs, Description, Activo, DataCriacao, UtCriacao, DataAlt, UtAlt) VALUES
    (1, 'Reunião de exemplo', 'Sala 1', 1, DATEADD(HOUR, 10, CAST(CAST(GETDATE() AS date) AS datetime)), DATEADD(HOUR, 11, CAST(CAST(GETDATE() AS date) AS datetime)), 0, 0, '', 1, GETDATE(), 1, GETDATE(), 1)
INSERT INTO ScheduleResources (ScheduleId, Ln, ResourceId, Activo, DataCriacao, UtCriacao, DataAlt, UtAlt) VALUES (1, 1, 1, 1, GETDATE(), 1, GETDATE(), 1)
