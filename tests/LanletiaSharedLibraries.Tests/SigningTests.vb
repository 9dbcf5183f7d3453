''' <summary>PDF text and signing jobs of part 003 (through the DevExpress.Pdf stand-in), with certificates the tests make.</summary>
Public Class SigningTests

    ''' <summary>
    ''' One password serves three uses: NovoPfx encrypts the PKCS#12 with it, X509Certificate2 opens
    ''' those bytes with it, and CertDigConfig stores it encrypted by CryptDecrypt.
    ''' </summary>
    Private Const Senha As String = "Pfx#Teste1"

    ''' <summary>A self-signed RSA certificate and its key as PKCS#12 bytes (BouncyCastle).</summary>
    Private Shared Function NovoPfx(nome As String, validoDe As Date, validoAte As Date) As Byte()
        ' The same generator feeds key generation, the serial number and the PKCS#12 encryption.
        Dim aleatorio As New Org.BouncyCastle.Security.SecureRandom()
        Dim gerador As New Org.BouncyCastle.Crypto.Generators.RsaKeyPairGenerator()
        ' The loop below depends on this 2048-bit size. Each CRT prime is then about 1024 bits, so
        ' "over 1016 bits" means its top byte is not zero.
        gerador.Init(New Org.BouncyCastle.Crypto.KeyGenerationParameters(aleatorio, 2048))
        ' Mono's certificate store drops a private key one of whose numbers begins with a zero byte (its DER is refused, about 1 key in 25), so such keys are drawn again.
        Dim chaves As Org.BouncyCastle.Crypto.AsymmetricCipherKeyPair
        Dim privada As Org.BouncyCastle.Crypto.Parameters.RsaPrivateCrtKeyParameters
        ' A key passes only if every number fills its full width. The private exponent needs more
        ' than 2040 of 2048 bits, and the primes and CRT values more than 1016 of 1024. For
        ' example, a DP of 1010 bits fits in 127 bytes and sends the loop round again.
        Do
            chaves = gerador.GenerateKeyPair()
            privada = CType(chaves.Private, Org.BouncyCastle.Crypto.Parameters.RsaPrivateCrtKeyParameters)
        Loop Until privada.Exponent.BitLength > 2040 AndAlso {privada.P, privada.Q, privada.DP, privada.DQ, privada.QInv}.All(Function(n) n.BitLength > 1016)
        ' Issuer and subject are the same name, which makes the certificate self-signed. The name
        ' is also the alias of the key entry below.
        Dim dn As New Org.BouncyCastle.Asn1.X509.X509Name("CN=" & nome)
        Dim certificado As New Org.BouncyCastle.X509.X509V3CertificateGenerator()
        ' A random positive prime of 62 bits serves as the serial. Tests compare serials as
        ' lowercase hex through Serie and VerificaAssinatura.
        certificado.SetSerialNumber(Org.BouncyCastle.Math.BigInteger.ProbablePrime(62, aleatorio))
        certificado.SetIssuerDN(dn)
        certificado.SetSubjectDN(dn)
        ' Callers pass local times built from Now. They become UTC here, so the expired test's
        ' NotAfter of two days ago stays in the past whatever the time zone.
        certificado.SetNotBefore(validoDe.ToUniversalTime())
        certificado.SetNotAfter(validoAte.ToUniversalTime())
        certificado.SetPublicKey(chaves.Public)
        ' The certificate is signed with its own private key, SHA-256 with RSA.
        Dim x509 = certificado.Generate(New Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WithRSA", chaves.Private))
        Dim pkcs12 = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        ' The key entry carries a chain of just this one certificate.
        pkcs12.SetKeyEntry(nome, New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(chaves.Private), {New Org.BouncyCastle.Pkcs.X509CertificateEntry(x509)})
        Using ms As New MemoryStream()
            pkcs12.Save(ms, Senha.ToCharArray(), aleatorio)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Each call writes a new temp file named by a GUID. Callers delete it in their Finally blocks.
    ''' </summary>
    Private Shared Function FicheiroPfx(bytes As Byte()) As String
        Dim caminho = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pfx")
        File.WriteAllBytes(caminho, bytes)
        Return caminho
    End Function

    ''' <summary>A one-page PDF holding the text.</summary>
    Private Shared Function NovoPdf(texto As String) As MemoryStream
        ' The stream is returned, so it is not disposed here. The processor writes the new
        ' document into it.
        Dim ms As New MemoryStream()
        Using processador As New PdfDocumentProcessor()
            processador.CreateEmptyDocument(ms, New PdfCreationOptions())
            Dim pagina = processador.AddNewPage(PdfPaperSize.A4)
            Using g = processador.CreateGraphics()
                g.DrawString(texto, New Font("DejaVu Sans", 12), Brushes.Black, New PointF(50, 50))
                ' The graphics are added at 72 dpi both ways, so the position (50, 50) given to
                ' DrawString is in points.
                g.AddToPageForeground(pagina, 72, 72)
            End Using
        End Using
        ' The position is rewound only after the processor's Using block ends, so readers start at
        ' the first byte of the finished document.
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>
    ''' Checks the last signature of the file (or the one at indice): its byte range covers the whole file (for an earlier
    ''' one, the bytes then signed) but the signature itself, and the CMS signature over those bytes verifies with the
    ''' certificate it carries. Returns that certificate's serial number.
    ''' </summary>
    Private Shared Function VerificaAssinatura(pdf As Byte(), Optional indice As Integer = -1) As String
        ' ISO-8859-1 maps each byte to exactly one character, so string offsets equal the byte
        ' offsets that /ByteRange and the Substring below use.
        Dim texto = Encoding.GetEncoding("ISO-8859-1").GetString(pdf)
        ' All /ByteRange entries are collected in file order. Incremental saves append later
        ' signatures, so the last match is the newest and index 0 is the first.
        Dim intervalos = Text.RegularExpressions.Regex.Matches(texto, "/ByteRange\s*\[\s*(\d+)\s+(\d+)\s+(\d+)\s+(\d+)\s*\]").Cast(Of Text.RegularExpressions.Match)().ToList()
        Dim intervalo = If(indice < 0, intervalos.Last(), intervalos(indice))
        ' v holds start1, length1, start2, length2. For example, [0 1000 9194 500] signs bytes
        ' 0-999 and 9194-9693. The gap 1000-9193 is the /Contents hex string.
        Dim v = Enumerable.Range(1, 4).Select(Function(i) CInt(intervalo.Groups(i).Value)).ToArray()
        Assert.Equal(0, v(0))
        ' Only the newest signature must reach the end of the file; an earlier one covers the file
        ' as it stood when it was signed.
        If indice < 0 Then Assert.Equal(pdf.Length, v(2) + v(3))
        ' The gap must open with the '<' of the hex string, which proves the ranges exclude
        ' exactly the signature.
        Assert.Equal(AscW("<"c), CInt(pdf(v(1))))
        ' The signed content is the two ranges joined, with the signature gap left out.
        Dim conteudo = pdf.Take(v(1)).Concat(pdf.Skip(v(2)).Take(v(3))).ToArray()
        ' The signature fills the start of the zero-padded /Contents; its DER length says where it ends.
        Dim assinatura = New Org.BouncyCastle.Asn1.Asn1InputStream(Org.BouncyCastle.Utilities.Encoders.Hex.Decode(texto.Substring(v(1) + 1, v(2) - v(1) - 2))).ReadObject().GetEncoded()
        ' The CMS is detached: the signed bytes are supplied separately from the signature.
        Dim cms As New Org.BouncyCastle.Cms.CmsSignedData(New Org.BouncyCastle.Cms.CmsProcessableByteArray(conteudo), assinatura)
        ' Single fails the test unless each signature has exactly one signer.
        Dim assinante = cms.GetSignerInfos().GetSigners().Single()
        ' The signer's certificate is taken from those embedded in the CMS, matched by signer id,
        ' so no outside store is needed.
        Dim certificado = cms.GetCertificates().EnumerateMatches(assinante.SignerID).Single()
        Assert.True(assinante.Verify(certificado))
        Return certificado.SerialNumber.ToString(16)
    End Function

    ''' <summary>
    ''' .NET gives the serial as uppercase hex that may start with zeros. Passing it through
    ''' BigInteger matches BouncyCastle's form; for example, "0A1B" becomes "a1b".
    ''' </summary>
    Private Shared Function Serie(cert As X509Certificate2) As String
        Return New Org.BouncyCastle.Math.BigInteger(cert.SerialNumber, 16).ToString(16)
    End Function

    <Fact>
    Public Sub ExtractTextFromPDF_ReadsTheDocumentOrOnePage()
        Using pdf = NovoPdf("Relatório de ensaio 42")
            ' Nothing reads the whole document, and 1 reads the single page.
            Assert.Contains("Relatório de ensaio 42", PDFTools.extractTextFromPDF(pdf, Nothing))
            Assert.Contains("ensaio 42", PDFTools.extractTextFromPDF(pdf, 1))
        End Using
    End Sub

    <Fact>
    Public Sub ExtractTextFromPDF_NotAPdf_GivesEmptyText()
        ' Bytes that are not a PDF give empty text, not an exception.
        Assert.Equal("", PDFTools.extractTextFromPDF(New MemoryStream(Encoding.ASCII.GetBytes("isto não é um PDF")), Nothing))
    End Sub

    <Fact>
    Public Sub CertifyPDF_SignsWithThePfxCertificate_AndTheSignatureVerifies()
        ' Valid from yesterday to a year ahead, so CertifyPDF accepts it.
        Dim pfx = NovoPfx("Lanletia Assinatura", Now.AddDays(-1), Now.AddYears(1))
        Dim caminho = FicheiroPfx(pfx)
        Try
            Dim assinador As New DigitalSigning With {.CertificateFindLocation = DigitalSigning.CertificateLocation.PfxFile,
                .CertificateFileName = caminho, .CertificatePassword = Senha, .Reason = "Aprovação", .Location = "Lisboa"}
            Dim assinado = CType(assinador.CertifyPDF(NovoPdf("Boletim 7")), MemoryStream).ToArray()

            ' A matching serial shows that the signature was made with the certificate from the
            ' PFX file.
            Assert.Equal(Serie(New X509Certificate2(pfx, Senha)), VerificaAssinatura(assinado))
            ' The signed output carries an /Encrypt dictionary, yet the next line shows its text
            ' can still be extracted.
            Assert.Contains("/Encrypt", Encoding.ASCII.GetString(assinado))
            Assert.Contains("Boletim 7", PDFTools.extractTextFromPDF(New MemoryStream(assinado), Nothing))
        Finally
            File.Delete(caminho)
        End Try
    End Sub

    <Fact>
    Public Sub CertifyPDF_ExpiredCertificate_IsRefused()
        ' The certificate's validity ended two days ago.
        Dim caminho = FicheiroPfx(NovoPfx("Lanletia Expirado", Now.AddYears(-1), Now.AddDays(-2)))
        Try
            Dim assinador As New DigitalSigning With {.CertificateFindLocation = DigitalSigning.CertificateLocation.PfxFile,
                .CertificateFileName = caminho, .CertificatePassword = Senha}
            ' The refusal is a plain Exception, and the test expects this exact message.
            Assert.Equal("Certificate was expired.", Assert.Throws(Of Exception)(Function() assinador.CertifyPDF(NovoPdf("Boletim 8"))).Message)
        Finally
            File.Delete(caminho)
        End Try
    End Sub

    <Fact>
    Public Sub DevExpressSigning_SignsWithTheUsersStoredCertificate_WarningItExpiresSoon()
        ' This certificate expires in 10 days, close enough to raise the warning checked below.
        Dim pfx = NovoPfx("Lanletia Utilizador", Now.AddDays(-30), Now.AddDays(10))
        Dim cert As New X509Certificate2(pfx, Senha)
        Const id As Integer = 9601
        ' Row 901 holds the PFX bytes, the .NET hex serial and the password encrypted by
        ' CryptDecrypt. The user row below points to it through CertDigID.
        Executa("delete from CertDigConfig where CertID=901; insert into CertDigConfig (CertID, ContactInfo, Reason, Location, SerialID, BinarioCertificado, PasswordCertificado) values (901, 'qualidade@lanletia.test', 'Aprovado', 'Porto', @p0, @p1, @p2)",
                cert.SerialNumber, pfx, New RalraVan.CryptDecrypt().Cryptar(Senha))
        Executa("delete from Utilizadores where ID=@p0; insert into Utilizadores (ID, [Login], Nome, Activo, CertDigID) values (@p0, 't_assina', 'Assinante', 1, 901)", id)
        ' With its configuration row removed, the expiry-warning setting falls back to whatever
        ' the signer uses when no row exists; the 10 days above fall within it.
        Executa("delete from AMS_Configuracoes_Modulo where Modulo='CDig' and Chave='CertificateValidWarning'")
        ' The stores are searched too; on Mono they exist only once something opened them for writing.
        For Each local In {StoreLocation.CurrentUser, StoreLocation.LocalMachine}
            Using s As New X509Store(StoreName.My, local)
                s.Open(OpenFlags.ReadWrite)
            End Using
        Next
        ' A second user signs the same PDF: both signatures verify.
        Dim pfx2 = NovoPfx("Lanletia Revisor", Now.AddDays(-30), Now.AddYears(1))
        Dim cert2 As New X509Certificate2(pfx2, Senha)
        Executa("delete from CertDigConfig where CertID=902; insert into CertDigConfig (CertID, ContactInfo, Reason, Location, SerialID, BinarioCertificado, PasswordCertificado) values (902, 'revisao@lanletia.test', 'Revisto', 'Porto', @p0, @p1, @p2)",
                cert2.SerialNumber, pfx2, New RalraVan.CryptDecrypt().Cryptar(Senha))
        Executa("delete from Utilizadores where ID=@p0; insert into Utilizadores (ID, [Login], Nome, Activo, CertDigID) values (@p0, 't_revisor', 'Revisor', 1, 902)", id + 1)
        Dim pdf = NovoPdf("Certificado de calibração").ToArray()

        ' The assertions below read the signed bytes from pdf itself, so SignPdf hands its result
        ' back through its first argument. The list order decides who signs first.
        Dim resultado = New DevExpressSigning(Conexao).SignPdf(pdf, New List(Of Integer) From {id, id + 1})

        Assert.True(resultado.HasNoErrors, resultado.GetErrorsAsString())
        ' Only the first certificate is near expiry, and its serial appears in the warnings even
        ' though there are no errors.
        Assert.Contains(cert.SerialNumber, resultado.GetErrorsAsString(BError.enumErrorType.Warning))
        ' Index 0 is the first user's signature and the last is the second's. Each verifies over
        ' its own byte range, so the second signing left the first intact.
        Assert.Equal(Serie(cert), VerificaAssinatura(pdf, 0))
        Assert.Equal(Serie(cert2), VerificaAssinatura(pdf))
        Assert.Contains("Certificado de calibração", PDFTools.extractTextFromPDF(New MemoryStream(pdf), 1))
    End Sub

    <Fact>
    Public Sub DevExpressSigning_NoPdfAndNoSigners_AreBothReported()
        Dim pdf As Byte() = Nothing
        ' Both inputs are invalid at once: a null PDF and an empty signer list.
        Dim resultado = New DevExpressSigning(Conexao).SignPdf(pdf, New List(Of Integer))
        ' Both problems are reported, in this order; the check does not stop at the first.
        Assert.Equal({"Ficheiro Pdf inválido!", "Sem utilizadores definidos para assinar o Pdf!"}, resultado.GetErrorsAsList())
        ' A null input stays null; nothing is written back.
        Assert.Null(pdf)
    End Sub

    ''' <summary>A small PNG image, as read from a file.</summary>
    Private Shared Function Rubrica() As Image
        ' The bitmap goes through PNG so the returned image is decoded from PNG bytes, as a file
        ' would be. The final stream stays open because GDI+ needs it for the image's lifetime.
        Using bmp As New Bitmap(60, 20), png As New MemoryStream()
            Graphics.FromImage(bmp).FillRectangle(Brushes.DarkBlue, 0, 0, 60, 20)
            bmp.Save(png, Imaging.ImageFormat.Png)
            Return Image.FromStream(New MemoryStream(png.ToArray()))
        End Using
    End Function

    <Fact>
    Public Sub LanletiaCert_SignPDF_FindsTheCertificateInTheStoreBySerial()
        ' PersistKeySet and Exportable let the private key be exported below into the container
        ' where the store will look for it.
        Dim cert As New X509Certificate2(NovoPfx("Lanletia Antigo", Now.AddDays(-1), Now.AddYears(1)), Senha, X509KeyStorageFlags.PersistKeySet Or X509KeyStorageFlags.Exportable)
        Using loja As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            loja.Open(OpenFlags.ReadWrite)
            ' The certificate goes into the current user's personal store; the Finally removes it
            ' again.
            loja.Add(cert)
        End Using
        ' Mono's store keeps only the certificate, and pairs it with the key container named by the hex of the hash
        ' (with the signature's algorithm) of the certificate's to-be-signed part.
        Dim tbs = New Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(cert.RawData).GetTbsCertificate()
        ' The hash is SHA-256 because the certificate was signed SHA256WithRSA. The container name
        ' is uppercase hex without dashes.
        Dim contentor = BitConverter.ToString(Security.Cryptography.SHA256.Create().ComputeHash(tbs)).Replace("-", "")
        Dim chave As New Security.Cryptography.RSACryptoServiceProvider(New Security.Cryptography.CspParameters With {.KeyContainerName = contentor})
        chave.ImportParameters(CType(cert.PrivateKey, Security.Cryptography.RSA).ExportParameters(True))
        chave.PersistKeyInCsp = True
        Try
#Disable Warning BC40000
            Dim ret = LanletiaCert.SignPDF(New SignVars With {.PDF = NovoPdf("Folha de obra 3"), .CertID = "", .SerialID = cert.SerialNumber.ToLower()},
                                           New SigSetup With {.iReason = "Revisto", .iLocation = "Braga", .iContactInfo = "obra@lanletia.test",
                                               .iImage = Rubrica(), .posX = 40, .posY = 60, .posW = 120, .posH = 40})
#Enable Warning BC40000
            Assert.Equal(Serie(cert), VerificaAssinatura(ret.PDF.ToArray()))
            ' The signature image is embedded as an image object. Spaces are removed so the match
            ' does not depend on how the writer spaces its dictionaries.
            Assert.Contains("/Subtype/Image", Encoding.ASCII.GetString(ret.PDF.ToArray()).Replace(" ", ""))
        Finally
            Using loja As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                loja.Open(OpenFlags.ReadWrite)
                loja.Remove(cert)
            End Using
            chave.PersistKeyInCsp = False
            chave.Clear()
        End Try
    End Sub

End Class
