' Two lookup-helper variants, one built on StringHelper and one on NumericHelper, each add the
' same AmbColumnCheckBox flag. Here the flag is only stored and returned.
Imports Lanletia.Shared.Libraries.Helpers

Namespace Extensions
    Public Class StringHelperSearchLookUp
        Inherits StringHelper
        Public Sub New()
            ' Starts the flag off, so a caller must set it to True explicitly.
            _AmbColumnCheckBox = False
        End Sub

        Private _AmbColumnCheckBox As Boolean

        Public Property AmbColumnCheckBox As Boolean
            Get
                Return _AmbColumnCheckBox
            End Get
            Set(value As Boolean)
                _AmbColumnCheckBox = value
            End Set
        End Property
    End Class

    Public Class NumericHelperSearchLookUp
        Inherits NumericHelper
        Public Sub New()
            _AmbColumnCheckBox = False
        End Sub

        Private _AmbColumnCheckBox As Boolean

        Public Property AmbColumnCheckBox As Boolean
            Get
                Return _AmbColumnCheckBox
            End Get
            Set(value As Boolean)
                _AmbColumnCheckBox = value
            End Set
        End Property
    End Class
End Namespace
