''' <summary>
''' Members that the other halves of Extensibility call and none of them holds: the state of the attribute save (AttributeValuesSave),
''' the older factory name of AttributeValue (Extensibility.AttributesValues.vb) on the current model, and Attribute.toBoolean.
''' </summary>
Partial Public Class Extensibility

    Partial Private Class AttributeValuesSave
        ''' <summary>Values being saved.</summary>
        Public Values As List(Of AttributeValue)
        ''' <summary>Module name.</summary>
        Public ModuleName As String
        ''' <summary>Table of the values (DL_Extensibility_Fields or the module's attribute table).</summary>
        Public ValuesTableName As String
        ''' <summary>User id.</summary>
        Public UserId As Integer
        ''' <summary>Values whose change goes to the history.</summary>
        Public ChangedValues As New List(Of AttributeValue)
    End Class

    Partial Public Class Attribute
        ''' <summary>"S", "1" and "True" (any case) are true.</summary>
        Public Function toBoolean(valor As String) As Boolean
            Return {"S", "1", "TRUE"}.Contains(BUtils.ACStr(valor).Trim().ToUpper())
        End Function
    End Class

    Partial Public Class AttributeValue

        ''' <summary>Value of the attribute; Nothing (or an empty Nullable) leaves it empty.</summary>
        Public Shared Function CreateValue(attribute As Attribute, Optional valor As Object = Nothing) As AttributeValue
            Return New AttributeValue(attribute) With {.Valor = If(valor Is Nothing, Nothing, CStr(valor))}
        End Function

    End Class

End Class
