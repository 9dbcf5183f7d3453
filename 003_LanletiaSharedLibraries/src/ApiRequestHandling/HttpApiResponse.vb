Imports System.Net

Namespace ApiRequestHandling


''' <summary>
''' Represents a generic response structure for HTTP API calls.
''' </summary>
''' <typeparam name="T">
''' The type of the data contained in the response. This allows the response to carry
''' various types of data, depending on the API call.
''' </typeparam>
Public Class HttpApiResponse(Of T)

#Region "Propeties"

    ''' <summary>
    ''' Gets or sets the HTTP status code returned by the API.
    ''' </summary>
    Public Property StatusCode As HttpStatusCode

    ''' <summary>
    ''' Gets or sets the error message, if any, returned by the API.
    ''' </summary>
    Public Property Errors As Lanletia.GalveTor.Shared.Libraries.BError.ErrorMessage
    ''' <summary>
    ''' Gets or sets the data returned by the API. The type of this data is specified by the generic type  <typeparamref name="T"/>.
    ''' </summary>
    Public Property Data As T

#End Region

End Class
End Namespace
