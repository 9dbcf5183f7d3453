Imports System.Net
Imports System.Text
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json


Namespace ApiRequestHandling

''' <summary>
''' Wraps HTTP client operations to simplify API requests and responses. 
''' This class provides methods to perform common HTTP operations such as GET, POST, PUT, PATCH, and DELETE
''' while handling authorization and content serialization internally.
''' </summary>
''' <typeparam name="T">The type of the data being serialized/deserialized and sent/received in requests and responses.</typeparam>
Public Class HttpClientWrapper(Of T As Class)

#Region "Costructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="HttpClientWrapper(Of T)"/> class.
    ''' </summary>
    ''' <param name="baseUrl">The base URL for the API requests.</param>
    ''' <param name="token">The authorization token for the API requests.</param>
    Public Sub New(ByVal baseUrl As String,
                   ByVal token As String)
        ' Both values are stored without checks and reused unchanged for every request from this
        ' instance.
        _BaseUrl = baseUrl
        _Token = token
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly Property _BaseUrl As String

    Private ReadOnly Property _Token As String

#End Region

#Region "Methods"

#Region "Get"


    ''' <summary>
    ''' Sends an HTTP GET request to the specified URL and retrieves the response as an object of type <typeparamref name="T"/>.
    ''' </summary>
    ''' <param name="url">The URL of the API endpoint.</param>
    ''' <returns>
    ''' An <see cref="HttpApiResponse(Of T)"/> containing the response status, data, or an error message.
    ''' </returns>
    Public Function [Get](ByVal url As String) As HttpApiResponse(Of T)

        Dim _res_api As New HttpApiResponse(Of T)

        ' Each call creates and disposes its own client, so no headers or connections are shared
        ' between calls.
        Using _httpClient As New HttpClient
            ' The token is sent exactly as given, so any scheme prefix such as "Bearer " must
            ' already be part of it.
            _httpClient.DefaultRequestHeaders.Add("Authorization", _Token)
            _httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            ' Blocking on .Result ties up the calling thread until the reply arrives, and a
            ' transport failure surfaces as an AggregateException rather than as a response.
            Dim _response As HttpResponseMessage = _httpClient.GetAsync(New Uri($"{_BaseUrl}{url}")).Result

            If _response IsNot Nothing Then

                _res_api.StatusCode = _response.StatusCode

                ' The body must be read inside the Using block, before the client is disposed.
                Dim _msg As String = _response.Content.ReadAsStringAsync.Result
                If _response.IsSuccessStatusCode Then
                    _res_api.Data = JsonConvert.DeserializeObject(Of T)(_msg)
                    _res_api.Errors = New GalveTor.Shared.Libraries.BError.ErrorMessage With {.HasErrors = False}
                Else
                    ' A body that is not JSON is kept as text with the status; an empty body
                    ' leaves Errors as Nothing.
                    Try
                        _res_api.Errors = JsonConvert.DeserializeObject(Of GalveTor.Shared.Libraries.BError.ErrorMessage)(_msg)
                    Catch ex As JsonException
                        _res_api.Errors = New GalveTor.Shared.Libraries.BError.ErrorMessage With {.HasErrors = True, .Errors = _response.StatusCode.ToString() & _msg}
                    End Try
                End If

            End If

        End Using

        ' If no response was set, the caller gets StatusCode 0 with Errors and Data both Nothing.
        Return _res_api

    End Function

#End Region

#Region "Post"

    ''' <summary>
    ''' Sends an HTTP POST request to the specified URL with the provided object as the payload.
    ''' </summary>
    ''' <param name="url">The URL of the API endpoint.</param>
    ''' <param name="postObject">The object to send in the POST request.</param>
    ''' <returns>
    ''' An <see cref="HttpApiResponse(Of T)"/> containing the response status, data, or an error message.
    ''' </returns>
    Public Function Post(ByVal url As String,
                         ByVal postObject As T) As HttpApiResponse(Of T)

        Dim _res_api As New HttpApiResponse(Of T)

        Using _httpClient As New HttpClient
            _httpClient.DefaultRequestHeaders.Add("Authorization", _Token)
            _httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            ' Indented output only adds whitespace, and Put sends the same JSON compactly.
            Dim jsonOrg As String = JsonConvert.SerializeObject(postObject, Formatting.Indented)

            Dim _data As New StringContent(jsonOrg, Encoding.UTF8, "application/json")
            Dim _response As HttpResponseMessage = _httpClient.PostAsync(New Uri($"{_BaseUrl}{url}"), _data).Result

            If _response IsNot Nothing Then
                ' The helper always builds a fresh result, replacing the one created above.
                _res_api = ResponseResult(_response)
            End If

        End Using

        Return _res_api

    End Function

#End Region

#Region "Put"

    ''' <summary>
    ''' Sends an HTTP PUT request to the specified URL with the provided object as the payload.
    ''' </summary>
    ''' <param name="url">The URL of the API endpoint.</param>
    ''' <param name="putObject">The object to send in the PUT request.</param>
    ''' <returns>
    ''' An <see cref="HttpApiResponse(Of T)"/> containing the response status, data, or an error message.
    ''' </returns>
    Public Function Put(ByVal url As String,
                        ByVal putObject As T) As HttpApiResponse(Of T)

        Dim _res_api As New HttpApiResponse(Of T)

        Using _httpClient As New HttpClient
            _httpClient.DefaultRequestHeaders.Add("Authorization", _Token)
            _httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            Dim jsonOrg As String = JsonConvert.SerializeObject(putObject)

            Dim _data As New StringContent(jsonOrg, Encoding.UTF8, "application/json")
            Dim _response As HttpResponseMessage = _httpClient.PutAsync(New Uri($"{_BaseUrl}{url}"), _data).Result

            If _response IsNot Nothing Then
                _res_api = ResponseResult(_response)
            End If

        End Using

        Return _res_api

    End Function

#End Region

#Region "Patch"

    ''' <summary>
    ''' Sends an HTTP PATCH request to the specified URL with the provided object as the payload.
    ''' </summary>
    ''' <param name="url">The URL of the API endpoint.</param>
    ''' <param name="patchObject">The object to send in the PATCH request.</param>
    ''' <returns>
    ''' An <see cref="HttpApiResponse(Of T)"/> containing the response status, data, or an error message.
    ''' </returns>
    Public Function Patch(ByVal url As String,
                          ByVal patchObject As T) As HttpApiResponse(Of T)
        Dim _res_api As New HttpApiResponse(Of T)

        Using _httpClient As New HttpClient
            _httpClient.DefaultRequestHeaders.Add("Authorization", _Token)
            _httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            ' Create the request message for PATCH
            Dim _requestMessage As New HttpRequestMessage(New HttpMethod("PATCH"), New Uri($"{_BaseUrl}{url}"))

            ' Serialize the patch object to JSON
            Dim jsonOrg As String = JsonConvert.SerializeObject(patchObject, Formatting.Indented)
            ' HttpClient on .NET Framework 4.8 has no PatchAsync, so the PATCH message is built by
            ' hand and sent through SendAsync.
            _requestMessage.Content = New StringContent(jsonOrg, Encoding.UTF8, "application/json")

            ' Send the PATCH request
            Dim _response As HttpResponseMessage = _httpClient.SendAsync(_requestMessage).Result

            If _response IsNot Nothing Then
                _res_api = ResponseResult(_response)
            End If
        End Using

        Return _res_api
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Sends an HTTP DELETE request to the specified URL.
    ''' </summary>
    ''' <param name="url">The URL of the API endpoint.</param>
    ''' <returns>
    ''' An <see cref="HttpApiResponse(Of T)"/> containing the response status, data, or an error message.
    ''' </returns>
    Public Function Delete(ByVal url As String) As HttpApiResponse(Of T)
        Dim _res_api As New HttpApiResponse(Of T)

        Using _httpClient As New HttpClient
            _httpClient.DefaultRequestHeaders.Add("Authorization", _Token)
            _httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            Dim _response As HttpResponseMessage = _httpClient.DeleteAsync(New Uri($"{_BaseUrl}{url}")).Result

            If _response IsNot Nothing Then
                _res_api = ResponseResult(_response)
            End If

        End Using

        Return _res_api

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Processes the HTTP response message and returns a structured <see cref="HttpApiResponse(Of T)"/> object.
    ''' </summary>
    ''' <param name="httpResponse">The <see cref="HttpResponseMessage"/> from the API call.</param>
    ''' <returns>
    ''' An <see cref="HttpApiResponse(Of T)"/> containing the response status or an error message.
    ''' </returns>
    Private Overloads Shared Function ResponseResult(ByVal httpResponse As HttpResponseMessage) As HttpApiResponse(Of T)
        Dim _res_api As New HttpApiResponse(Of T)

        ' StatusCode is set first, so it is available even when parsing the body throws.
        _res_api.StatusCode = httpResponse.StatusCode

        Dim _msg As String = httpResponse.Content.ReadAsStringAsync.Result

        Select Case httpResponse.StatusCode

            ' OK and Created are read the same way as BadRequest, so on success the body is parsed
            ' as an error message and Data stays Nothing for Post, Put, Patch and Delete.
            Case HttpStatusCode.OK, HttpStatusCode.Created,
                HttpStatusCode.BadRequest
                ' A body that is not JSON is kept as text with the status, as in Get.
                Try
                    _res_api.Errors = JsonConvert.DeserializeObject(Of GalveTor.Shared.Libraries.BError.ErrorMessage)(_msg)
                Catch ex As JsonException
                    _res_api.Errors = New GalveTor.Shared.Libraries.BError.ErrorMessage With {.HasErrors = Not httpResponse.IsSuccessStatusCode, .Errors = httpResponse.StatusCode.ToString() & _msg}
                End Try
            Case HttpStatusCode.NoContent, HttpStatusCode.Accepted
                _res_api.Errors = New GalveTor.Shared.Libraries.BError.ErrorMessage With {.HasErrors = False}
            Case Else
                ' The status name and body are joined with no separator, so NotFound with body
                ' "{}" gives "NotFound{}".
                _res_api.Errors = New GalveTor.Shared.Libraries.BError.ErrorMessage With {.HasErrors = True, .Errors = httpResponse.StatusCode.ToString() & _msg}
        End Select

        Return _res_api

    End Function

#End Region

#End Region

End Class

End Namespace
