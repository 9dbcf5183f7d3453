Namespace Interfaces.Reporting
    ''' <summary>
    ''' !!!IMPORTANTE!!! - Pode provocar SQLInjection >>> A entrada de dados do cliente deve ficar a responsabilidade de quem implementa (SET, depois GET)
    ''' </summary>
    Public Interface IPrintable
        ''' <summary>
        ''' No member is 0, so an uninitialised Mode matches neither Preview nor Print.
        ''' </summary>
        Enum Mode
            Preview = 1
            Print = 2
        End Enum

        Function GetPrintDataSource(ControlParam As String, mode As Mode) As Object
    End Interface
End Namespace
