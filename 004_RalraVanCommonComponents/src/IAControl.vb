''' <summary>
'''  Interface that defines status to integrate Lanletia DOC module.
''' </summary>
Public Interface IAControl
    ''' <summary>
    '''     Implements the value ownership to control the vinculation of a ABPerson.
    ''' </summary>
    Property Value As Object

    ''' <summary>
    '''     Determines a status that controls the action,
    ''' status: True to enabled, false to disabled.
    ''' </summary>
    Property State As Boolean
End Interface
