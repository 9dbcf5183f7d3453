' Declares a contract for two record groups, EntCli and ColabFunc, each with a call returning a
' DataSet, one returning an XML schema string, and create, delete and update operations. Each
' operation has two overloads, one taking a DataSet and one taking an XML string, both with a
' connection string. The ByRef parameters let an implementation replace the caller's DataSet or
' string as well as return a result. UserId is a settable property.
Imports System.Data

Public Interface ILanletiaTableIntegrator

    Function AMBGetDataSetEntCli() As DataSet
    Function AMBGetXMLSchemaEntCli() As String

    Function AMBCreateEntCli(ByVal StConn As String, ByRef DS As DataSet) As DataSet
    Function AMBCreateEntCli(ByVal StConn As String, ByRef XMLString As String) As String

    Function AMBDeleteEntCli(ByVal StConn As String, ByRef DS As DataSet) As DataSet
    Function AMBDeleteEntCli(ByVal StConn As String, ByRef XMLString As String) As String

    Function AMBUpdateEntCli(ByVal StConn As String, ByRef DS As DataSet) As DataSet
    Function AMBUpdateEntCli(ByVal StConn As String, ByRef XMLString As String) As String

    Function AMBGetDataSetColabFunc() As DataSet
    Function AMBGetXMLSchemaColabFunc() As String

    Function AMBCreateColabFunc(ByVal StConn As String, ByRef DS As DataSet) As DataSet
    Function AMBCreateColabFunc(ByVal StConn As String, ByRef XMLString As String) As String

    Function AMBDeleteColabFunc(ByVal StConn As String, ByRef DS As DataSet) As DataSet
    Function AMBDeleteColabFunc(ByVal StConn As String, ByRef XMLString As String) As String

    Function AMBUpdateColabFunc(ByVal StConn As String, ByRef DS As DataSet) As DataSet
    Function AMBUpdateColabFunc(ByVal StConn As String, ByRef XMLString As String) As String

    Property UserId As Integer
End Interface
