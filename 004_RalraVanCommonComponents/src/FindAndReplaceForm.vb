' Implements a find-and-replace dialog over the "Value" column of a DevExpress GridView handed in
' at construction. Each button sets the starting row in currentRowHandle and calls processGrid
' with a mode. processGrid walks rows from that row to the end, matching either the whole cell
' text or any substring, with or without case sensitivity. It either rewrites cells through
' MyReplace or selects the matching rows. The single-step modes stop at the first hit, while the
' "all" modes clear the selection and restart at row zero.
Imports System.Text
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Public Class FindAndReplaceForm
    ''' <summary>
    ''' Grid being searched; cells are read and written by row handle in its "Value" column.
    ''' </summary>
    Private _myGridView As GridView
    ''' <summary>
    ''' Row where the next scan begins; it persists between clicks, so a Find or Replace with no
    ''' selection reuses the last value.
    ''' </summary>
    Private currentRowHandle As Integer
    Public Sub New(ByRef MyGridView As GridView)

        ' This call is required by the designer.
        InitializeComponent()
        _myGridView = MyGridView
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Chooses whether cells are rewritten and whether the scan stops at the first hit.
    ''' </summary>
    Private Enum Modo
        Replace = 1
        ReplaceAll = 2
        Find = 3
        FindAll = 4
    End Enum
    ''' <summary>
    ''' Keeps the dialog above the grid's window while the user works in both.
    ''' </summary>
    Private Sub FindAndReplaceForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.TopMost = True
    End Sub
    ''' <summary>
    ''' Replaces every non-overlapping occurrence under the given comparison, resuming just past
    ''' each match so inserted text is never rescanned. Example: "aAa", "a", "x", OrdinalIgnoreCase
    ''' finds matches at 0, 1 and 2 and builds "xxx", then appends the empty tail Substring(3).
    ''' </summary>
    Public Shared Function MyReplace(ByVal originalString As String, ByVal oldValue As String, ByVal newValue As String, ByVal comparisonType As StringComparison) As String

        ' Needed because IndexOf of an empty string returns the start index, and with zero length
        ' the loop would never advance.
        If String.IsNullOrEmpty(oldValue) Then Return originalString

        Dim sb As New StringBuilder()

        Dim start As Integer = 0
        Dim index As Integer = originalString.IndexOf(oldValue, comparisonType)
        While index <> -1
            ' Add the part of the original string between the last
            ' replacement and this one.
            sb.Append(originalString.Substring(start, index - start))

            ' Add the replacement text.
            sb.Append(newValue)
            index += oldValue.Length

            ' Prepare for the next iteration.
            start = index

            index = originalString.IndexOf(oldValue, index, comparisonType)
        End While

        ' Add the end of the original string.
        sb.Append(originalString.Substring(start))

        ' Return the string.
        Return sb.ToString()

    End Function
    Private Sub processGrid(Modo As Modo)
        ' Null editor values become empty strings so the later string calls work; an empty search
        ' then matches every row in substring Find, since IndexOf returns 0.
        If (IsNothing(textLocalizar.EditValue)) Then
            textLocalizar.EditValue = String.Empty
        End If
        Dim procurar As String = textLocalizar.EditValue
        procurar.ToLower()
        If (IsNothing(textSubstituir.EditValue)) Then
            textSubstituir.EditValue = String.Empty
        End If
        Dim substituir As String = textSubstituir.EditValue

        ' The "all" modes always scan the whole grid from its first data row.
        If Modo = Modo.ReplaceAll Or Modo = Modo.FindAll Then
            currentRowHandle = 0
        End If
        WaitFormController.Instance.ShowWaitForm()
        Try
            ' If currentRowHandle is at or past DataRowCount, the loop body never runs.
            For i As Integer = currentRowHandle To _myGridView.DataRowCount - 1
                Dim str As String = BUtils.ACStr(_myGridView.GetRowCellValue(i, "Value"))

                ' In whole-value mode a row is handled only when the entire cell text equals the
                ' search text, letter case aside unless case sensitivity is on.
                If checkPalavraCompleta.EditValue Then
                    'só vai processar em caso de palavra completa
                    If String.Equals(str, procurar, If(CBool(checkCaseSensitive.EditValue), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) Then
                        ' Equality already passed, so MyReplace swaps the entire cell text; for
                        ' example, "Foo" searched as "foo" with case off becomes exactly the
                        ' replacement text.
                        If (checkCaseSensitive.EditValue) Then
                            'caso Sensitive
                            If (Modo = Modo.Replace Or Modo = Modo.ReplaceAll) Then
                                _myGridView.SetRowCellValue(i, "Value", MyReplace(str, procurar, substituir, StringComparison.Ordinal))
                                MakeRowSelectedAndVisible(i)
                                If Modo = Modo.Replace Then
                                    Exit Sub
                                End If
                            Else
                                'find
                                If str.IndexOf(procurar, 0, StringComparison.Ordinal) > -1 Then
                                    MakeRowSelectedAndVisible(i)
                                    If Modo = Modo.Find Then Exit Sub
                                End If
                            End If

                        Else
                            'caso IgnoreCase
                            If (Modo = Modo.Replace Or Modo = Modo.ReplaceAll) Then
                                _myGridView.SetRowCellValue(i, "Value", MyReplace(str, procurar, substituir, StringComparison.OrdinalIgnoreCase))
                                MakeRowSelectedAndVisible(i)
                                If Modo = Modo.Replace Then
                                    Exit Sub
                                End If
                            Else
                                If str.IndexOf(procurar, 0, StringComparison.OrdinalIgnoreCase) > -1 Then
                                    MakeRowSelectedAndVisible(i)
                                    If Modo = Modo.Find Then Exit Sub
                                End If
                            End If

                        End If
                        ' Single-step modes end after the first whole-value match, whichever
                        ' branch handled it.
                        If Modo = Modo.Replace Or Modo = Modo.Find Then
                            Exit Sub
                        End If

                    End If

                Else
                    'não é palavra completa
                    If (checkCaseSensitive.EditValue) Then
                        'caso Sensitive
                        If (Modo = Modo.Replace Or Modo = Modo.ReplaceAll) Then
                            ' Every row in range is written back, even without a match; Replace
                            ' mode stops only after a row that actually held the search text.
                            _myGridView.SetRowCellValue(i, "Value", MyReplace(str, procurar, substituir, StringComparison.Ordinal))
                            If Modo = Modo.Replace AndAlso str.IndexOf(procurar, 0, StringComparison.Ordinal) > -1 Then
                                Exit Sub
                            End If
                        Else
                            'find
                            If str.IndexOf(procurar, 0, StringComparison.Ordinal) > -1 Then
                                MakeRowSelectedAndVisible(i)
                                If Modo = Modo.Find Then Exit Sub
                            End If
                        End If

                    Else
                        'caso IgnoreCase
                        If (Modo = Modo.Replace Or Modo = Modo.ReplaceAll) Then
                            _myGridView.SetRowCellValue(i, "Value", MyReplace(str, procurar, substituir, StringComparison.OrdinalIgnoreCase))
                            If Modo = Modo.Replace AndAlso str.IndexOf(procurar, 0, StringComparison.OrdinalIgnoreCase) > -1 Then
                                Exit Sub
                            End If
                        Else
                            If str.IndexOf(procurar, 0, StringComparison.OrdinalIgnoreCase) > -1 Then
                                MakeRowSelectedAndVisible(i)
                                If Modo = Modo.Find Then Exit Sub
                            End If
                        End If
                    End If
                End If

            Next
        Finally
            ' Runs on every Exit Sub as well, so the wait form is closed after an early stop.
            WaitFormController.Instance.CloseWaitForm()
        End Try
    End Sub
    ''' <summary>
    ''' Earlier selections are not cleared here, so FindAll and ReplaceAll leave every touched row
    ''' selected.
    ''' </summary>
    Private Sub MakeRowSelectedAndVisible(i As Integer)
        _myGridView.SelectRow(i)
        _myGridView.FocusedRowHandle = i
        _myGridView.MakeRowVisible(i)
    End Sub

    Private Sub buttonReplaceAll_Click(sender As Object, e As EventArgs) Handles buttonReplaceAll.Click
        _myGridView.ClearSelection()
        processGrid(Modo.ReplaceAll)
    End Sub

    Private Sub buttonReplace_Click(sender As Object, e As EventArgs) Handles buttonReplace.Click
        If _myGridView.GetSelectedRows.Count > 0 Then
            ' Replace restarts at the lowest selected row, so a row found by the last Find is the
            ' one replaced.
            currentRowHandle = _myGridView.GetSelectedRows.Min
        End If
        processGrid(Modo.Replace)
    End Sub

    Private Sub buttonFindAll_Click(sender As Object, e As EventArgs) Handles buttonFindAll.Click
        _myGridView.ClearSelection()
        processGrid(Modo.FindAll)
    End Sub

    Private Sub buttonFind_Click(sender As Object, e As EventArgs) Handles buttonFind.Click
        If _myGridView.GetSelectedRows.Count > 0 Then
            ' Find resumes one row past the highest selection and wraps around. With 10 rows and
            ' row 9 selected, 10 is not below 10, so the search restarts at row 0.
            If _myGridView.GetSelectedRows.Max + 1 < _myGridView.RowCount Then
                currentRowHandle = _myGridView.GetSelectedRows.Max + 1
            Else
                currentRowHandle = 0
            End If
        End If
        processGrid(Modo.Find)
    End Sub
End Class
