''' <summary>
''' A named value with its .NET type, serialized by Newtonsoft.Json under the short names N, V and
''' T. Type itself is not serialized. KeyType maps it to and from the five-member EnumType, so
''' deserializing T restores Type. Any other type, including Nothing, maps to String, so a Long key
''' comes back typed as String. Name starts as an empty string. GetKeys renders a list as bracketed
''' name:value pairs joined by pipes, so keys Id=5 and Cod="A" give "[Id:5]|[Cod:A]".
''' </summary>
Public Class Key

    Public Sub New()
        Me.Name = String.Empty
    End Sub

    <Newtonsoft.Json.JsonProperty(PropertyName:="N")> _
    Public Property Name() As String
    <Newtonsoft.Json.JsonProperty(PropertyName:="V")> _
    Public Property Value() As Object

    <Newtonsoft.Json.JsonIgnore()> _
    Public Property Type() As Type

    Public Enum EnumType
        [String] = 1
        [Integer] = 2
        [Decimal] = 3
        [DateTime] = 4
        [Boolean] = 5
    End Enum
    <Newtonsoft.Json.JsonProperty(PropertyName:="T")> _
    Public Property KeyType() As EnumType
        Get
            Select Case Me.Type
                Case GetType(String)
                    Return EnumType.String
                Case GetType(Integer)
                    Return EnumType.Integer
                Case GetType(Decimal)
                    Return EnumType.Decimal
                Case GetType(DateTime)
                    Return EnumType.DateTime
                Case GetType(Boolean)
                    Return EnumType.Boolean
                Case Else
                    Return EnumType.String
            End Select
        End Get
        Set(ByVal value As EnumType)
            Select Case value
                Case EnumType.String
                    Type = GetType(String)
                Case EnumType.Integer
                    Type = GetType(Integer)
                Case EnumType.Decimal
                    Type = GetType(Decimal)
                Case EnumType.DateTime
                    Type = GetType(DateTime)
                Case EnumType.Boolean
                    Type = GetType(Boolean)
                Case Else
                    Type = GetType(String)
            End Select
        End Set
    End Property

    Public Shared Function GetKeys(ByVal Keys As List(Of Key)) As String
        Return String.Join("|", Keys.Select(Function(k) String.Format("[{0}:{1}]", k.Name, k.Value)))
    End Function

End Class
