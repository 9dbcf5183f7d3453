Imports Lanletia.GalveTor.Shared.Libraries

Namespace Scheduler

    ''' <summary>
    ''' Appointment editor of the schedule: the scheduler's appointment form plus the alert (editAlertaTipo: 0 days,
    ''' 1 hours, 2 minutes before the start; editAlertaValor: how many) and the e-mail addresses of outside attendees,
    ''' read from the appointment's rows (Schedule, ScheduleExternalResources) when it already exists.
    ''' </summary>
    Public Class AppointmentForm
        Inherits DevExpress.XtraScheduler.UI.AppointmentForm

        Public ReadOnly Property AppointmentId As Integer
        Friend ReadOnly editAlertaTipo As New DevExpress.XtraEditors.ImageComboBoxEdit With {.Dock = DockStyle.Fill}
        Friend ReadOnly editAlertaValor As New DevExpress.XtraEditors.SpinEdit With {.Dock = DockStyle.Fill}
        Private ReadOnly editExternos As New DevExpress.XtraEditors.MemoEdit With {.Dock = DockStyle.Fill, .Height = 48}

        Public Sub New(control As DevExpress.XtraScheduler.SchedulerControl, apt As DevExpress.XtraScheduler.Appointment, employeeId As Integer, conexao As String)
            MyBase.New(control, apt)
            ' A new appointment that has not been saved is expected to give no positive id here,
            ' so the block below is skipped and all three editors start empty.
            AppointmentId = BUtils.ACInt(apt.Id)
            For Each tipo In {"Dias", "Horas", "Minutos"}
                ' Each item's value is the item count before it is added, so Dias, Horas and
                ' Minutos get 0, 1 and 2. This matches the AlertaTipo codes read back below.
                editAlertaTipo.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(DictionaryController.Instance.GetDictionaryValue(tipo), editAlertaTipo.Properties.Items.Count))
            Next
            If AppointmentId > 0 Then
                Dim parametros() As Object = Nothing
                DBHelper.LimpaParametros(parametros)
                DBHelper.AdicionaParametros(parametros, "@Id", SqlDbType.Int, AppointmentId)
                ' One batch returns two tables: Tables(0) holds the Schedule row and Tables(1) the
                ' attendees ordered by Ln. A null Activo counts as active.
                Dim dados = DBHelper.ExecuteDataSet(conexao, "select AlertaTipo, AlertaValor from Schedule where Id=@Id; " &
                                                    "select Email from ScheduleExternalResources where ScheduleId=@Id and isnull(Activo, 1) = 1 order by Ln", parametros)
                ' Without a Schedule row the alert editors stay empty, but any attendee addresses
                ' still load.
                If dados.Tables(0).Rows.Count > 0 Then
                    editAlertaTipo.EditValue = BUtils.ACIntNullable(dados.Tables(0).Rows(0)("AlertaTipo"))
                    editAlertaValor.EditValue = BUtils.ACIntNullable(dados.Tables(0).Rows(0)("AlertaValor"))
                End If
                ' The "; " separator is one that GetExternalResouces splits on again. For example,
                ' rows "a@x" and "b@y" show as "a@x; b@y".
                editExternos.EditValue = String.Join("; ", dados.Tables(1).AsEnumerable().Select(Function(r) BUtils.ACStr(r("Email"))))
            End If
            Dim painel As New TableLayoutPanel With {.Dock = DockStyle.Bottom, .ColumnCount = 2, .AutoSize = True}
            ' The first item is cast to Control so the tuple array's element type is (String,
            ' Control). The loop adds a label and then its editor, so each of the panel's
            ' two-column rows pairs them.
            For Each par In {("Alerta", CType(editAlertaTipo, Control)), ("Antecedência", editAlertaValor), ("Participantes externos", editExternos)}
                painel.Controls.Add(New Label With {.Text = DictionaryController.Instance.GetDictionaryValue(par.Item1), .AutoSize = True})
                painel.Controls.Add(par.Item2)
            Next
            Controls.Add(painel)
        End Sub

        ''' <summary>The outside attendees' e-mail addresses, as typed (separated by ";" or line breaks).</summary>
        Public Function GetExternalResouces() As List(Of String)
            ' Empty pieces are dropped first, and blank ones after trimming. For example, "a@x; ;"
            ' followed by a line break and "b@y" gives "a@x", " " and "b@y", which ends as {"a@x",
            ' "b@y"}.
            Return BUtils.ACStr(editExternos.EditValue).Split({";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(e) e.Trim()).Where(Function(e) e <> String.Empty).ToList()
        End Function

    End Class

End Namespace
