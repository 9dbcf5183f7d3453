' Defines the four uncertainty decision rules used in conformity assessment, each as a numeric id
' with a Portuguese label. An enum mirrors those ids, and a converter maps an integer id to it.
Namespace UncertaintyDecisionRules.Services
    Public Class UncertaintyDecisionRulesService

        ''' <summary>
        ''' Builds a new list on each call; ids 1 to 4 match the enum values below.
        ''' </summary>
        Public Shared Function GetUncertaintyDecisionRules() As List(Of Helpers.NumericHelper)
            Return New List(Of Helpers.NumericHelper) From {
                New Helpers.NumericHelper(1, "Incerteza não será considerada na avaliação da conformidade"),
                New Helpers.NumericHelper(2, "Incerteza será considerada de modo a minimizar o risco do consumidor"),
                New Helpers.NumericHelper(3, "Incerteza será considerada de modo a minimizar o risco do produtor"),
                New Helpers.NumericHelper(4, "Não definida")
            }
        End Function

        Public Enum UncertaintyDecisionRules
            NaoConsiderada = 1
            ConsideradaMinimizadaConsumidor = 2
            ConsideradaMinimizadaProdutor = 3
            NaoDefinida = 4
        End Enum

        ''' <summary>
        ''' Any value outside 1 to 4 reaches the end without a Return, so Visual Basic returns the
        ''' enum's default, 0, which is not a named member.
        ''' </summary>
        Public Shared Function GetUncertaintyDecisionRule(value As Integer) As UncertaintyDecisionRules
            Select Case value
                Case 1 : Return UncertaintyDecisionRules.NaoConsiderada
                Case 2 : Return UncertaintyDecisionRules.ConsideradaMinimizadaConsumidor
                Case 3 : Return UncertaintyDecisionRules.ConsideradaMinimizadaProdutor
                Case 4 : Return UncertaintyDecisionRules.NaoDefinida
            End Select
        End Function

    End Class
End Namespace
