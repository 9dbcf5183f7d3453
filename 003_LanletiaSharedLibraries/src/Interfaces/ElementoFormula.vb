''' <summary>
''' An extra element that a formula may use (IFormulaHelper): its name and value.
''' </summary>
Public Class ElementoFormula
    Public Property Nome As String
    Public Property Valor As Object
End Class

''' <summary>
''' A parameter of the SQL that a formula runs (IFormulaHelper): its name and value.
''' </summary>
Public Class ParametroAmbSql
    Public Property Nome As String
    Public Property Valor As Object
End Class
