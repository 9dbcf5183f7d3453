' Extension methods for DevExpress TextEdit that set an editor's background colour from a per-user
' configuration value, cached in module fields after the first lookup, and parse the editor's text
' into single integers and integer ranges.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.Runtime.CompilerServices
Imports Lanletia.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Extensions.TextEdit
Public Module TextEdit
  ''' <summary>
  ''' Once set, these cached colours are reused by every later call, whatever connection or user id
  ''' is passed.
  ''' </summary>
  Private corPesquisa As Color? = Nothing
  Private corConsulta As Color? = Nothing

  <Extension()>
  Public Sub AtribuiCorPesquisa(edit As DevExpress.XtraEditors.TextEdit, conexao As String, utilizadorId As Integer)
    If Not corPesquisa.HasValue Then
      corPesquisa = Color.FromArgb(BUtils.ACInt(Configurations.GetValorChave(conexao, "Global", "CorPesquisa", utilizadorId)))
    End If

    edit.BackColor = corPesquisa.Value
  End Sub


  <Extension()>
  Public Sub AtribuiCorConsulta(edit As DevExpress.XtraEditors.TextEdit, conexao As String, utilizadorId As Integer)
    If Not corConsulta.HasValue Then
      corConsulta = Color.FromArgb(BUtils.ACInt(Configurations.GetValorChave(conexao, "Global", "CorConsulta", utilizadorId)))
    End If

    edit.BackColor = corConsulta.Value
  End Sub


  <Extension()>
  Public Function ObterValoresFiltro(edit As DevExpress.XtraEditors.TextEdit) As ValoresFiltro
    Dim vf As New ValoresFiltro()

    ' Spaces are removed before splitting, so "1, 3..5,7" gives the parts "1", "3..5" and "7":
    ' individuals 1 and 7, range (3,5).
    Dim separados = edit.Text.Replace(" ", "").Split(","c)
    For Each separado As String In separados
      ' Skips the empty parts left by doubled or trailing commas.
      If String.IsNullOrEmpty(separado) Then Continue For

      If separado.Contains("..") Then
        ' ".." becomes one character so Split can cut on it; only the first two pieces are used.
        Dim splitted = separado.Replace("..", "§").Split("§"c)
        vf.ValoresIntervalos.Add(New Tuple(Of Integer, Integer)(BUtils.ACInt(splitted(0)), BUtils.ACInt(splitted(1))))
      Else
        vf.ValoresIndividuais.Add(BUtils.ACInt(separado))
      End If
    Next

    Return vf
  End Function


  Public Class ValoresFiltro
    Public Property ValoresIndividuais As New List(Of Integer)
    Public Property ValoresIntervalos As New List(Of Tuple(Of Integer, Integer))
  End Class
End Module
End Namespace
