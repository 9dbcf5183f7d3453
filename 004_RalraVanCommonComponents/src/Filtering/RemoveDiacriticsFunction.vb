Imports System.Globalization
Imports System.Text

Namespace Global.DxSample.Filtering

    ''' <summary>
    ''' Filter function RemoveDiacritics(text): the text without accents ("Ação" gives "Acao"), so that the grids'
    ''' searches match words typed with or without them. Nothing gives Nothing.
    ''' </summary>
    Public Class RemoveDiacriticsFunction
        Implements DevExpress.Data.Filtering.ICustomFunctionOperator

        Public ReadOnly Property Name As String Implements DevExpress.Data.Filtering.ICustomFunctionOperator.Name
            Get
                Return "RemoveDiacritics"
            End Get
        End Property

        Public Function Evaluate(ParamArray operands() As Object) As Object Implements DevExpress.Data.Filtering.ICustomFunctionOperator.Evaluate
            ' A missing, Nothing or DBNull first operand returns Nothing rather than an empty
            ' string, so the filter comparison sees a null value.
            If operands Is Nothing OrElse operands.Length = 0 OrElse operands(0) Is Nothing OrElse IsDBNull(operands(0)) Then Return Nothing
            ' FormD splits each accented letter into its base letter plus combining marks, so "ç"
            ' becomes "c" followed by a cedilla mark.
            Dim decomposto = operands(0).ToString().Normalize(NormalizationForm.FormD)
            Dim semAcentos As New StringBuilder(decomposto.Length)
            For Each c In decomposto
                ' Only NonSpacingMark characters are dropped, so base letters, digits and
                ' punctuation all remain.
                If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then semAcentos.Append(c)
            Next
            ' FormC recomposes whatever combined sequences are left after the marks are removed.
            Return semAcentos.ToString().Normalize(NormalizationForm.FormC)
        End Function

        Public Function ResultType(ParamArray operands() As Type) As Type Implements DevExpress.Data.Filtering.ICustomFunctionOperator.ResultType
            ' String is reported whatever the operand types are, matching what Evaluate returns.
            Return GetType(String)
        End Function

    End Class

End Namespace
