''' <summary>
''' SQL pieces shared by the data classes.
''' </summary>
Public Module Comum

    ''' <summary>
    ''' Select-list column (with its leading comma) giving the translation of a column into the culture in @Cultura
    ''' (AMS_Descricao_Lingua, by record key, module and attribute), or the column itself where there is none or
    ''' no culture is given. The caller adds the @Cultura parameter.
    ''' </summary>
    Public Function GetConsultaTraducao(colunaChave As String, coluna As String, aliasColuna As String, modulo As String, atributo As String, cultura As String) As String
        If String.IsNullOrEmpty(cultura) Then Return $" ,{coluna} as {aliasColuna} "
        Return $" ,isnull((select top 1 DescricaoTxt from AMS_Descricao_Lingua where CodRegisto = {colunaChave} and Modulo = '{modulo}' and Atributo = '{atributo}' and CodLingua = @Cultura), {coluna}) as {aliasColuna} "
    End Function

End Module
