Imports System.Globalization
Imports System.Threading

Public Class BErrorTests

    <Fact>
    Public Sub ValidationMessages_CarryTheirArguments()
        ' A new BError per test, because the messages of every call made on one instance build up
        ' in it.
        Dim err As New BError()

        err.ValidateCampoObrigatorio("Nome", "", "")
        err.ValidateNumber("Idade", 12, 1, 10, hasMin:=True, hasMax:=True)

        Assert.True(err.HasErrors())
        ' Messages appear in call order: the missing Nome first, then Idade, where 12 lies above
        ' 10 with both bounds on.
        Assert.Equal({"O campo Nome é obrigatório.", "O campo Idade tem de estar entre 1 e 10."}, err.GetErrorsAsList().ToArray())
    End Sub

    <Fact>
    Public Sub NumberWithinBounds_AndSuccess_AreNotErrors()
        Dim err As New BError()

        ' A False result means the value passed, here 5 within 1..10.
        Assert.False(err.ValidateNumber("Idade", 5, 1, 10, hasMin:=True, hasMax:=True))
        ' A success goes under its own type: HasErrors ignores it, and only the Success filter
        ' returns its text with "12" filled in.
        err.SetSuccess(BError.enumOperSuccess.CreatedRecord, "12")

        Assert.False(err.HasErrors())
        Assert.Equal({"Registo criado com sucesso: 12."}, err.GetErrorsAsList(BError.enumErrorType.Success).ToArray())
    End Sub

    <Fact>
    Public Sub ValidaContrib_ChecksTheCheckDigit()
        Dim err As New BError()

        Assert.True(err.ValidaContrib("NIF", "123456789"))
        Assert.False(err.ValidaContrib("NIF", "123456788"))
        Assert.False(err.ValidaContrib("NIF", "323456789"))
        ' Only the two failing numbers recorded a message; the valid one added none.
        Assert.Equal(2, err.GetErrorsAsList().Count)
    End Sub

    <Fact>
    Public Sub SystemError_IsShownAsTheInternalErrorMessage()
        Dim err As New BError(New InvalidOperationException("detalhe técnico"))

        Assert.True(err.HasErrors())
        ' The exception's own text is kept out of the message list.
        Assert.Equal({"Ocorreu um erro interno. Contacte o administrador do sistema."}, err.GetErrorsAsList().ToArray())
    End Sub

End Class
