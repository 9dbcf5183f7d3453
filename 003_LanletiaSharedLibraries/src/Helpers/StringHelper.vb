Imports System

Namespace Helpers

    Public Class StringHelper

        Public Sub New()
            'Nothing to do here at the moment.
        End Sub

        ''' <summary>
        ''' Stores both values exactly as given, with no checks; the parameterless constructor
        ''' leaves both the String Identifier and Description at Nothing.
        ''' </summary>
        Public Sub New(ByVal identifier As String, ByVal description As String)
            Me.Identifier = identifier
            Me.Description = description
        End Sub

        Public Property Identifier As String
        Public Property Description As String

    End Class

End Namespace
