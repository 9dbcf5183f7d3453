Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient

''' <summary>
''' Conversions of database and UI values, and helpers shared by every part. Each member also works as an
''' extension method (BUtils.ACInt(x) and x.ACInt).
''' </summary>
Public Module BUtils

#Region "Conversions"

    Private Function IsEmpty(valor As Object) As Boolean
        Return valor Is Nothing OrElse IsDBNull(valor)
    End Function

    ''' <summary>Nothing and DBNull give ""; an enum gives its number (as CStr does), so it can be stored in an int column.</summary>
    <Extension>
    Public Function ACStr(valor As Object) As String
        If IsEmpty(valor) Then Return String.Empty
        If TypeOf valor Is [Enum] Then Return CStr(valor)
        Return valor.ToString()
    End Function

    ''' <summary>Nothing, DBNull and text that is not a number give 0.</summary>
    <Extension>
    Public Function ACInt(valor As Object) As Integer
        If IsEmpty(valor) Then Return 0
        Try
            Return CInt(valor)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>Nothing, DBNull and text that is not a boolean give False.</summary>
    <Extension>
    Public Function ACBool(valor As Object) As Boolean
        If IsEmpty(valor) Then Return False
        Try
            Return CBool(valor)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Nothing, DBNull and text that is not a date give Date.MinValue.</summary>
    <Extension>
    Public Function ACDate(valor As Object) As Date
        If IsEmpty(valor) Then Return Date.MinValue
        Try
            Return CDate(valor)
        Catch ex As Exception
            Return Date.MinValue
        End Try
    End Function

    ''' <summary>Nothing and DBNull give Nothing.</summary>
    <Extension>
    Public Function ACStrNullable(valor As Object) As String
        If IsEmpty(valor) Then Return Nothing
        Return valor.ToString()
    End Function

    ''' <summary>Nothing, DBNull and "" give Nothing.</summary>
    <Extension>
    Public Function ACIntNullable(valor As Object) As Integer?
        If IsEmpty(valor) OrElse valor.ToString() = String.Empty Then Return Nothing
        Return ACInt(valor)
    End Function

    <Extension>
    Public Function ACBoolNullable(valor As Object) As Boolean?
        If IsEmpty(valor) OrElse valor.ToString() = String.Empty Then Return Nothing
        Return ACBool(valor)
    End Function

    <Extension>
    Public Function ACDateNullable(valor As Object) As Date?
        If IsEmpty(valor) OrElse valor.ToString() = String.Empty Then Return Nothing
        Return ACDate(valor)
    End Function

    <Extension>
    Public Function ACByteNullable(valor As Object) As Byte()
        If IsEmpty(valor) Then Return Nothing
        Return CType(valor, Byte())
    End Function

    ''' <summary>Value for a SQL parameter or a DataRow cell: Nothing (and "" for text) gives DBNull.Value.</summary>
    <Extension>
    Public Function ACNullableStr(valor As String) As Object
        If String.IsNullOrEmpty(valor) Then Return DBNull.Value
        Return valor
    End Function

    <Extension>
    Public Function ACNullableInt(valor As Integer?) As Object
        If Not valor.HasValue Then Return DBNull.Value
        Return valor.Value
    End Function

    <Extension>
    Public Function ACNullableBool(valor As Boolean?) As Object
        If Not valor.HasValue Then Return DBNull.Value
        Return valor.Value
    End Function

    <Extension>
    Public Function ACNullableDate(valor As Date?) As Object
        If Not valor.HasValue Then Return DBNull.Value
        Return valor.Value
    End Function

#End Region

#Region "Text"

    ''' <summary>
    ''' LIKE pattern for a text: the wildcard characters it holds are matched literally, and % is put at the
    ''' start and/or end. Nothing gives the pattern of the wildcards alone.
    ''' </summary>
    Public Function GetTextForSQLLike(texto As String, inicio As Boolean, fim As Boolean) As String
        Dim padrao = ACStr(texto).Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
        Return If(inicio, "%", "") & padrao & If(fim, "%", "")
    End Function

    ''' <summary>Line breaks become HTML &lt;br&gt;.</summary>
    Public Function GetCRLFtoBR(texto As String) As String
        Return ACStr(texto).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>").Replace(vbCr, "<br>")
    End Function

#End Region

#Region "Database"

    ''' <summary>The database server's date and time.</summary>
    Public Function GetDataHoraAtual(transaction As SqlTransaction) As Date
        Return DBHelper.GetDataBD(transaction)
    End Function

    Public Function GetDataHoraAtual(connectionString As String) As Date
        Return CDate(DBHelper.ExecuteScalar(connectionString, "select getdate()"))
    End Function

    ''' <summary>
    ''' Connection string named key in the db.config of the current folder, decrypted when it was secured with
    ''' UtilidadesEncriptacaoDbConfig; a value not secured yet is used as written.
    ''' </summary>
    Public Function GetConnString(key As String) As String
        Dim config = XDocument.Load(Path.Combine(Environment.CurrentDirectory, "db.config"))
        Dim entry = config.Root.Element("connectionStrings")?.Elements("add").FirstOrDefault(Function(a) String.Equals(CStr(a.Attribute("name")), key, StringComparison.OrdinalIgnoreCase))
        If entry Is Nothing Then Throw New ArgumentException($"db.config has no connection string named '{key}'.", NameOf(key))
        Dim valor = CStr(entry.Attribute("connectionString"))
        Try
            Return UtilidadesEncriptacaoDbConfig.Desencriptar(valor, UtilidadesEncriptacaoDbConfig.ChaveSecreta)
        Catch ex As FormatException
            Return valor
        End Try
    End Function

    ''' <summary>
    ''' A connection string stored encrypted (CryptGalveTorConnection) comes back decrypted; one stored as plain text
    ''' (it holds "=" before its end; Base64 cipher text has "=" only as trailing padding) is used as written.
    ''' </summary>
    Public Function TrataConexaoDesencriptada(conexao As Object) As String
        Dim texto = ACStr(conexao)
        If texto = String.Empty OrElse texto.TrimEnd("="c).Contains("=") Then Return texto
        Dim desencriptada = New Cryptography.CryptGalveTorConnection().DesEncripta(texto)
        Return If(desencriptada = "§", texto, desencriptada)
    End Function

#End Region

#Region "Logs"

    ''' <summary>Logs the exception as a system error (BError.LogSystemError), as ex.LogSystemError().</summary>
    <Extension>
    Public Sub LogSystemError(ex As Exception)
        BError.LogSystemError(ex)
    End Sub

#End Region

#Region "Compression"

    ''' <summary>Text (UTF-8) compressed with GZip; Nothing gives an empty array.</summary>
    Public Function Zip(texto As String) As Byte()
        If texto Is Nothing Then Return New Byte() {}
        Using destino As New MemoryStream()
            Using gz As New Compression.GZipStream(destino, Compression.CompressionMode.Compress)
                Dim bytes = Text.Encoding.UTF8.GetBytes(texto)
                gz.Write(bytes, 0, bytes.Length)
            End Using
            Return destino.ToArray()
        End Using
    End Function

    ''' <summary>The text that Zip compressed; Nothing or an empty array gives "".</summary>
    Public Function Unzip(dados As Byte()) As String
        If dados Is Nothing OrElse dados.Length = 0 Then Return String.Empty
        Using gz As New Compression.GZipStream(New MemoryStream(dados), Compression.CompressionMode.Decompress), leitor As New StreamReader(gz, Text.Encoding.UTF8)
            Return leitor.ReadToEnd()
        End Using
    End Function

#End Region

#Region "Images"

    ''' <summary>
    ''' The image in bytes scaled to fit within largura x altura, keeping its proportions (it is never enlarged), as PNG.
    ''' </summary>
    Public Function ResizeFoto(foto As Byte(), largura As Integer, altura As Integer) As Byte()
        Using origem As New MemoryStream(foto), imagem = Drawing.Image.FromStream(origem)
            Dim escala = Math.Min(1.0, Math.Min(largura / imagem.Width, altura / imagem.Height))
            Using reduzida As New Drawing.Bitmap(imagem, Math.Max(1, CInt(imagem.Width * escala)), Math.Max(1, CInt(imagem.Height * escala))), destino As New MemoryStream()
                reduzida.Save(destino, Drawing.Imaging.ImageFormat.Png)
                Return destino.ToArray()
            End Using
        End Using
    End Function

#End Region

#Region "Modes"

    ''' <summary>Mode of a dialog and of its OK/Cancel buttons (OkCancelOperation.Mode, APopUpForm.Mode).</summary>
    Public Enum enumMode
        Normal = 0
        Edit
        Add
        Update
        Search
        ''' <summary>Read only: the dialog only closes.</summary>
        View
    End Enum

    ''' <summary>Value of a lookup's ModuleLinkAction (an Integer; 0 = no link).</summary>
    Public Enum enCorrelationLinkOptions
        Nenhum = 0
        Novo
        Opcional
    End Enum

    ''' <summary>
    ''' Whether the database allows entering in god mode. Nothing in the code says which conditions these are, so
    ''' it always refuses: god mode stays reachable only through the start arguments (InputArgs).
    ''' </summary>
    Public Function VerificaCondicoesGodMode(conexao As String) As Boolean
        Return False
    End Function

#End Region

End Module
