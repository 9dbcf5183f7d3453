' Signs a PDF held as a byte array with one DevExpress signature per user id and reports the
' outcome through an accumulated BError instead of throwing. SignPdf validates the input, wraps
' the bytes in a PdfDocumentSigner and hands it to AplicarAssinaturasAoPdf, which opens a SQL
' connection and transaction, asks ConstroiAssinaturas for the signatures and saves them into a
' new stream. ConstroiAssinaturas reads each user's certificate configuration row from the
' database. It takes the certificate either from the stored binary and encrypted password or,
' failing that, by serial number from the CurrentUser and LocalMachine personal stores. One BError
' instance is passed ByRef down the chain, and each step checks it before doing further work.
Imports Microsoft.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.Pdf

Namespace Signing

    Public Class DevExpressSigning

        ''' <summary>
        ''' Set once by the constructor and read for the configuration key lookup, the transaction
        ''' connection and each certificate row query.
        ''' </summary>
        Private Property ConnectionString As String


        ''' <summary>
        ''' Only Nothing is rejected here; an empty or malformed string is accepted and fails later
        ''' when a connection is opened.
        ''' </summary>
        Public Sub New(connectionString As String)
            If connectionString Is Nothing Then
                Throw New ArgumentNullException(NameOf(connectionString))
            End If
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' The caller's array is replaced with the signed bytes only when no error was recorded; on
        ''' any error it is left as passed. Exceptions are logged and folded into the returned
        ''' BError.
        ''' </summary>
        Public Function SignPdf(ByRef pdf As Byte(), signersIds As List(Of Integer)) As BError
            Dim myError As BError = New BError
            ' Validation errors return before any stream, database or certificate store work
            ' starts.
            myError.Merge(Validacoes(pdf, signersIds))
            If myError.HasErrors Then Return myError

            Try

                ' Load the source document into the stream.
                Dim ms As MemoryStream = New MemoryStream(pdf)

                ' Create the PdfDocumentSigner and load the document into it.
                Using signer As PdfDocumentSigner = New PdfDocumentSigner(ms)

                    ' Sign the document and save it to the output stream.
                    Dim msPdf As MemoryStream = AplicarAssinaturasAoPdf(signersIds, signer, myError)
                    If myError.HasNoErrors Then
                        ' ToArray copies the whole stream content regardless of the current
                        ' position, so no rewind is needed after SaveDocument.
                        pdf = msPdf.ToArray()
                    End If
                End Using

            Catch ex As Exception
                BError.LogInfo(ex.Message)
                myError.SetError(ex)
            End Try

            Return myError
        End Function

        ''' <summary>
        ''' Returns the output stream even on failure, possibly empty, so callers must check myError
        ''' before using it. Errors are added to the caller's BError through the ByRef parameter.
        ''' </summary>
        Private Function AplicarAssinaturasAoPdf(signersIds As List(Of Integer), signer As PdfDocumentSigner, ByRef myError As BError) As MemoryStream
            Dim myCon = New SqlConnection
            Dim myCmd = New SqlCommand
            Dim myTrans As SqlTransaction
            Dim pdfStream = New MemoryStream
            Dim SavePoint As String = "ApplySignaturesToPdf"

            Try
                ' A freshly created SqlConnection is always Closed, so this branch runs every time
                ' and binds the command to the new connection.
                If myCon.State = ConnectionState.Closed Then
                    myCon.ConnectionString = Me.ConnectionString
                    myCon.Open()
                    myCmd.Connection = myCon
                End If

                myTrans = myCon.BeginTransaction
                myCmd.Transaction = myTrans
                ' The named savepoint is the target of Rollback below, so a failure rolls back to
                ' the point right after the transaction began.
                myTrans.Save(SavePoint)

                ' An error already present in the incoming BError skips signing, leaving pdfStream
                ' empty.
                If myError.HasNoErrors Then
                    Dim signatures As PdfSignatureBuilder() = ConstroiAssinaturas(signersIds, myError)
                    ' All signatures are written in a single SaveDocument call; with an empty
                    ' array nothing is written and the stream stays empty.
                    If Not signatures.Count = 0 Then
                        signer.SaveDocument(pdfStream, signatures)
                    End If
                End If

                If myError.HasNoErrors Then myTrans.Commit()

            Catch ex As Exception
                myError.SetError(ex)
            End Try

            ' On error the transaction is rolled back to the savepoint; the connection is closed
            ' whether or not an error occurred.
            If myError.HasErrors Then
                If myTrans IsNot Nothing Then myTrans.Rollback(SavePoint)
                myCon.Close()
            End If

            myCon.Close()

            Return pdfStream
        End Function

        ''' <summary>
        ''' Both checks always run, so a missing file and a missing signer list are reported
        ''' together. A zero-length array passes this check.
        ''' </summary>
        Private Function Validacoes(ByRef pdf As Byte(), signersIds As List(Of Integer)) As BError
            Dim myError = New BError()
            If pdf Is Nothing Then
                myError.SetError("Ficheiro Pdf inválido!", BError.enumErrorType.Validate)
            End If

            If signersIds Is Nothing OrElse signersIds.Count <= 0 Then
                myError.SetError("Sem utilizadores definidos para assinar o Pdf!", BError.enumErrorType.Validate)
            End If

            Return myError
        End Function

        ''' <summary>
        ''' Builds one signature per signer id in list order. Problems are recorded in myError, and
        ''' whatever signatures were built before an exception are still returned.
        ''' </summary>
        Private Function ConstroiAssinaturas(signersIds As List(Of Integer), ByRef myError As BError) As PdfSignatureBuilder()
            Dim signatureBuilders As List(Of PdfSignatureBuilder) = New List(Of PdfSignatureBuilder)

            Dim CertificateValidWarning As Integer = BUtils.ACInt(Configurations.GetValorChave(_ConnectionString, "CDig", "CertificateValidWarning"))
            ' A missing or non-positive configured value falls back to a 15-day expiry warning
            ' window.
            If CertificateValidWarning <= 0 Then CertificateValidWarning = 15

            Dim store As X509Store = Nothing
            Dim storeM As X509Store = Nothing
            Dim x509Collection As X509Certificate2Collection = Nothing
            Dim x509CollectionM As X509Certificate2Collection = Nothing
            Dim x509 As X509Certificate2 = Nothing
            Try
                store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
                storeM = New X509Store(StoreName.My, StoreLocation.LocalMachine)

                ' OpenExistingOnly makes Open throw if a store does not exist; the catch below
                ' then records the error and no signatures are built.
                store.Open(OpenFlags.OpenExistingOnly)
                storeM.Open(OpenFlags.OpenExistingOnly)


                x509Collection = store.Certificates
                ' The current-user certificates are added first and the machine certificates after
                ' them, which decides which copy GetCertificado finds first when a serial appears
                ' in both.
                If store IsNot Nothing AndAlso storeM IsNot Nothing Then x509Collection.AddRange(storeM.Certificates)


                For Each signerId As Integer In signersIds
                    Dim drCertificate As DataRow = GetConfiguracaoCertificado(signerId, myError)
                    If drCertificate IsNot Nothing Then
                        Dim builder As CertificateConfigurationBuilder = New CertificateConfigurationBuilder() _
                            .WithSerialId(drCertificate("SerialID")) _
                            .WithName(drCertificate("Nome")) _
                            .WithContactInformation(drCertificate("ContactInfo")) _
                            .WithReason(drCertificate("Reason")) _
                            .WithLocation(drCertificate("Location"))

                        ' The signature image and its placement are set only when ImagePath is
                        ' non-empty. The position columns are passed in the order posX, posY,
                        ' posH, posW, followed by 1 and no rotation.
                        If Not String.IsNullOrEmpty(BUtils.ACStr(drCertificate("ImagePath"))) Then
                            builder.WithSignatureImagePath(drCertificate("ImagePath"))
                            builder.WithSignatureImageLocation(New CertificateConfigurationBuilder.SignatureImageLocation(drCertificate("posX"),
                                                                                                                           drCertificate("posY"),
                                                                                                                           drCertificate("posH"),
                                                                                                                           drCertificate("posW"),
                                                                                                                           1,
                                                                                                                           PdfAcroFormFieldRotation.Rotate0))
                        End If

                        Dim Binaries As Byte() = BUtils.ACByteNullable(drCertificate("BinarioCertificado"))
                        Dim passwordCertificate As String = BUtils.ACStr(drCertificate("PasswordCertificado"))
                        ' The stored-binary path needs both a non-empty binary and a non-empty
                        ' password; otherwise the certificate is looked up by serial number in the
                        ' stores.
                        If (Binaries IsNot Nothing AndAlso Binaries.Length > 0) AndAlso Not String.IsNullOrEmpty(passwordCertificate) Then
                            BError.LogInfo("Binário do certificado encontrado!")

                            Dim PasswordDecryptada As String = (New CryptDecrypt()).Descryptar(passwordCertificate)

                            x509 = ObterCertificadoPorBD(Binaries, PasswordDecryptada, builder)
                            If x509 Is Nothing Then
                                BError.LogSystemError("Não foi possível certificar através do binário!")
                            End If
                        Else
                            ' With validOnly set to False, FindByTimeValid filters only on the
                            ' current time falling inside the validity period and does not check
                            ' the chain.
                            x509CollectionM = x509Collection.Find(X509FindType.FindByTimeValid, Date.Now, False)
                            x509 = GetCertificado(builder.SerialId, x509CollectionM)
                        End If

                        If x509 IsNot Nothing Then

                            Dim DateExpire As Date = Today.Date
                            Dim ExpirationDate As String = Convert.ToDateTime(x509.GetExpirationDateString).ToString("yyyyMMdd")

                            ' Both dates are yyyyMMdd strings, which sort in date order, so the
                            ' comparison works as a date comparison. For example, with a 15-day
                            ' window, a certificate expiring in 10 days fails this test and gets
                            ' the warning.
                            If DateExpire.AddDays(CertificateValidWarning).ToString("yyyyMMdd") > ExpirationDate Then
                                myError.SetArgs(myError.SetError("O Certificado com o Número de Série '{0}' irá expirar em breve!", BError.enumErrorType.Warning), builder.SerialId, BError.enumArgType.Value)
                            End If


                            ' Because myError is shared across iterations, an error recorded for
                            ' an earlier signer also stops every later signer's signature from
                            ' being added.
                            If myError.HasNoErrors Then signatureBuilders.Add(builder.BuildPdfSignature(x509))

                        Else
                            ' A certificate not found among time-valid ones is searched among
                            ' expired and then not-yet-valid certificates only to choose a more
                            ' specific message; the default message covers the not-found case.
                            Dim ErrorX509 As String = "Certificado com Número de Série '{0}' não encontrado!"

                            x509CollectionM = x509Collection.Find(X509FindType.FindByTimeExpired, Date.Now, False)
                            x509 = GetCertificado(builder.SerialId, x509CollectionM)
                            If x509 IsNot Nothing Then
                                ErrorX509 = "O Certificado com Número de Série '{0}' expirou!"
                            Else
                                x509CollectionM = x509Collection.Find(X509FindType.FindByTimeNotYetValid, Date.Now, False)
                                x509 = GetCertificado(builder.SerialId, x509CollectionM)
                                If x509 IsNot Nothing Then ErrorX509 = "O Certificado com Número de Série '{0}' ainda não é válido!"
                            End If

                            If Not String.IsNullOrEmpty(ErrorX509) Then
                                myError.SetArgs(myError.SetError(ErrorX509, BError.enumErrorType.Validate), builder.SerialId, BError.enumArgType.Value)
                            End If
                        End If
                    End If

                Next

            Catch ex As Exception
                ' Any exception stops the loop for the remaining signers; the error is logged and
                ' recorded.
                BError.LogSystemError("Erro ao certificar documento")
                BError.LogSystemError(ex)
                myError.SetError(ex)
            Finally
                ' The stores are closed in Finally so they are released even when building fails
                ' midway.
                If store IsNot Nothing Then
                    store.Close()
                End If
                If storeM IsNot Nothing Then
                    storeM.Close()
                End If
            End Try

            Return signatureBuilders.ToArray()
        End Function

        ''' <summary>
        ''' The first attempt loads the key into the machine key set and calls BuildPdfSignature to
        ''' test that the key can be used; that result is discarded. On any failure, the certificate
        ''' is loaded again with UserKeySet in place of MachineKeySet. An exception from the second attempt propagates
        ''' to the caller.
        ''' </summary>
        Private Function ObterCertificadoPorBD(binarioCertificado As Byte(), passwordCertificadoDesencriptada As String, configuracaoCertificado As CertificateConfigurationBuilder) As X509Certificate2
            Dim x509 As X509Certificate2 = Nothing

            Try
                BError.LogInfo("A tentar sem UserKeySet")
                x509 = New X509Certificate2(binarioCertificado, passwordCertificadoDesencriptada, X509KeyStorageFlags.MachineKeySet Or X509KeyStorageFlags.Exportable)
                configuracaoCertificado.BuildPdfSignature(x509)
            Catch ex As Exception
                BError.LogInfo("Falhou sem UserKeySet, a tentar com")
                x509 = New X509Certificate2(binarioCertificado, passwordCertificadoDesencriptada, X509KeyStorageFlags.UserKeySet Or X509KeyStorageFlags.Exportable)

                BError.LogInfo("Construiu certificado com UserKeySet")
            End Try

            Return x509
        End Function

        ''' <summary>
        ''' Serial numbers are compared case-insensitively and the first match in collection order
        ''' wins. An empty collection or no match returns Nothing.
        ''' </summary>
        Private Shared Function GetCertificado(certificateId As String, x509Collection As X509Certificate2Collection) As X509Certificate2
            For Each X509In As X509Certificate2 In x509Collection
                If String.Equals(X509In.SerialNumber, certificateId, StringComparison.OrdinalIgnoreCase) Then
                    Return X509In
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Joins the user to their configuration through CertDigID and uses only the first row.
        ''' When there is no row, Item(0) throws, the exception is recorded in myError and Nothing
        ''' is returned, so that signer is skipped.
        ''' </summary>
        Private Function GetConfiguracaoCertificado(userId As Integer, ByRef myError As BError) As DataRow
            Try

                Dim ds As DataSet = New DataSet
                Dim Parameters() As Object = Nothing

                ' The parameter array is reset before @UtilizadorId is added as an Int.
                DBHelper.LimpaParametros(Parameters)
                DBHelper.AdicionaParametros(Parameters, "@UtilizadorId", SqlDbType.Int, userId)

                DBHelper.FillDataSet(ConnectionString, "
                    SELECT cdc.CertID,
                           cdc.ContactInfo,
                           cdc.Reason,
                           cdc.Location,
                           cdc.ImagePath,
                           cdc.posX,
                           cdc.posY,
                           cdc.posH,
                           cdc.posW,
                           cdc.SerialID,
                           u.ColabID,
                           cdc.BinarioCertificado,
                           cdc.PasswordCertificado,
                           u.Nome
                    FROM CertDigConfig cdc, Utilizadores u
                    WHERE u.CertDigID = cdc.CertID
                      AND u.ID = @UtilizadorId
                    ", Parameters, ds, "CertDigConfig")

                Return ds.Tables("CertDigConfig").Rows.Item(0)
            Catch ex As Exception
                myError.SetError(ex)
            End Try

            Return Nothing
        End Function

    End Class


End Namespace
