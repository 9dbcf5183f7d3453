Namespace Interfaces
''' <summary>
''' Contract only: the interface holds no state, so each implementing class keeps its own connection
''' string, current user, position and list behind these properties.
''' </summary>
Public Interface INavigation
    Property StConnection As String
    Property UtilizadorActual As Integer
    Property Visible As Boolean
    Property MdiParent As System.Windows.Forms.Form
    Sub NextNav()
    Sub PreviousNav()
    Sub SendToBack()
    Sub Close()
    Sub CarregaNavegacaoFlowChart(ByVal workFlowData As String)
    Sub CarregaNavegacaoTile(ByVal conString As String, ByVal toString As String)
    ''' <summary>
    ''' Takes an Integer external document identifier; storing or using it is left to each
    ''' implementer.
    ''' </summary>
    Sub SetIDDocumentoExterno(ByVal docExtId As Integer)

    ''' <summary>
    ''' Nested, so callers write INavigation.enumTipoNav; Manual is 0, Tiles 1.
    ''' </summary>
    Enum enumTipoNav
        Manual
        Tiles
    End Enum

    Property NavegacaoActual As String
    Property A As ArrayList
    Property PosActual As Integer
End Interface
End Namespace
