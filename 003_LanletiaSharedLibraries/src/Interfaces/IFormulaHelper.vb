' Initialises a formula helper, shows a formula, and evaluates one against attribute values to a
' string.
Namespace Interfaces
    Public Interface IFormulaHelper

        ''' <summary>
        ''' Extra elements and SQL parameters arrive as callbacks, so their lists are built only
        ''' when invoked, not fixed at this call.
        ''' </summary>
        Sub Initialize(conexao As String,
                       utilizadorId As Integer,
                       separadorDecimal As String,
                       funcaoObterElementosAdicionais As Func(Of List(Of ElementoFormula)),
                       funcaoObterParametrosAmbSql As Func(Of List(Of ParametroAmbSql)))

        Sub VerFormula(formula As String)
        Function ExecutarFormula(formulaResCalc As String, atributosValores As List(Of Extensibility.AttributeValue)) As String


    End Interface
End Namespace
