' Declares the contract for a report controller. It holds report definitions (listagens); creates,
' edits, previews and prints reports; exports them as PDF, TXT, Word, Excel or HTML files; and
' builds the DataSet a report reads. Most methods take the same inputs: a report id, key
' parameters, a data source, base variables and a dictionary storage.
Namespace Interfaces.Reporting
Public Interface IReportController
    ''' <summary>
    ''' The explicit values keep Windows at 0 and Web at 1, so reordering the members does not
    ''' change the integer each one converts to.
    ''' </summary>
    Enum ControllerType
        Windows = 0
        Web = 1
    End Enum

    ''' <summary>
    ''' Handlers receive no arguments, so they must read any state they need from the controller.
    ''' </summary>
    Event FimEdicaoListagemEvent()

    ''' <summary>
    ''' GetReportDataSource and GetParControlo take their own listagens argument and do not read
    ''' this property.
    ''' </summary>
    Property Listagens as IEnumerable(Of IListagem)
    Sub RefreshListagens()

    ''' <summary>
    ''' All three parameters are ByRef, so an implementation can write back to the caller's
    ''' variables. Passing a literal sends a temporary, and the written value is lost.
    ''' </summary>
    Function CreateReport(ByRef usaDirEmpresa As Boolean, ByRef dirEspecific As String, byRef  filepath as String) As BError
    Function EditReport(ByVal reportId As Integer, ByVal schema As String, ByVal params As List(Of Key)) As BError
    ''' <summary>
    ''' A literal Nothing as the fourth argument binds here and not to the Object overload, because
    ''' IReportBaseVariables is the more specific type.
    ''' </summary>
    Function EditReport(ByVal reportId As Integer, ByVal schema As String, ByVal params As List(Of Key), ByVal baseVariables As IReportBaseVariables) As BError
    Function EditReport(ByVal reportId As Integer, ByVal schema As String, ByVal params As List(Of Key), ByVal dataSource As Object) As BError
    Function EditReport(ByVal reportId As Integer, ByVal schema As String, ByVal params As List(Of Key), ByVal dataSource As Object, ByVal baseVariables As IReportBaseVariables) As BError
    Function PDF(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    ''' <summary>
    ''' This overload takes a list of key lists. A bare Nothing for params fits neither PDF overload
    ''' more specifically, so callers need a typed value. The Word, Excel and Html pairs below
    ''' behave the same way.
    ''' </summary>
    Function PDF(ByVal reportId As Integer, ByVal params As List(Of List(Of Key)), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function TXT(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function PreviewReport(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal dataSource As Object, ByVal dictionaryStorage As IDictionaryStorage) As BError
    ''' <summary>
    ''' numberOfCopies is a plain Integer, so the contract itself does not rule out zero or negative
    ''' values.
    ''' </summary>
    Function PreviewReport(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal dataSource As Object, ByVal printerName As String, ByVal numberOfCopies As Integer, ByVal dictionaryStorage As IDictionaryStorage) As BError
    Function PreviewReport(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal dataSource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As BError
    Function PreviewReport(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal dataSource As Object, ByVal printerName As String, ByVal numberOfCopies As Integer, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As BError
    Function PrintReport(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal datasource As Object, ByVal printerName As String, ByVal numberOfCopies As Integer, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As BError

    Function Word(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function Word(ByVal reportId As Integer, ByVal params As List(Of List(Of Key)), ByVal dataSource as Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function Excel(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function Excel(ByVal reportId As Integer, ByVal params As List(Of List(Of Key)), ByVal dataSource as Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function Html(ByVal reportId As Integer, ByVal params As List(Of Key), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile
    Function Html(ByVal reportId As Integer, ByVal params As List(Of List(Of Key)), ByVal datasource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As IFile

    Function GetReportDataSource(ByVal connectionString As String, ByVal listagens As IEnumerable(Of IListagem), ByVal reportId As Integer, ByVal keys As List(Of Key), ByVal dataSource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As System.Data.DataSet
    ''' <summary>
    ''' This overload works inside a SqlTransaction the caller owns, so committing or rolling it
    ''' back stays with the caller.
    ''' </summary>
    Function GetReportDataSource(ByVal transacao As Microsoft.Data.SqlClient.SqlTransaction, ByVal listagens As IEnumerable(Of IListagem), ByVal reportId As Integer, ByVal keys As List(Of Key), ByVal dataSource As Object, ByVal baseVariables As IReportBaseVariables, ByVal dictionaryStorage As IDictionaryStorage) As System.Data.DataSet
    Function GetReportType(ByVal filePath As String) As IListagem.ReportType
    ''' <summary>
    ''' posicaoMenu defaults to Nothing, so implementations must handle a missing value.
    ''' </summary>
    Function GetParControlo(ByVal listagens As IEnumerable(Of IListagem), ByVal moduloId As Integer, ByVal parEntrada As String, Optional ByVal posicaoMenu As Integer? = Nothing) As String
    Function GetBaseVarsAsKeys(ByVal baseVars As IReportBaseVariables) As List(Of Key)
    ''' <summary>
    ''' reportId is nullable, so translation can be requested without a report id.
    ''' </summary>
    Sub Translate(reportType as IListagem.ReportType, byval reportObject AS object, byval reportId as integer?, byval dictionaryStorage As IDictionaryStorage)
End Interface
End Namespace
