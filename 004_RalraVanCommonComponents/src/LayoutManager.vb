' Persists, reads and deletes one user's saved state for a named control under a menu entry, in
' the table b_MultiSelectDropDownStates. Every data method follows the same steps: reset a
' parameter array through DBHelper, add the entry id, user id and control name, then run SQL that
' filters on those three keys. Gravar_Layout writes a row, GetXML and GetXMLGrid read it back
' whole or as binary only, and Limpar_Layout removes it. GetResourceMsg supplies the confirmation
' text shown after a save or a reset.
Option Strict Off

Imports System.Text
Imports System.Data.SqlClient
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.Data.Helpers
Imports DevExpress.XtraGrid.Views.Grid

Imports DevExpress.XtraTreeList

Public Class DropDownLayoutManager

#Region "Enumerados"

  ''' <summary>
  ''' Selects which confirmation message GetResourceMsg returns.
  ''' </summary>
  Public Enum enumMsgType
    SaveLayout
    ResetLayout
  End Enum


#End Region


#Region "Métodos Públicos"

  Public Shared Sub Gravar_Layout(ByVal conexao As String,
                                  ByVal idEntradaMenu As String,
                                  ByVal idUtilizador As Integer,
                                  ByVal controlo As String,
                                  ByVal xml As Byte(),
                                  Optional XMLString As String = "")

    Dim oHelper As DBHelper
    Dim args As Object()
    ' Clears the array before the parameters are added, so the SELECT and the later INSERT or
    ' UPDATE share the same five parameters.
    oHelper.LimpaParametros(args)

    oHelper.AdicionaParametros(args, "@EntradaID", SqlDbType.VarChar, idEntradaMenu)
    oHelper.AdicionaParametros(args, "@UtilizadorID", SqlDbType.Int, idUtilizador)
    oHelper.AdicionaParametros(args, "@Controlo", SqlDbType.VarChar, controlo)
    ' When XMLString is omitted, the XML column is written as an empty string, on both insert and
    ' update.
    oHelper.AdicionaParametros(args, "@XML", SqlDbType.VarChar, XMLString)
    oHelper.AdicionaParametros(args, "@XMLGrid", SqlDbType.VarBinary, xml)

    Dim sql As New StringBuilder
    sql.AppendLine(" SELECT ")
    sql.AppendLine("  COUNT(*) ")
    sql.AppendLine(" FROM b_MultiSelectDropDownStates ")
    sql.AppendLine(" WHERE EntradaId = @EntradaID ")
    sql.AppendLine(" AND Utilizador = @UtilizadorID ")
    ' LIKE makes the control name a pattern, so wildcard characters in controlo can match several
    ' rows.
    sql.AppendLine(" AND NomeControlo LIKE @Controlo ")

    ' Upsert by counting first: a count of 0 inserts a new row, while a count of 1 or more updates
    ' every row that matches.
    If CInt(oHelper.ExecuteScalar(conexao, sql.ToString, args)) = 0 Then

      'Insert
      sql = New StringBuilder
      sql.AppendLine(" INSERT INTO [dbo].[b_MultiSelectDropDownStates] (EntradaId, Utilizador, NomeControlo, XML, XMLGrid) ")
      sql.AppendLine("   VALUES (@EntradaID, @UtilizadorID, @Controlo, @XML, @XMLGrid) ")

      oHelper.ExecuteUpdate(conexao, sql.ToString, args)

    Else

      'Update
      sql = New StringBuilder
      sql.AppendLine(" UPDATE [dbo].[b_MultiSelectDropDownStates] ")
      ' Both payload columns are overwritten together, so an update without XMLString also
      ' replaces any existing XML with an empty string.
      sql.AppendLine("  SET XMLGrid = @XMLGrid ")
      sql.AppendLine("  ,XML = @XML ")
      sql.AppendLine(" WHERE EntradaId = @EntradaID ")
      sql.AppendLine(" AND Utilizador = @UtilizadorID ")
      sql.AppendLine(" AND NomeControlo LIKE @Controlo ")

      oHelper.ExecuteUpdate(conexao, sql.ToString, args)

    End If

  End Sub

  ''' <summary>
  ''' Returns the first matching row with all its columns, or Nothing when no row matches.
  ''' </summary>
  Public Shared Function GetXML(ByVal conexao As String,
                                ByVal idEntradaMenu As String,
                                ByVal idUtilizador As Integer,
                                ByVal controlo As String) As DataRow

    Dim oHelper As DBHelper
    Dim args As Object()

    oHelper.LimpaParametros(args)
    oHelper.AdicionaParametros(args, "@EntradaID", SqlDbType.VarChar, idEntradaMenu)
    oHelper.AdicionaParametros(args, "@UtilizadorID", SqlDbType.Int, idUtilizador)
    oHelper.AdicionaParametros(args, "@Controlo", SqlDbType.VarChar, controlo)

    Dim sql As New StringBuilder
    sql.AppendLine(" SELECT ")
    sql.AppendLine("   * ")
    sql.AppendLine(" FROM b_MultiSelectDropDownStates ")
    sql.AppendLine(" WHERE EntradaId = @EntradaID ")
    sql.AppendLine(" AND Utilizador = @UtilizadorID ")
    sql.AppendLine(" AND NomeControlo LIKE @Controlo ")

    Dim ds As New DataSet
    ' The rows are loaded into a table named "XML", which is then read as Tables(0) because it is
    ' the only table the DataSet holds.
    oHelper.FillDataSet(conexao, sql.ToString, args, ds, "XML")

    If ds.Tables(0).Rows.Count = 0 Then
      Return Nothing
    Else
      Return ds.Tables(0).Rows(0)
    End If

  End Function

  ''' <summary>
  ''' Returns only the binary XMLGrid column of the first matching row.
  ''' </summary>
  Public Shared Function GetXMLGrid(ByVal conexao As String,
                               ByVal idEntradaMenu As String,
                               ByVal idUtilizador As Integer,
                               ByVal controlo As String) As Byte()

    Dim oHelper As DBHelper
    Dim args As Object()

    oHelper.LimpaParametros(args)
    oHelper.AdicionaParametros(args, "@EntradaID", SqlDbType.VarChar, idEntradaMenu)
    oHelper.AdicionaParametros(args, "@UtilizadorID", SqlDbType.Int, idUtilizador)
    oHelper.AdicionaParametros(args, "@Controlo", SqlDbType.VarChar, controlo)

    Dim sql As New StringBuilder
    sql.AppendLine(" SELECT ")
    sql.AppendLine("   XMLGrid ")
    sql.AppendLine(" FROM b_MultiSelectDropDownStates ")
    sql.AppendLine(" WHERE EntradaId = @EntradaID ")
    sql.AppendLine(" AND Utilizador = @UtilizadorID ")
    sql.AppendLine(" AND NomeControlo LIKE @Controlo ")

    ' ExecuteScalar yields an Object, and Option Strict Off allows it to be returned as Byte()
    ' without an explicit cast.
    Return oHelper.ExecuteScalar(conexao, sql.ToString, args)

  End Function

  ''' <summary>
  ''' Deletes every row matching the user, entry and control-name pattern. Here the user id comes
  ''' before the entry id, unlike the order in the other methods.
  ''' </summary>
  Public Shared Sub Limpar_Layout(ByVal conexao As String, ByVal idUtilizador As Integer, ByVal idEntradaMenu As String, ByVal controlo As String)

    Dim oHelper As DBHelper
    Dim args As Object()

    oHelper.LimpaParametros(args)
    oHelper.AdicionaParametros(args, "@UtilizadorID", SqlDbType.VarChar, idUtilizador)
    oHelper.AdicionaParametros(args, "@EntradaID", SqlDbType.VarChar, idEntradaMenu)
    oHelper.AdicionaParametros(args, "@Controlo", SqlDbType.VarChar, controlo)

    Dim sql As New StringBuilder
    sql.AppendLine(" DELETE FROM b_MultiSelectDropDownStates ")
    sql.AppendLine(" WHERE Utilizador = @UtilizadorID ")
    sql.AppendLine(" AND EntradaId = @EntradaID ")
    sql.AppendLine(" AND NomeControlo LIKE @Controlo ")

    oHelper.ExecuteUpdate(conexao, sql.ToString, args)

  End Sub

  ''' <summary>
  ''' Maps a message kind to its localized resource text. Any value outside the two enum members,
  ''' for example CType(5, enumMsgType), falls to Case Else and returns String.Empty.
  ''' </summary>
  Public Shared Function GetResourceMsg(MsgType As enumMsgType) As String

    Select Case MsgType

      Case enumMsgType.SaveLayout
        Return My.Resources.Msg.LocalMsgLayoutGuardadoComSucesso

      Case enumMsgType.ResetLayout
        Return My.Resources.Msg.LocalMsgLayoutApagadoComSucesso

      Case Else
        Return String.Empty
    End Select
  End Function

#End Region

End Class
