''' <summary>
''' Members that the other halves of Extensibility call and none of them holds: the state of the attribute save (bu),
''' the older factory names of AttributeValue (Extensibility.2/.3) on the current model, and Attribute.toBoolean.
''' </summary>
Partial Public Class Extensibility

    Partial Private Class bu
        ''' <summary>Values being saved.</summary>
        Public od As List(Of AttributeValue)
        ''' <summary>Module name.</summary>
        Public oe As String
        ''' <summary>Table of the values (DL_Extensibility_Fields or the module's attribute table).</summary>
        Public [of] As String
        ''' <summary>User id.</summary>
        Public og As Integer
        ''' <summary>Values whose change goes to the history.</summary>
        Public oh As New List(Of AttributeValue)
    End Class

    Partial Public Class Attribute
        ''' <summary>"S", "1" and "True" (any case) are true.</summary>
        Public Function toBoolean(valor As String) As Boolean
            Return {"S", "1", "TRUE"}.Contains(BUtils.ACStr(valor).Trim().ToUpper())
        End Function
    End Class

    Partial Public Class AttributeValue

        ''' <summary>Date the value holds from (history of values).</summary>
        Property ValidOn As Date = Today

        Public Class AttributeValueCreator
            Property Id As Integer
            Property Name As String
            Property NameLegal As String
            Property Type As Attribute.enumType
            Property Mandatory As Boolean
            Property Order As Integer
            Property TemplateFile As String
            Property SQLLimitaLista As String
            Property Sort As String
            Property CodModulo As String
            Property ChaveTipo As String
            Property ValorDefault As String
            Property DisplayFormat As String
            Property EditFormat As String
            Property MaskFormat As String
            Property EditMask As String
            Property SQLValida As String
            Property Width As Integer
            Property MaxLength As Integer
            Property MaxOccurs As Integer
        End Class

        Public Shared Function CreateAttribute(c As AttributeValueCreator) As Attribute
            Dim a As New Attribute With {.Descricao = c.Name, .DescricaoExterna = c.NameLegal, .Type = c.Type, .Mandatory = c.Mandatory,
                .TemplateFicheiro = c.TemplateFile, .SQLLimitaLista = c.SQLLimitaLista, .ValorDefeito = c.ValorDefault, .SQLValida = c.SQLValida}
            a._CodAtributo = c.Id
            If Not String.IsNullOrEmpty(c.CodModulo) Then a.Modules.Add(New Attribute.[Module] With {.CodModulo = c.CodModulo, .Order = c.Order})
            Return a
        End Function

        ''' <summary>Value of the attribute; Nothing (or an empty Nullable) leaves it empty.</summary>
        Public Shared Function CreateValue(attribute As Attribute, Optional valor As Object = Nothing) As AttributeValue
            Return New AttributeValue(attribute) With {.Valor = If(valor Is Nothing, Nothing, CStr(valor))}
        End Function

        Public Shared Function CreateAttributeValue(attribute As Attribute, valor As Object) As AttributeValue
            Return CreateValue(attribute, valor)
        End Function

        ''' <summary>A mandatory value left empty is an error.</summary>
        Public Shared Function Validate(a As AttributeValue) As BError
            Dim err As New BError
            If a.HasError Then err.SetArgs(err.SetError(My.Resources.Messages.AtributoObrigatorio, BError.enumErrorType.Validate), a.Descricao, BError.enumArgType.Value)
            Return err
        End Function

        ''' <summary>Empties the stored value of a row (before the values sent are written over it).</summary>
        Public Shared Sub SetEmpty(row As DataRow, codAtributo As Integer)
            row(If(row.Table.Columns.Contains("Value"), "Value", "Valor")) = DBNull.Value
        End Sub

        ''' <summary>Writes the value into its row of the table (found by fieldKey), adding the row when there is none.</summary>
        Public Shared Sub CreateUpdate(table As DataTable, a As AttributeValue, err As BError, fieldKey As String)
            Dim row = table.Select($"{fieldKey}={a.CodAtributo}").FirstOrDefault()
            Dim nova = row Is Nothing
            If nova Then row = table.NewRow() : row(fieldKey) = a.CodAtributo
            Dim campos = If(table.Columns.Contains("Value"), {"Value", "ValueRtf"}, {"Valor", "ValorRtf"})
            row(campos(0)) = BUtils.ACNullableStr(a.Valor)
            If table.Columns.Contains(campos(1)) Then row(campos(1)) = BUtils.ACNullableStr(a.ValorRtf)
            If table.Columns.Contains("Sequencia") Then row("Sequencia") = a.Sequencia
            If nova Then table.Rows.Add(row)
        End Sub

    End Class

End Class
