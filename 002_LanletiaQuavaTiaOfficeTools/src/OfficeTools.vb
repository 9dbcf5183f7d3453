' Provides shared helpers that convert, watermark, inspect and fill Word, Excel and PDF documents
' held as byte arrays, and helpers that open or upgrade Office files through the installed Word
' and Excel. Extension lists decide which operations a file name allows. Conversion, watermark and
' bulk-property calls are forwarded to an object returned by OfficeToolsFactory.GetOfficeTools for
' the requested type. Single custom properties, content controls, comments and custom XML parts
' are handled directly with the Open XML SDK on an in-memory copy of the bytes. The spreadsheet
' path loads a workbook, merges in workbooks stored in "_EXCEL" columns of a DataSet, then fills
' matching named ranges with each table and recalculates.
Imports System.IO
Imports System.Security.Permissions
Imports System.Threading
Imports System.Xml
Imports Lanletia.QuavaTia.OfficeTools.DevExpressTools
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.Pdf
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraRichEdit
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.CustomProperties
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.VariantTypes
Imports DocumentFormat.OpenXml.Wordprocessing
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports Run = DocumentFormat.OpenXml.Wordprocessing.Run

''' <summary>
''' Apart from the nested CustomProperty and PropertyTypes types, every member is Shared, so the
''' class is used through its name and is never instantiated. The extension arrays below drive every
''' Allow... check and both legacy-format converters.
''' </summary>
Public MustInherit Class OfficeTools
    ''' <summary>
    ''' This list is the union of the two lists that follow it. It is Protected so derived types can
    ''' reuse it; the Excel lists are Private.
    ''' </summary>
    Protected Shared ReadOnly WordExtensions As String() = {".doc", ".dot", ".docx", ".docm", ".dotx", ".dotm"}
    Protected Shared ReadOnly Word2003Extensions As String() = {".doc", ".dot"}
    Protected Shared ReadOnly Word2007Extensions As String() = {".docx", ".docm", ".dotx", ".dotm"}
    ''' <summary>
    ''' This list is the union of the 2003 and 2007 Excel lists that follow. The Allow... checks and
    ''' ConverteExcel2003ParaExcel2013 match against these lists.
    ''' </summary>
    Private Shared ReadOnly ExcelExtensions As String() = {".xls", ".xlt", ".xlsx", ".xlsm", ".xltx", ".xltm"}
    Private Shared ReadOnly Excel2003Extensions As String() = {".xls", ".xlt"}
    Private Shared ReadOnly Excel2007Extensions As String() = {".xlsx", ".xlsm", ".xltx", ".xltm"}

    ''' <summary>
    ''' The comparison uses the lower-cased extension, so "Relatorio.DOCX" gives ".docx" and returns
    ''' True. A Nothing name makes GetExtension return Nothing, and the ToLower call then throws;
    ''' the Catch turns that, or an invalid path character, into False.
    ''' </summary>
    Public Shared Function AllowWordToPDF(FileName As String) As Boolean
        Try
            Return WordExtensions.Contains(Path.GetExtension(FileName).ToLower())
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This is the Excel counterpart of AllowWordToPDF and follows the same rules: matching is
    ''' case-insensitive, and any exception gives False.
    ''' </summary>
    Public Shared Function AllowExcelToPDF(FileName As String) As Boolean
        Try
            Return ExcelExtensions.Contains(Path.GetExtension(FileName).ToLower())
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A name passes if either family accepts it. For example, "a.xltm" passes through the Excel
    ''' list and "a.dot" through the Word list.
    ''' </summary>
    Public Shared Function AllowConvertionToPDF(FileName As String) As Boolean
        Try
            If AllowWordToPDF(FileName) OrElse AllowExcelToPDF(FileName) Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the Open XML extensions pass, because the replacement paths edit the package with the
    ''' Open XML SDK. For example, "modelo.doc" returns False and "modelo.docm" returns True.
    ''' </summary>
    Public Shared Function AllowWordReplacement(FileName As String) As Boolean
        Try
            Return Word2007Extensions.Contains(Path.GetExtension(FileName).ToLower())
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the Open XML extensions pass. For example, ".xls" and ".xlt" return False.
    ''' </summary>
    Public Shared Function AllowExcelReplacement(FileName As String) As Boolean
        Try
            Return Excel2007Extensions.Contains(Path.GetExtension(FileName).ToLower())
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This wrapper and the wrappers below forward to the implementation that
    ''' OfficeToolsFactory.GetOfficeTools returns for Type. Most of them add no handling, so
    ''' exceptions from the factory or the implementation reach the caller.
    ''' </summary>
    Public Shared Function WordToPDF(FileContents() As Byte, FileName As String, Type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(FileContents, FileName, Type).WordToPDF
    End Function

    ''' <summary>
    ''' Unlike the other forwarding wrappers, this one catches and logs any exception and then
    ''' returns Nothing. Callers must check the result for Nothing before using it.
    ''' </summary>
    Public Shared Function WordToPDFWithWaterMark(FileContents() As Byte, FileName As String, WaterMark As String, Type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Dim FinalFileBinary As Byte() = Nothing
        Try
            FinalFileBinary = OfficeToolsFactory.GetOfficeTools(FileContents, FileName, Type).WordToPDFWithWaterMark(WaterMark)
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
        Return FinalFileBinary
    End Function

    ''' <summary>
    ''' This overload passes String.Empty as the file name to the four-argument overload, so the
    ''' implementation receives no name.
    ''' </summary>
    Public Shared Function ExcelWithWatermark(document As Byte(), watermark As String, type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Return ExcelWithWatermark(document, watermark, type, String.Empty)
    End Function

    Public Shared Function ExcelWithWatermark(document As Byte(), watermark As String, type As OfficeToolsFactory.enumOfficeToolsType, nomeFicheiro As String) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(document, nomeFicheiro, type).ExcelWithWatermark(watermark)
    End Function

    ''' <summary>
    ''' This overload also passes String.Empty as the file name, and the four-argument overload
    ''' forwards to the factory implementation.
    ''' </summary>
    Public Shared Function PDFWithWatermark(document As Byte(), watermark As String, type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Return PDFWithWatermark(document, watermark, type, String.Empty)
    End Function

    Public Shared Function PDFWithWatermark(document As Byte(), watermark As String, type As OfficeToolsFactory.enumOfficeToolsType, nomeFicheiro As String) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(document, nomeFicheiro, type).PDFWithWatermark(watermark)
    End Function

    Public Shared Function ExcelToPDF(FileContents() As Byte, FileName As String, Type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(FileContents, FileName, Type).ExcelToPDF
    End Function

    ''' <summary>
    ''' fontName defaults to Nothing and is passed through unchanged. Any default font is therefore
    ''' chosen by the implementation, not here.
    ''' </summary>
    Public Shared Function WordWithWaterMark(FileContents() As Byte, FileName As String, WaterMark As String, Type As OfficeToolsFactory.enumOfficeToolsType, Optional fontName As String = Nothing) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(FileContents, FileName, Type).WordWithWaterMark(WaterMark, fontName)
    End Function

    ''' <summary>
    ''' The whole list of CustomProperty items is handed to the implementation in one call.
    ''' SetWordCustomProperty below handles a single property without the factory.
    ''' </summary>
    Public Shared Function SetWordCustomProperties(ficheiro As Byte(), nomeFicheiro As String, propriedades As List(Of CustomProperty), type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(ficheiro, nomeFicheiro, type).SetWordCustomProperties(propriedades)
    End Function

    ''' <summary>
    ''' This is the Excel counterpart of SetWordCustomProperties and is forwarded the same way to
    ''' the factory implementation.
    ''' </summary>
    Public Shared Function SetExcelCustomProperties(ficheiro As Byte(), nomeFicheiro As String, propriedades As List(Of CustomProperty), type As OfficeToolsFactory.enumOfficeToolsType) As Byte()
        Return OfficeToolsFactory.GetOfficeTools(ficheiro, nomeFicheiro, type).SetExcelCustomProperties(propriedades)
    End Function

    ''' <summary>
    ''' Adds or replaces one custom document property and returns the new package bytes. A value
    ''' whose runtime type does not match propertyType, or any other failure, makes the method
    ''' return the original fileContents unchanged, with no exception and no log entry.
    ''' </summary>
    Public Shared Function SetWordCustomProperty(fileContents() As Byte, propertyName As String, propertyValue As Object, propertyType As PropertyTypes) As Byte()
        Try
            Dim docProperty As New CustomDocumentProperty
            Dim validValue As Boolean = False
            ' Each case writes the matching variant element and sets validValue only when the
            ' runtime type fits. For example, a Double 2.5 sent as NumberInteger leaves validValue
            ' False.
            Select Case propertyType
                Case PropertyTypes.DateTime
                    ' The value is converted to UTC and written with the sortable pattern
                    ' yyyy-MM-ddTHH:mm:ss followed by a Z. Fractional seconds are
                    ' dropped.
                    If TypeOf propertyValue Is DateTime Then
                        ' Se a propriedade a adicionar for do tipo DateTime deverá ser utilizado o tipo VTFileTime, não sendo aceite outro formato que não o descrito
                        docProperty.VTFileTime = New VTFileTime(String.Format("{0:s}Z", Convert.ToDateTime(propertyValue).ToUniversalTime()))
                        validValue = True
                    End If
                Case PropertyTypes.NumberInteger
                    ' The check is for an exact Integer. A Long 42L or a Short fails and the
                    ' property is not written, while the Integer 42 is written as VTInt32 "42".
                    If TypeOf propertyValue Is Integer Then
                        docProperty.VTInt32 = New VTInt32(propertyValue.ToString())
                        validValue = True
                    End If
                Case PropertyTypes.NumberDouble
                    If TypeOf propertyValue Is Double Then
                        ' InvariantCulture keeps the dot as the decimal separator. Under pt-PT,
                        ' 1.5 stays "1.5" instead of becoming "1,5".
                        docProperty.VTFloat = New VTFloat(Convert.ToDouble(propertyValue).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        validValue = True
                    End If
                Case PropertyTypes.Text
                    ' Text accepts any value and stores its ToString. A Nothing value throws here,
                    ' and the outer Catch then returns the original bytes.
                    docProperty.VTLPWSTR = New VTLPWSTR(propertyValue.ToString())
                    validValue = True

                Case PropertyTypes.YesNo
                    If TypeOf propertyValue Is Boolean Then
                        ' Boolean.ToString gives "True" or "False", which is lower-cased to "true"
                        ' or "false" for VTBool.
                        docProperty.VTBool = New VTBool(Convert.ToBoolean(propertyValue).ToString.ToLower)
                        validValue = True
                    End If
            End Select

            ' The exception is thrown only to reach the outer Catch, which returns fileContents
            ' untouched.
            If Not validValue Then
                Throw New InvalidDataException("propertyValue")
            End If

            ' Every property this method writes receives the same fixed format identifier.
            docProperty.FormatId = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"
            docProperty.Name = propertyName

            ' The bytes are copied into a growable MemoryStream because a stream built directly
            ' over the array cannot grow. Reopening the package for writing may enlarge it.
            Dim docStream As New MemoryStream
            docStream.Write(fileContents, 0, fileContents.Length)

            ' The package is opened read-write. Its changes are written back to docStream when the
            ' Using block disposes it.
            Using doc As WordprocessingDocument = WordprocessingDocument.Open(docStream, True)
                Dim customFilePropertiesPart As CustomFilePropertiesPart = doc.CustomFilePropertiesPart
                ' A document without custom properties gets a new part with an empty Properties
                ' root, so the code below always has a collection to work on.
                If customFilePropertiesPart Is Nothing Then
                    customFilePropertiesPart = doc.AddCustomFilePropertiesPart()
                    customFilePropertiesPart.Properties = New DocumentFormat.OpenXml.CustomProperties.Properties()
                End If

                Dim theCustomProperties As Properties = customFilePropertiesPart.Properties

                If theCustomProperties IsNot Nothing Then
                    ' Procurar se já existe a mesma propriedade por outro valor...
                    Dim ExistingProperty As OpenXmlElement = theCustomProperties.Where(Function(p) DirectCast(p, CustomDocumentProperty).Name.Value = propertyName).FirstOrDefault

                    If ExistingProperty IsNot Nothing Then
                        ExistingProperty.Remove()
                    End If

                    ' The new or replacement property always goes to the end of the collection.
                    theCustomProperties.AppendChild(docProperty)

                    ' Ids are reassigned on every call, starting at 2. For example, three
                    ' properties get 2, 3 and 4, so the numbers stay consecutive after a removal.
                    Dim pid As Integer = 2
                    For Each prop As CustomDocumentProperty In theCustomProperties
                        prop.PropertyId = pid
                        pid += 1
                    Next
                    theCustomProperties.Save()
                End If
            End Using

            ' ToArray is called after End Using because disposing the package flushes it into
            ' docStream. Reading the bytes inside the block would miss the saved parts.
            Return docStream.ToArray()
        Catch ex As Exception
            Return fileContents
        End Try
    End Function

    ''' <summary>
    ''' Returns the text of the named property's value element, such as "42" for a VTInt32 of 42.
    ''' The result is Nothing when there is no custom properties part, no property with that name,
    ''' or an error, which is logged.
    ''' </summary>
    Public Shared Function GetWordCustomProperty(fileContents() As Byte, propertyName As String) As String
        Dim Retorno As String = Nothing

        Try
            ' The package is opened read-only, so wrapping the array directly in a non-growable
            ' stream is enough here.
            Using docX As WordprocessingDocument = WordprocessingDocument.Open(New MemoryStream(fileContents), False)
                Dim oCpp As CustomFilePropertiesPart = docX.CustomFilePropertiesPart
                If oCpp IsNot Nothing Then
                    Dim customprops As DocumentFormat.OpenXml.CustomProperties.Properties = oCpp.Properties
                    If customprops IsNot Nothing Then
                        Dim ExistingProperty As OpenXmlElement = (From prop In customprops
                                                        Where DirectCast(prop, CustomDocumentProperty).Name.Value = propertyName
                                                        Select prop).FirstOrDefault
                        If ExistingProperty IsNot Nothing Then
                            Retorno = ExistingProperty.InnerText
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try


        Return Retorno
    End Function

    ''' <summary>
    ''' This mirrors GetWordCustomProperty for spreadsheets, but an error is logged only as a
    ''' warning with its message, and the method returns Nothing.
    ''' </summary>
    Public Shared Function GetExcelCustomProperty(fileContents() As Byte, propertyName As String) As String
        Dim Retorno As String = Nothing

        Try
            Using spreadsheetDoc As SpreadsheetDocument = SpreadsheetDocument.Open(New MemoryStream(fileContents), False)
                Dim customFilePropertiesPart As CustomFilePropertiesPart = spreadsheetDoc.CustomFilePropertiesPart
                If customFilePropertiesPart IsNot Nothing Then
                    Dim customprops As DocumentFormat.OpenXml.CustomProperties.Properties = customFilePropertiesPart.Properties
                    If customprops IsNot Nothing Then
                        Dim ExistingProperty As OpenXmlElement = (From prop In customprops
                                                        Where DirectCast(prop, CustomDocumentProperty).Name.Value = propertyName
                                                        Select prop).FirstOrDefault
                        If ExistingProperty IsNot Nothing Then
                            Retorno = ExistingProperty.InnerText
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            BError.LogWarn(ex.Message)
        End Try

        Return Retorno
    End Function

    ''' <summary>
    ''' Each paragraph of each comment becomes its own entry, so a comment with two paragraphs adds
    ''' two strings. There is no Catch: unreadable bytes, or a package without a main document part,
    ''' raise an exception to the caller.
    ''' </summary>
    Public Shared Function GetWordComments(fileContents() As Byte) As List(Of String)
        Dim retorno As New List(Of String)

        Using doc As WordprocessingDocument = WordprocessingDocument.Open(New MemoryStream(fileContents), False)
            Dim WordComments As WordprocessingCommentsPart = doc.MainDocumentPart.WordprocessingCommentsPart
            If WordComments IsNot Nothing AndAlso WordComments.Comments IsNot Nothing Then
                For Each wordComment As DocumentFormat.OpenXml.Wordprocessing.Comment In WordComments.Comments.Elements(Of DocumentFormat.OpenXml.Wordprocessing.Comment)()
                    ' Only direct Paragraph children are read, and InnerText joins the text of all
                    ' runs in the paragraph without formatting.
                    retorno.AddRange(wordComment.ChildElements.Where(Function(c) TypeOf (c) Is Paragraph).Select(Function(c) DirectCast(c, Paragraph).InnerText))
                Next
            End If
        End Using

        Return retorno
    End Function

    ''' <summary>
    ''' Finds every inline content control (SdtRun) whose Tag equals tagName in the body, every
    ''' header and every footer, and replaces its text with value. Block-level controls are not
    ''' searched. Any exception ends the work for this tag without logging.
    ''' </summary>
    Private Shared Sub SetWordContentControlValueByTag(ByRef mainPart As MainDocumentPart, tagName As String, value As String)
        Try
            ' For each match, a Run is created if the control has none. Text is then removed from
            ' all runs, which keeps run formatting, and the new pieces are appended to the first
            ' run only.
            mainPart.Document.Body.Descendants(Of SdtRun).Where(Function(r) r.SdtProperties IsNot Nothing AndAlso r.SdtProperties.ChildElements.OfType(Of Tag).Any(Function(t) t.Val = tagName)).ToList.ForEach(Sub(SdtRun)
                                                                                                                                                                              Dim ContentRun As SdtContentRun = SdtRun.GetFirstChild(Of SdtContentRun)
                                                                                                                                                                              If ContentRun.GetFirstChild(Of Run) Is Nothing Then ContentRun.AppendChild(New Run)
                                                                                                                                                                              ContentRun.ChildElements.OfType(Of Run).ToList.ForEach(Sub(cRun) cRun.RemoveAllChildren(Of Text)())
                                                                                                                                                                              ' Only carriage returns split the value, and empty
                                                                                                                                                                              ' pieces are dropped. "Rua A\r\rLisboa" becomes Text
                                                                                                                                                                              ' "Rua A", Break, Text "Lisboa", Break. A
                                                                                                                                                                              ' single-line value gets no Break, and an empty
                                                                                                                                                                              ' value leaves the control with no text.
                                                                                                                                                                              Dim arrValue As String() = value.Split({ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                                                                                                                                                                              arrValue.ToList.ForEach(Sub(v)
                                                                                                                                                                                                          ContentRun.GetFirstChild(Of Run).AppendChild(New Text(v))
                                                                                                                                                                                                          If arrValue.Count > 1 Then
                                                                                                                                                                                                              ContentRun.GetFirstChild(Of Run).AppendChild(New Break)
                                                                                                                                                                                                          End If
                                                                                                                                                                                                      End Sub)
                                                                                                                                                                          End Sub)
            ' Header parts get the same treatment as the body, applied to each header part's own
            ' root element.
            mainPart.HeaderParts.ToList().ForEach(Sub(header) header.Header.Descendants(Of SdtRun).Where(Function(r) r.SdtProperties IsNot Nothing AndAlso r.SdtProperties.ChildElements.OfType(Of Tag).Any(Function(t) t.Val = tagName)).ToList.ForEach(Sub(SdtRun)
                                                                                                                                                                                                                              Dim ContentRun As SdtContentRun = SdtRun.GetFirstChild(Of SdtContentRun)
                                                                                                                                                                                                                              If ContentRun.GetFirstChild(Of Run) Is Nothing Then ContentRun.AppendChild(New Run)
                                                                                                                                                                                                                              ContentRun.ChildElements.OfType(Of Run).ToList.ForEach(Sub(cRun) cRun.RemoveAllChildren(Of Text)())
                                                                                                                                                                                                                              Dim arrValue As String() = value.Split({ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                                                                                                                                                                                                                              arrValue.ToList.ForEach(Sub(v)
                                                                                                                                                                                                                                                          ContentRun.GetFirstChild(Of Run).AppendChild(New Text(v))
                                                                                                                                                                                                                                                          If arrValue.Count > 1 Then
                                                                                                                                                                                                                                                              ContentRun.GetFirstChild(Of Run).AppendChild(New Break)
                                                                                                                                                                                                                                                          End If
                                                                                                                                                                                                                                                      End Sub)
                                                                                                                                                                                                                          End Sub))
            ' Footer parts are handled the same way as headers, so a tag repeated in body, header
            ' and footer receives the same value everywhere.
            mainPart.FooterParts.ToList().ForEach(Sub(footer) footer.Footer.Descendants(Of SdtRun).Where(Function(r) r.SdtProperties IsNot Nothing AndAlso r.SdtProperties.ChildElements.OfType(Of Tag).Any(Function(t) t.Val = tagName)).ToList.ForEach(Sub(SdtRun)
                                                                                                                                                                                                                              Dim ContentRun As SdtContentRun = SdtRun.GetFirstChild(Of SdtContentRun)
                                                                                                                                                                                                                              If ContentRun.GetFirstChild(Of Run) Is Nothing Then ContentRun.AppendChild(New Run)
                                                                                                                                                                                                                              ContentRun.ChildElements.OfType(Of Run).ToList.ForEach(Sub(cRun) cRun.RemoveAllChildren(Of Text)())
                                                                                                                                                                                                                              Dim arrValue As String() = value.Split({ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                                                                                                                                                                                                                              arrValue.ToList.ForEach(Sub(v)
                                                                                                                                                                                                                                                          ContentRun.GetFirstChild(Of Run).AppendChild(New Text(v))
                                                                                                                                                                                                                                                          If arrValue.Count > 1 Then
                                                                                                                                                                                                                                                              ContentRun.GetFirstChild(Of Run).AppendChild(New Break)
                                                                                                                                                                                                                                                          End If
                                                                                                                                                                                                                                                      End Sub)
                                                                                                                                                                                                                          End Sub))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills tagged content controls from the public properties of replacementObject and returns
    ''' the saved package. Scalar properties are written first, then Dictionary(Of String, Object)
    ''' properties. A failure outside the per-property handlers returns the original bytes.
    ''' </summary>
    Public Shared Function ParseWordContentControls(fileContents() As Byte, replacementObject As Object) As Byte()
        Dim strValor As String

        Try
            ' The bytes go into a growable stream so the edited package can be written back into
            ' it.
            Dim docStream As New MemoryStream
            docStream.Write(fileContents, 0, fileContents.Length)

            Using doc As WordprocessingDocument = WordprocessingDocument.Open(docStream, True)
                Dim mainPart As MainDocumentPart = doc.MainDocumentPart

                If replacementObject IsNot Nothing Then
                    ' The first pass skips dictionaries, types that
                    ' Notifications.IsValidPropertyType rejects, and the properties named
                    ' Identifier and Name. A property Morada fills the control tagged "§Morada§".
                    replacementObject.GetType.GetProperties.ToList.ForEach(Sub(p)
                                                                               Try
                                                                                   If p.PropertyType IsNot GetType(Dictionary(Of String, Object)) AndAlso Notifications.IsValidPropertyType(p) AndAlso Not {"Identifier", "Name"}.Contains(p.Name) Then
                                                                                       ' The value is turned into text by BUtils.ACStr.
                                                                                       ' strValor is shared by both passes and is
                                                                                       ' overwritten just before each use.
                                                                                       strValor = BUtils.ACStr(replacementObject.GetType.GetProperty(p.Name).GetValue(replacementObject, Nothing))
                                                                                       SetWordContentControlValueByTag(mainPart, String.Format("§{0}§", p.Name), strValor)
                                                                                   End If
                                                                               Catch ex As Exception
                                                                                   ' A failure on one property is logged and the loop
                                                                                   ' moves on to the next property.
                                                                                   BError.LogSystemError(ex)
                                                                               End Try
                                                                           End Sub)

                    ' The second pass writes each dictionary entry to two tags. For example, a
                    ' property Extra with the key "NIF" fills both "Extra_NIF" and the bare "NIF".
                    replacementObject.GetType.GetProperties.ToList.ForEach(Sub(p)
                                                                               Try
                                                                                   If p.PropertyType Is GetType(Dictionary(Of String, Object)) Then
                                                                                       Dim objValor As Object = replacementObject.GetType.GetProperty(p.Name).GetValue(replacementObject, Nothing)

                                                                                       If Not IsNothing(objValor) Then
                                                                                           For Each custDictionary As KeyValuePair(Of String, Object) In CType(objValor, Dictionary(Of String, Object))
                                                                                               strValor = BUtils.ACStr(custDictionary.Value)
                                                                                               SetWordContentControlValueByTag(mainPart, String.Format("{0}_{1}", p.Name, custDictionary.Key), strValor)
                                                                                               SetWordContentControlValueByTag(mainPart, String.Format("{0}", custDictionary.Key), strValor)
                                                                                           Next
                                                                                       End If
                                                                                   End If
                                                                               Catch ex As Exception
                                                                                   BError.LogSystemError(ex)
                                                                               End Try
                                                                           End Sub)

                End If

                ' Saving the main document part writes the body changes. The package itself is
                ' flushed to docStream when the Using block ends.
                mainPart.Document.Save()
            End Using

            ' The array is taken after disposal, so it holds the saved package.
            Return docStream.ToArray()
        Catch ex As Exception
            Return fileContents
        End Try
    End Function

    ''' <summary>
    ''' This overload wraps the single file in a one-item list.
    ''' </summary>
    Public Shared Function AppendPDFDocumentsToPDFDocument(file As Byte(), fileToAppend As Byte()) As Byte()
        Return AppendPDFDocumentsToPDFDocument(file, New List(Of Byte()) From {fileToAppend})
    End Function

    ''' <summary>
    ''' Loads file as the base document, appends each remaining PDF, then saves everything into a
    ''' new stream. There is no Catch, so an unreadable PDF raises an exception to the caller.
    ''' </summary>
    Public Shared Function AppendPDFDocumentsToPDFDocument(file As Byte(), filesToAppend As List(Of Byte())) As Byte()
        Dim PDFProcessor As New PdfDocumentProcessor
        Dim msOriginalDoc As New MemoryStream(file)
        Dim msFinalDoc As New MemoryStream

        PDFProcessor.LoadDocument(msOriginalDoc)

        ' Distinct on byte arrays compares references. The same array instance is appended once,
        ' but two separate arrays with identical content are both appended.
        filesToAppend.Distinct().ToList().ForEach(Sub(fileToAppend)
                                                      ' Nothing and zero-length arrays are skipped instead
                                                      ' of being passed to the processor.
                                                      If fileToAppend IsNot Nothing AndAlso fileToAppend.Length > 0 Then
                                                          ' Each appended file gets its own stream, which is
                                                          ' disposed once the processor has appended it.
                                                          Using msFileToAppend As New MemoryStream
                                                              msFileToAppend.Write(fileToAppend, 0, fileToAppend.Length)
                                                              PDFProcessor.AppendDocument(msFileToAppend)
                                                          End Using
                                                      End If
                                                  End Sub)

        PDFProcessor.SaveDocument(msFinalDoc)
        Return msFinalDoc.ToArray
    End Function

    ''' <summary>
    ''' Loads binarioExcel, merges in the visible sheets of every workbook found in "_EXCEL"
    ''' columns, fills ranges named after each table, recalculates all formulas, and saves in the
    ''' format that GetExcelDocumentFormat chooses for extensaoFicheiro. Errors in loading or saving
    ''' reach the caller.
    ''' </summary>
    Public Shared Function InsereDataSourceEmRangesExcel(binarioExcel() As Byte,
                                                         dataSource As DataSet,
                                                         extensaoFicheiro As String) As Byte()

        Dim workbook As New Workbook
        workbook.LoadDocument(binarioExcel)

        'Inserir os valores da query na grelha do Excel (basta que se encontre um Range com o mesmo nome da query)
        For Each table As DataTable In dataSource.Tables
            ' Maps each "_EXCEL" column of this table to its "_FOLHAS" column name, or to an empty
            ' string when there is none.
            Dim colunasFicheiro As New Dictionary(Of String, String)
            colunasFicheiro = IdentificarPadroes(table, colunasFicheiro)

            For Each Row As DataRow In table.Rows
                For Each colunaFicheiro As String In colunasFicheiro.Keys
                    ' Each row's cell is loaded as a workbook. If LoadDocument returns False, that
                    ' cell is skipped without an error.
                    If Not Row.Item(colunaFicheiro) Is Nothing Then
                        Using ficheiro As New Workbook
                            If ficheiro.LoadDocument(BUtils.ACByteNullable(Row(colunaFicheiro))) Then
                                AgregarWorksheets(workbook, ficheiro)
                            End If
                        End Using
                    End If
                Next
            Next
        Next

        ' Ranges are filled only after all merges, so ranges that live in merged-in sheets already
        ' exist when the tables are imported.
        FormatarElementosExcel(dataSource, workbook)

        'Fazer cálculo das fórmulas
        workbook.CalculateFull()

        'Guardar workbook no documento
        Return workbook.SaveDocument(GetExcelDocumentFormat(extensaoFicheiro, False))

    End Function

    ''' <summary>
    ''' For every sheet and every table, looks for a defined name or range named after the table on
    ''' that sheet. When found, the range is cleared and the table is imported at its top-left cell
    ''' with a header row, so the table decides the size of the written area.
    ''' </summary>
    Private Shared Sub FormatarElementosExcel(dataSource As DataSet, workbook As Workbook)
        For Each ws As Worksheet In workbook.Worksheets
            For Each table As DataTable In dataSource.Tables
                Dim DataSource_Name As String = table.TableName
                Try
                    Dim ElementoExistente As Boolean
                    ' Range throws for a name that cannot be resolved, and the inner Catch turns
                    ' that into False.
                    Try
                        ElementoExistente = ws.Range(DataSource_Name) IsNot Nothing
                    Catch ex As Exception
                        ElementoExistente = False
                    End Try

                    ' The Id comparison keeps a workbook-level name that points at another sheet
                    ' from being filled while looping over this sheet.
                    If ws.DefinedNames.Any(Function(r) r.Name = DataSource_Name) OrElse (ElementoExistente AndAlso ws.Range(DataSource_Name) IsNot Nothing AndAlso CType(ws.Range(DataSource_Name).Worksheet, Sheet).Id = CType(ws, Sheet).Id) Then
                        Dim ElementoExcel As CellRange = ws.Range(DataSource_Name)

                        ElementoExcel.Clear()
                        ws.Import(table, True, ElementoExcel.TopRowIndex, ElementoExcel.LeftColumnIndex)
                    End If
                Catch ex As Exception
                    ' A failure for one sheet and table pair is logged, and the loops go on to the
                    ' next pair.
                    BError.LogSystemError(ex)
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the map of "_EXCEL" columns to their "_FOLHAS" companion. For the columns
    ''' "Anexo_EXCEL" and "Anexo_FOLHAS", the map holds the key "Anexo_EXCEL" with the value
    ''' "Anexo_FOLHAS". Other columns add nothing.
    ''' </summary>
    Private Shared Function IdentificarPadroes(table As DataTable,
                                               colunasFicheiro As Dictionary(Of String, String)) As Dictionary(Of String, String)

        For Each coluna As DataColumn In table.Columns
            Dim existePadrao As Boolean = False
            Dim colunaFicheiro As String = String.Empty
            ' The prefix before the first underscore links a column to its companions.
            ' "Anexo_EXCEL" gives "Anexo".
            Dim nomePadrao As String = GetNomePadrao(coluna.ColumnName)

            If EPadraoDeExcel(coluna.ColumnName) Then
                colunasFicheiro.Add(coluna.ColumnName, String.Empty)
                colunaFicheiro = coluna.ColumnName
                existePadrao = True
            End If

            If existePadrao Then
                For Each c As DataColumn In table.Columns
                    'Verifica a existência da coluna com a configuração de folhas para ser usada
                    If EPadraoDeFolhas(nomePadrao, c.ColumnName) AndAlso String.IsNullOrEmpty(colunasFicheiro.Item(colunaFicheiro)) Then
                        colunasFicheiro.Item(colunaFicheiro) = c.ColumnName
                    End If
                Next
            End If
        Next

        Return colunasFicheiro
    End Function

    ''' <summary>
    ''' Returns True for names ending in "_caminho" in any case, and False for Nothing or empty. The
    ''' matching Valida... function has no null guard, so this wrapper is the form to call with
    ''' unchecked input.
    ''' </summary>
    Public Shared Function EPadraoDeCaminho(coluna As String) As Boolean
        Return Not String.IsNullOrEmpty(coluna) AndAlso ValidaCaminho(coluna)
    End Function

    Public Shared Function ValidaCaminho(coluna As String) As Boolean
        Return coluna.ToLower().EndsWith("_caminho")
    End Function

    Public Shared Function EPadraoDeExcel(coluna As String) As Boolean
        Return Not String.IsNullOrEmpty(coluna) AndAlso ValidaExcel(coluna)
    End Function

    Public Shared Function ValidaExcel(coluna As String) As Boolean
        Return coluna.ToLower().EndsWith("_excel")
    End Function

    ''' <summary>
    ''' Both names must be present. The current column must end in "_nomeficheiro" and the previous
    ''' one in "_binario", so "Doc_BINARIO" followed by "Doc_NOMEFICHEIRO" returns True.
    ''' </summary>
    Public Shared Function EPadraoDeBinario(ultimaColuna As String, coluna As String) As Boolean
        Return Not String.IsNullOrEmpty(coluna) AndAlso Not String.IsNullOrEmpty(ultimaColuna) AndAlso ValidaNomeFicheiro(coluna) AndAlso ValidaBinario(ultimaColuna)
    End Function

    Public Shared Function ValidaNomeFicheiro(coluna As String) As Boolean
        Return coluna.ToLower().EndsWith("_nomeficheiro")
    End Function

    Public Shared Function ValidaBinario(coluna As String) As Boolean
        Return coluna.ToLower().EndsWith("_binario")
    End Function

    ''' <summary>
    ''' This is an exact, case-insensitive match on prefix plus suffix. For the prefix "Fatura",
    ''' "FATURA_IMAGENSAREA" returns True and "FaturaX_imagensarea" returns False.
    ''' </summary>
    Public Shared Function EPadraoDeImagensAreaExcel(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_imagensarea", nomePadrao.ToLower())
    End Function

    ''' <summary>
    ''' This and the watermark checks that follow use the same exact rule, each with its own suffix,
    ''' and none of them guards against Nothing.
    ''' </summary>
    Public Shared Function EPadraoDeMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_marcadeagua", nomePadrao.ToLower())
    End Function

    Public Shared Function EPadraoDeNomeFonteMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_nomefontemarcadeagua", nomePadrao.ToLower())
    End Function

    Public Shared Function EPadraoDeTamanhoFonteMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_tamanhofontemarcadeagua", nomePadrao.ToLower())
    End Function

    Public Shared Function EPadraoDeAnguloMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_angulomarcadeagua", nomePadrao.ToLower())
    End Function

    Public Shared Function EPadraoDeCorFonteMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_corfontemarcadeagua", nomePadrao.ToLower())
    End Function

    Public Shared Function EPadraoDeDeslocamentoHorizontalMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_deslocamentohorizontalmarcadeagua", nomePadrao.ToLower())
    End Function

    Public Shared Function EPadraoDeDeslocamentoVerticalMarcaDeAgua(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_deslocamentoverticalmarcadeagua", nomePadrao.ToLower())
    End Function

    ''' <summary>
    ''' Matches the column that names the sheets for a prefix, such as "Anexo_folhas" for "Anexo".
    ''' IdentificarPadroes uses this check.
    ''' </summary>
    Public Shared Function EPadraoDeFolhas(nomePadrao As String, coluna As String) As Boolean
        Return coluna.ToLower() = String.Format("{0}_folhas", nomePadrao.ToLower())
    End Function

    ''' <summary>
    ''' Returns True for names ending in "_traduz" in any case, and False for Nothing or empty.
    ''' </summary>
    Public Shared Function EPadraoTraduz(coluna As String) As Boolean
        Return Not String.IsNullOrEmpty(coluna) AndAlso ValidaTraducao(coluna)
    End Function

    Public Shared Function ValidaTraducao(coluna As String) As Boolean
        Return coluna.ToLower().EndsWith("_traduz")
    End Function

    ''' <summary>
    ''' Builds names without changing case. ("Fatura", "Topo") gives "Fatura_IMAGEM_Topo".
    ''' </summary>
    Public Shared Function GetNomeColunaArea(nomePadrao As String, area As String) As String
        Return String.Format("{0}_IMAGEM_{1}", nomePadrao, area)
    End Function

    ''' <summary>
    ''' Returns the text before the first underscore, so "Fatura_NomeFicheiro" gives "Fatura". A
    ''' name without an underscore is returned whole, and an empty string gives an empty string.
    ''' </summary>
    Public Shared Function GetNomePadrao(columnName As String) As String
        Return columnName.Split("_"c).First()
    End Function

    ''' <summary>
    ''' Swaps the suffix while keeping the prefix. "Fatura_EXCEL" gives "Fatura_PDF".
    ''' </summary>
    Public Shared Function GetNomeColunaPDF(coluna As String) As String
        Return String.Format("{0}_PDF", GetNomePadrao(coluna))
    End Function

    Public Shared Function GetNomeColunaExcel(coluna As String) As String
        Return String.Format("{0}_EXCEL", GetNomePadrao(coluna))
    End Function

    Public Shared Function GetNomeColunaImagem(coluna As String) As String
        Return String.Format("{0}_IMAGEM", GetNomePadrao(coluna))
    End Function

    ''' <summary>
    ''' Copies every visible sheet of workBookAnexo into the sheet of the same name in workbook,
    ''' creating that sheet when needed. If workbook has "Dados" and the attachment has "Dados" and
    ''' "Resumo", the mappings are Dados→Dados_2 and Resumo→Resumo.
    ''' </summary>
    Public Shared Sub AgregarWorksheets(workbook As Workbook, workBookAnexo As Workbook)
        ' The mappings are built before any sheet is added, so only names already present in the
        ' target get the "_2" suffix.
        Dim opcoes As New WorksheetCopyOptions With {
                .SheetMappings = workBookAnexo.Worksheets.Where(Function(s) s.Visible).ToDictionary(Function(sheet) sheet.Name,
                                                                                          Function(sheet)
                                                                                              If workbook.Worksheets.Contains(sheet.Name) Then
                                                                                                  Return String.Format("{0}_2", sheet.Name)
                                                                                              End If
                                                                                              Return sheet.Name
                                                                                          End Function)
        }

        For Each worksheet As Worksheet In workBookAnexo.Worksheets
            If worksheet.Visible Then
                If Not workbook.Worksheets.Contains(worksheet.Name) Then
                    workbook.Worksheets.Add(worksheet.Name)
                End If

                ' An existing sheet with the same name is overwritten by the copy instead of being
                ' renamed.
                workbook.Worksheets(worksheet.Name).CopyFrom(worksheet, opcoes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces all custom XML parts of a Word package with one part holding the DataSet as XML. On
    ''' failure inside the package it logs the error and returns the original report.
    ''' </summary>
    Public Shared Function FormataCustomXmlParts(report As Byte(), dataSource As DataSet) As Byte()
        Dim dataSourceXml As String = GetXml(dataSource)

        Dim xmlDocument As New XmlDocument
        ' The clone means the caller's array is never written to.
        Dim documento As Byte() = report.Clone()

        ' This runs outside the Try, so XML that cannot be parsed raises an exception to the
        ' caller instead of returning report.
        xmlDocument.LoadXml(dataSourceXml)

        Dim streamDocumento As Stream = New MemoryStream

        streamDocumento.Write(documento, 0, documento.Length)
        ' The position is reset so the package is read from its first byte.
        streamDocumento.Position = 0

        Try
            Using document As WordprocessingDocument = WordprocessingDocument.Open(streamDocumento, True)
                Dim mainPart As MainDocumentPart = document.MainDocumentPart

                ' All existing custom XML parts are deleted, so the document ends up with exactly
                ' one.
                If mainPart.CustomXmlParts IsNot Nothing Then
                    mainPart.DeleteParts(mainPart.CustomXmlParts)
                End If

                Dim customXmlPart As CustomXmlPart = mainPart.AddCustomXmlPart(CustomXmlPartType.CustomXml)

                Dim customXmlStream As New MemoryStream

                xmlDocument.Save(customXmlStream)
                ' The position is rewound so FeedData copies the whole saved XML and not an empty
                ' tail.
                customXmlStream.Position = 0

                customXmlPart.FeedData(customXmlStream)
                mainPart.Document.Save()
            End Using

            ' The bytes are read after the Using block, so the disposed package has already been
            ' flushed into the stream.
            Return CType(streamDocumento, MemoryStream).ToArray
        Catch ex As Exception
            BError.LogSystemError(ex)
            Return report
        End Try
    End Function

    ''' <summary>
    ''' Builds a DataSet from the XML text and then runs the same replacement as
    ''' FormataCustomXmlParts.
    ''' </summary>
    Public Shared Function AdicionaCustomXmlParts(report As Byte(), dataSourceSchema As String) As Byte()
        Return FormataCustomXmlParts(report, TransformaSchemaEmDataSet(dataSourceSchema))
    End Function

    ''' <summary>
    ''' Writes the text as UTF-16, including a byte-order mark, and lets ReadXml read whatever
    ''' schema and data the XML holds into a new DataSet.
    ''' </summary>
    Private Shared Function TransformaSchemaEmDataSet(dataSourceSchema As String) As DataSet
        Dim dataSource As New DataSet

        Dim mstStream As New MemoryStream
        Dim streamWriter As New StreamWriter(mstStream, System.Text.Encoding.Unicode)

        streamWriter.Write(dataSourceSchema)
        streamWriter.Flush()
        mstStream.Position = 0

        dataSource.ReadXml(mstStream)

        mstStream.Close()
        streamWriter.Close()

        Return dataSource
    End Function

    ''' <summary>
    ''' Two documents count as equal when they have the same number of top-level nodes and each pair
    ''' has the same name and an equal subtree. Text is not compared, so &lt;a&gt;1&lt;/a&gt; and
    ''' &lt;a&gt;2&lt;/a&gt; are equal.
    ''' </summary>
    Private Shared Function SaoIguais(xmlDocument1 As XmlDocument,
                                      xmlDocument2 As XmlDocument) As Boolean
        If xmlDocument1.ChildNodes.Count = xmlDocument2.ChildNodes.Count Then
            Dim nodesIguais As Boolean

            For contador As Integer = 0 To xmlDocument1.ChildNodes.Count - 1
                If xmlDocument1.ChildNodes(contador) IsNot Nothing AndAlso xmlDocument2.ChildNodes(contador) IsNot Nothing Then
                    nodesIguais = If(xmlDocument1.ChildNodes(contador).Name = xmlDocument2.ChildNodes(contador).Name,
                                     SaoNodesIguais(xmlDocument1.ChildNodes(contador), xmlDocument2.ChildNodes(contador)),
                                     False)

                    If Not nodesIguais Then
                        Return nodesIguais
                    End If
                Else
                    Return False
                End If
            Next

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Recurses over children and compares only counts and names. A child that is Nothing on either
    ''' side is passed over instead of making the result False.
    ''' </summary>
    Private Shared Function SaoNodesIguais(xmlNode1 As XmlNode,
                                           xmlNode2 As XmlNode) As Boolean
        If xmlNode1 IsNot Nothing AndAlso xmlNode2 IsNot Nothing AndAlso xmlNode1.ChildNodes.Count = xmlNode2.ChildNodes.Count Then
            For contador As Integer = 0 To xmlNode1.ChildNodes.Count - 1
                If xmlNode1.ChildNodes(contador) IsNot Nothing AndAlso xmlNode2.ChildNodes(contador) IsNot Nothing Then
                    If xmlNode1.ChildNodes(contador).Name <> xmlNode2.ChildNodes(contador).Name OrElse Not SaoNodesIguais(xmlNode1.ChildNodes(contador), xmlNode2.ChildNodes(contador)) Then
                        Return False
                    End If
                End If
            Next

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Produces the DataSet as XML in which every value is text, every column appears, and the root
    ''' is named "TabelasListagem" in the "LanletiaListagens" namespace. Without tables, the plain
    ''' GetXml output is returned.
    ''' </summary>
    Private Shared Function GetXml(dataSet As DataSet) As String
        If dataSet IsNot Nothing AndAlso dataSet.Tables.Count > 0 Then
            ' Clone copies only the structure, so rows are imported separately below.
            Dim TempDataSet As DataSet = dataSet.Clone

            For Each Table As DataTable In TempDataSet.Tables
                For Each Column As DataColumn In Table.Columns
                    ' Columns become String before rows are imported, so ImportRow stores each
                    ' value as text.
                    Column.DataType = GetType(String)
                Next
            Next

            For Each Table As DataTable In dataSet.Tables
                For Each Row As DataRow In Table.Rows
                    TempDataSet.Tables(Table.TableName).ImportRow(Row)
                Next
            Next

            For Each Table As DataTable In TempDataSet.Tables
                If Table.Rows.Count = 0 Then
                    'Se não existirem Linhas na datatable é necessário forçar pois só assim é que ele gera o XSD para a tabela da Linha
                    For Each Column As DataColumn In Table.Columns
                        Column.DataType = GetType(String)
                    Next

                    ' The placeholder row holds each column name in title case, so a column
                    ' "CLIENTE" gets the value "Cliente".
                    Dim NewRow As DataRow = Table.NewRow()
                    For Columns As Integer = 0 To NewRow.ItemArray.Count - 1
                        NewRow.Item(Columns) =
                   Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(
               Table.Columns(Columns).ColumnName.ToLower)
                    Next

                    Table.Rows.Add(NewRow)
                Else
                    For Each row As DataRow In Table.Rows
                        For Each column As DataColumn In Table.Columns
                            ' DataSet.GetXml leaves out null columns. Writing an empty string
                            ' keeps the element in the output.
                            If String.IsNullOrEmpty(row(column).ToString) OrElse IsDBNull(row(column).ToString) Then
                                row(column) = String.Empty
                            End If
                        Next
                    Next
                End If
            Next

            TempDataSet.Namespace = "LanletiaListagens"
            TempDataSet.DataSetName = "TabelasListagem"
            TempDataSet.AcceptChanges()

            ' GetXml returns no declaration, so one is added here in front of the data.
            Return String.Format("<?xml version=""1.0"" encoding=""utf-8""?>{0}", TempDataSet.GetXml())
        End If

        Return dataSet.GetXml()
    End Function

    ''' <summary>
    ''' Reads the default value of Word's App Paths key under HKEY_LOCAL_MACHINE, which holds the
    ''' executable path. The result is "" when the key is missing or an error occurs, and Nothing
    ''' when the key has no default value.
    ''' </summary>
    Public Shared Function GetCaminhoAplicacaoWord() As String
        Dim key As RegistryKey
        key = Registry.LocalMachine

        Dim subKeyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Winword.exe"

        Try
            ' Demand throws if read access is not granted, and the Catch then logs the error and
            ' returns "".
            Dim regPermission As New RegistryPermission(RegistryPermissionAccess.Read, $"HKEY_CLASSES_ROOT\{subKeyPath}")
            regPermission.Demand()

            Using subKey As RegistryKey = key.OpenSubKey(subKeyPath)
                If subKey IsNot Nothing Then
                    Dim WinwordPath As String = subKey.GetValue("")

                    BError.LogInfo($"Registo: HKEY_CLASSES_ROOT\{subKeyPath} | Valor: {WinwordPath}")

                    Return WinwordPath
                End If
            End Using
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' This is the Excel twin of GetCaminhoAplicacaoWord and gives the same results for a missing
    ''' key, a missing value or an error.
    ''' </summary>
    Public Shared Function GetCaminhoAplicacaoExcel() As String
        Dim key As RegistryKey
        key = Registry.LocalMachine

        Dim subKeyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Excel.exe"

        Try
            Dim regPermission As New RegistryPermission(RegistryPermissionAccess.Read, $"HKEY_CLASSES_ROOT\{subKeyPath}")
            regPermission.Demand()

            Using subKey As RegistryKey = key.OpenSubKey(subKeyPath)
                If subKey IsNot Nothing Then
                    Dim ExcelPath As String = subKey.GetValue("")

                    BError.LogInfo($"Registo: HKEY_CLASSES_ROOT\{subKeyPath} | Valor: {ExcelPath}")

                    Return ExcelPath
                End If
            End Using
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Opens the file as editable.
    ''' </summary>
    Public Shared Function AbreProcessoDocumentoOffice(caminhoFicheiro As String) As Object
        Return AbreProcessoDocumentoOffice(caminhoFicheiro, True)
    End Function

    ''' <summary>
    ''' Starts Word or Excel with the file, or hands the file path itself to Process.Start for other
    ''' types. It marks the file read-only or writable first, returns the started Process, and
    ''' returns Nothing for an empty path.
    ''' </summary>
    Public Shared Function AbreProcessoDocumentoOffice(caminhoFicheiro As String, ficheiroEditavel As Boolean) As Object
        If Not String.IsNullOrEmpty(caminhoFicheiro) Then

            Dim psi As ProcessStartInfo = Nothing

            ' The file is quoted in the arguments so paths with spaces reach Word as one argument.
            If AllowWordToPDF(caminhoFicheiro) Then

                Dim wordPath As String = GetCaminhoAplicacaoWord()

                If Not String.IsNullOrEmpty(wordPath) Then
                    psi = New ProcessStartInfo(wordPath) With {
                        .Arguments = String.Format("/w ""{0}""", caminhoFicheiro)
                    }
                Else
                    ' When Word's path cannot be read, the file path itself is started instead.
                    psi = New ProcessStartInfo(caminhoFicheiro)
                End If

            ElseIf AllowExcelToPDF(caminhoFicheiro) Then

                Dim excelPath As String = GetCaminhoAplicacaoExcel()

                If Not String.IsNullOrEmpty(excelPath) Then
                    psi = New ProcessStartInfo(excelPath) With {.Arguments = String.Format("/x ""{0}""", caminhoFicheiro)}
                Else
                    psi = New ProcessStartInfo(caminhoFicheiro)
                End If

                ' The "/r" prefix is added only in the Excel branch, when the file is not meant to
                ' be edited.
                If Not ficheiroEditavel Then
                    psi.Arguments = "/r " & psi.Arguments
                End If
            Else
                psi = New ProcessStartInfo(caminhoFicheiro)
            End If

            ' The read-only flag is written on every call, so an editable open clears a flag left
            ' by an earlier read-only open. The file must exist, or the setter throws.
            Dim fi As New FileInfo(caminhoFicheiro)

            'Se o ficheiro não for editavel ficará bloqueado, para forçar permissoes de leitura
            fi.IsReadOnly = Not ficheiroEditavel

            Return Process.Start(psi)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Upgrades .doc and .dot bytes to .docx and .dotx and returns the new lower-case extension
    ''' with the bytes. Other extensions return unchanged, so "a.DOCX" gives (".docx", the same
    ''' array). It tries Word automation first and falls back to an in-memory conversion.
    ''' </summary>
    Public Shared Function ConverteWord2003ParaWord2013(ficheiro As Byte(), nomeFicheiro As String) As (String, Byte())
        Dim Extensao As String = Path.GetExtension(nomeFicheiro).ToLower

        If Not Word2003Extensions.Contains(Extensao) Then
            Return (Extensao, ficheiro)
        End If

        Dim app As Object = Nothing

        Try

            ' Word is created through late-bound COM, and the calls on the resulting Object are
            ' bound at run time.
            app = CreateObject("Word.Application")

            ' The temporary file gets a random name with the original extension, so Word
            ' recognises its format.
            Dim caminhoFicheiroTemp As String = Path.ChangeExtension(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), Path.GetExtension(nomeFicheiro).ToLower)

            IO.File.WriteAllBytes(caminhoFicheiroTemp, ficheiro)

            Dim tempFileInfo As New FileInfo(caminhoFicheiroTemp)

            Dim doc As Object = app.Documents.Open(tempFileInfo.FullName)

            'Ficheiro final
            Dim cFicheiroFinal As String = tempFileInfo.FullName

            'Obter o Path do ficheiro final
            If Extensao = ".dot" Then
                ' Templates are saved as .dotx and documents as .docx, both in the current
                ' compatibility mode.
                cFicheiroFinal = Path.ChangeExtension(cFicheiroFinal, ".dotx")
                doc.SaveAs2(cFicheiroFinal, NetOffice.WordApi.Enums.WdSaveFormat.wdFormatXMLTemplate, CompatibilityMode:=NetOffice.WordApi.Enums.WdCompatibilityMode.wdCurrentVersion)
            Else
                cFicheiroFinal = Path.ChangeExtension(cFicheiroFinal, ".docx")
                doc.SaveAs2(cFicheiroFinal, NetOffice.WordApi.Enums.WdSaveFormat.wdFormatXMLDocument, CompatibilityMode:=NetOffice.WordApi.Enums.WdCompatibilityMode.wdCurrentVersion)
            End If

            ' Word is closed and quit before the converted file is read, so the file is no longer
            ' held open.
            app.ActiveDocument.Close()
            app.Quit()

            Runtime.InteropServices.Marshal.ReleaseComObject(app)
            app = Nothing

            ' The converted file is read into memory and then deleted.
            Dim Retorno As Byte() = IO.File.ReadAllBytes(cFicheiroFinal)

            If IO.File.Exists(cFicheiroFinal) Then
                IO.File.Delete(cFicheiroFinal)
            End If

            Return (Path.GetExtension(cFicheiroFinal).ToLower, Retorno)

        Catch ex As Exception
            ' When automation fails, Word is shut down and released, and the conversion is redone
            ' in memory without temporary files.
            BError.LogSystemError(ex)

            If app IsNot Nothing Then
                app.Quit()

                Runtime.InteropServices.Marshal.ReleaseComObject(app)
                app = Nothing
            End If

            Try
                ' The fallback loads the legacy format explicitly and saves the Open XML
                ' equivalent.
                Dim vRE As New RichEditDocumentServer
                Dim cFicheiroFinal As String
                Dim Retorno As Byte()

                If Extensao = ".dot" Then
                    cFicheiroFinal = ".dotx"
                    vRE.LoadDocument(New MemoryStream(ficheiro), DevExpress.XtraRichEdit.DocumentFormat.Dot)
                    Retorno = vRE.SaveDocument(DevExpress.XtraRichEdit.DocumentFormat.Dotx)
                Else
                    cFicheiroFinal = ".docx"
                    vRE.LoadDocument(New MemoryStream(ficheiro), DevExpress.XtraRichEdit.DocumentFormat.Doc)
                    Retorno = vRE.SaveDocument(DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                End If

                Return (cFicheiroFinal, Retorno)

            Catch ex1 As Exception
                BError.LogSystemError(ex1)
                ' If the fallback also fails, its exception is logged and rethrown to the caller.
                Throw ex1
            End Try

        End Try

    End Function

    ''' <summary>
    ''' Upgrades .xls and .xlt bytes, keeping macros by choosing a macro-enabled format when the
    ''' workbook has a VBA project. An .xls with macros becomes .xlsm, and a .xlt without macros
    ''' becomes .xltx. Other extensions return unchanged.
    ''' </summary>
    Public Shared Function ConverteExcel2003ParaExcel2013(ficheiro As Byte(), nomeFicheiro As String) As (String, Byte())
        Dim Extensao As String = Path.GetExtension(nomeFicheiro).ToLower

        If Not Excel2003Extensions.Contains(Extensao) Then
            Return (Extensao, ficheiro)
        End If

        Dim app As Object = Nothing
        Dim workbook As Object = Nothing

        Try

            app = CreateObject("Excel.Application")

            Dim caminhoFicheiroTemp As String = Path.ChangeExtension(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), Path.GetExtension(nomeFicheiro).ToLower)

            IO.File.WriteAllBytes(caminhoFicheiroTemp, ficheiro)

            Dim tempFileInfo As New FileInfo(caminhoFicheiroTemp)

            workbook = app.Workbooks.Open(tempFileInfo.FullName)

            ' The Boolean from Excel is held as the text "True" or "False", and the If statements
            ' convert it back.
            Dim HasVBProject As String = workbook.HasVBProject

            'Ficheiro final
            Dim cFicheiroFinal As String = tempFileInfo.FullName

            'Obter o Path do ficheiro final
            If Extensao = ".xlt" Then
                If HasVBProject Then
                    cFicheiroFinal = Path.ChangeExtension(cFicheiroFinal, ".xltm")

                    workbook.SaveAs(cFicheiroFinal, Excel.XlFileFormat.xlOpenXMLTemplateMacroEnabled)
                Else
                    cFicheiroFinal = Path.ChangeExtension(cFicheiroFinal, ".xltx")

                    workbook.SaveAs(cFicheiroFinal, Excel.XlFileFormat.xlOpenXMLTemplate)
                End If


            Else
                If HasVBProject Then
                    cFicheiroFinal = Path.ChangeExtension(cFicheiroFinal, ".xlsm")

                    workbook.SaveAs(cFicheiroFinal, Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled)
                Else
                    cFicheiroFinal = Path.ChangeExtension(cFicheiroFinal, ".xlsx")

                    workbook.SaveAs(cFicheiroFinal, Excel.XlFileFormat.xlOpenXMLWorkbook)
                End If

            End If

            ' The workbook is closed and Excel quit before the result file is read, so the file is
            ' released.
            workbook.Close()
            app.Quit()

            Runtime.InteropServices.Marshal.ReleaseComObject(app)
            app = Nothing

            Dim Retorno As Byte() = IO.File.ReadAllBytes(cFicheiroFinal)

            If IO.File.Exists(cFicheiroFinal) Then
                IO.File.Delete(cFicheiroFinal)
            End If

            Return (Path.GetExtension(cFicheiroFinal).ToLower, Retorno)

        Catch ex As Exception
            BError.LogSystemError(ex)

            ' The workbook is closed only if Open succeeded, and then Excel is quit and released.
            If app IsNot Nothing Then
                If workbook IsNot Nothing Then
                    workbook.Close()
                End If
                app.Quit()

                Runtime.InteropServices.Marshal.ReleaseComObject(app)
                app = Nothing
            End If

            Try
                Dim cFicheiroFinal As String
                Dim Retorno As Byte()

                ' The fallback uses HasMacros in place of HasVBProject to pick the macro-enabled
                ' formats.
                Using vSS As New Workbook
                    If Extensao = ".xlt" Then

                        vSS.LoadDocument(ficheiro, DevExpress.Spreadsheet.DocumentFormat.Xlt)

                        If vSS.HasMacros Then
                            cFicheiroFinal = ".xltm"
                            Retorno = vSS.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xltm)
                        Else
                            cFicheiroFinal = ".xltx"
                            Retorno = vSS.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xltx)
                        End If

                    Else

                        vSS.LoadDocument(ficheiro, DevExpress.Spreadsheet.DocumentFormat.Xls)

                        If vSS.HasMacros Then
                            cFicheiroFinal = ".xlsm"
                            Retorno = vSS.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsm)
                        Else
                            cFicheiroFinal = ".xlsx"
                            Retorno = vSS.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                        End If

                    End If
                End Using

                Return (cFicheiroFinal, Retorno)

            Catch ex1 As Exception
                BError.LogSystemError(ex1)
                ' When both paths fail, the fallback's exception is logged and rethrown.
                Throw ex1
            End Try

        End Try

    End Function

    ''' <summary>
    ''' Carries one property name, value and type for the bulk SetWord/SetExcelCustomProperties
    ''' calls. A new instance built with the empty constructor has PropertyType YesNo, because that
    ''' member is the enum's zero value.
    ''' </summary>
    Public Class CustomProperty
        Public Sub New()

        End Sub

        Public Sub New(propertyName As String,
                       propertyValue As Object,
                       propertyType As PropertyTypes)

            Me.PropertyName = propertyName
            Me.PropertyValue = propertyValue
            Me.PropertyType = propertyType
        End Sub

        Public Property PropertyName As String

        Public Property PropertyValue As Object

        Public Property PropertyType As PropertyTypes
    End Class

    ''' <summary>
    ''' Chooses which variant element SetWordCustomProperty writes and which runtime type the value
    ''' must have: YesNo needs Boolean, DateTime needs DateTime, NumberInteger needs Integer and
    ''' NumberDouble needs Double, while Text accepts any value.
    ''' </summary>
    Public Enum PropertyTypes
        YesNo
        Text
        DateTime
        NumberInteger
        NumberDouble
    End Enum
End Class
