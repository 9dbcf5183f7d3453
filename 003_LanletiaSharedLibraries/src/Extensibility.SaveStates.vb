Imports Lanletia.GalveTor.[Shared].Libraries
Imports Lanletia.GalveTor.[Shared].Libraries.DBHelper
Imports Lanletia.[Shared].Libraries.Interfaces
Imports Microsoft.Data.SqlClient

Partial Public Class Extensibility

    Public Enum enumAttributeType
        Methods = 1
    End Enum

#Region "Private"

#Region "Assign Values"

    Partial Private Class bu
        Public nz As Lanletia.GalveTor.[Shared].Libraries.BError
        Public oa As String
        Public ob As String
        Public oc As SqlTransaction

        Friend Sub oi(a As AttributeValue)
            If a.HasError Then nz.SetArgs(nz.SetError(My.Resources.Messages.AtributoObrigatorio, Lanletia.GalveTor.[Shared].Libraries.BError.enumErrorType.Validate), a.Descricao, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)

            If Not String.IsNullOrEmpty(a.SQLValida) Then
                Try
                    Dim v_parameters As Object() = Nothing
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.LimpaParametros(v_parameters)
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.AdicionaParametros(v_parameters, Me.oa, SqlDbType.VarChar, Me.ob)

                    Dim valor As String = If(IsNothing(a.Valor), String.Empty, a.Valor)
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.AdicionaParametros(v_parameters, "valor", SqlDbType.VarChar, valor)
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.ExecuteUpdate(Me.oc, SubstituiValor(a.SQLValida.ToLower().Replace("'[@valor]'", "@valor"), valor), v_parameters)
                Catch ex As SqlException
                    If Lanletia.GalveTor.[Shared].Libraries.BError.IsSQLValidationException(ex) Then
                        nz.SetError(ex) 'SQL Exception with user defined error
                    Else
                        Dim id = nz.SetError("Erro ao executar o SQL de validação do campo {0}; '{1}'", Lanletia.GalveTor.[Shared].Libraries.BError.enumErrorType.Validate)
                        nz.SetArgs(id, a.Descricao, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                        nz.SetArgs(id, ex.Message, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                    End If
                Catch ex As Exception
                    Dim id = nz.SetError("Erro ao executar o SQL de validação do campo {0}; '{1}'", Lanletia.GalveTor.[Shared].Libraries.BError.enumErrorType.Validate)
                    nz.SetArgs(id, a.Descricao, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                    nz.SetArgs(id, ex.Message, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                End Try
            End If
        End Sub

        Private Shared Function SubstituiValor(sql As String, valor As String) As String
            Const marcador As String = "[@valor]"
            Dim sb As New System.Text.StringBuilder()
            Dim dentroTexto As Boolean = False
            Dim i As Integer = 0
            While i < sql.Length
                If String.CompareOrdinal(sql, i, marcador, 0, marcador.Length) = 0 Then
                    sb.Append(If(dentroTexto, valor.Replace("'", "''"), "@valor"))
                    i += marcador.Length
                Else
                    If sql(i) = "'"c Then dentroTexto = Not dentroTexto
                    sb.Append(sql(i))
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

    End Class

#End Region

#Region "Obj Attributes"

    Private Class bw
        Public om As String
        Public oo As DataSet
        Public op As Dictionary(Of String, SqlDataAdapter)
        Public oq As bu

        Public Sub New(other As bw)
            If other IsNot Nothing Then
                Me.om = other.om
                Me.oo = other.oo
                Me.op = other.op
            End If
        End Sub

        Friend Sub os(r As DataRow)
            If Not oq.od.Any(Function(a) a.CodAtributo = CInt(r(om))) Then
                Dim res As Lanletia.GalveTor.[Shared].Libraries.BError = Controladores.ControladorMultimedia.ApagaMultimedias(oq.oc, 20074, String.Format("{0}-{1}-{2}", r(om), oq.oe, oq.ob))
                If res.HasErrors() Then
                    oq.nz.Merge(res)
                End If
                r.Delete()
            End If
        End Sub

        Friend Sub ot(item As AttributeValue)
            Dim filtro As String = String.Format("{0}={1}", om, item.CodAtributo)
            Dim isNew As Boolean = oo.Tables(oq.[of]).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If isNew Then
                row = oo.Tables(oq.[of]).NewRow()
                row(oq.oa) = oq.ob
                row(om) = item.CodAtributo
            Else
                row = oo.Tables(oq.[of]).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
            End If

            If isNew AndAlso item.Type = Attribute.enumType.Survey AndAlso String.IsNullOrEmpty(item.Valor) Then
                Dim helper As IInqueritoHelper = (New Lanletia.GalveTor.[Shared].Libraries.Factory(Of IInqueritoHelper) With {.[Class] = "Lanletia.GalveTor.QMS.Modules.InqueritoHelper", .Assembly = "Lanletia.GalveTor.QMS.Modules"}).CreateIntance()
                helper.Inicia(oq.oc.Connection.ConnectionString, oq.oe, oq.og)
                item.Valor = helper.NovoParticipanteInquerito(oq.ob, item.SurveyID.Value)
            End If

            If oq.[of] = "DL_Extensibility_Fields" Then
                If isNew OrElse String.Compare(item.Valor, BUtils.ACStr(row("Value"))) <> 0 Then
                    oq.oh.Add(item)
                End If
            ElseIf isNew OrElse String.Compare(item.Valor, BUtils.ACStr(row("Valor"))) <> 0 Then
                oq.oh.Add(item)
            End If

            If oq.[of] = "DL_Extensibility_Fields" Then
                row("Sequencia") = item.Sequencia
                row("Module") = oq.oe
                If item.Type = Attribute.enumType.ImageGallery AndAlso item.ValorObj IsNot Nothing Then
                    row("Value") = String.Format("{0}-{1}-{2}", item.CodAtributo, oq.oe, oq.ob)
                Else
                    row("Value") = item.Valor
                End If
                row("ValueRtf") = item.ValorRtf
                row("Mandatory") = item.Mandatory
            Else
                row("Sequencia") = item.Sequencia
                If item.Type = Attribute.enumType.ImageGallery AndAlso item.ValorObj IsNot Nothing Then
                    row("Valor") = String.Format("{0}-{1}-{2}", item.CodAtributo, oq.oe, oq.ob)
                Else
                    row("Valor") = item.Valor
                End If
                row("ValorRtf") = item.ValorRtf
            End If

            If isNew Then
                oo.Tables(oq.[of]).Rows.Add(row)
            Else
                oo.Tables(oq.[of]).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
            End If

            If item.Type = Attribute.enumType.ImageGallery Then
                Dim res As New Lanletia.GalveTor.[Shared].Libraries.BError()
                If item.ValorObj Is Nothing Then
                    res = Controladores.ControladorMultimedia.ApagaMultimedias(oq.oc, 20074, String.Format("{0}-{1}-{2}", item.CodAtributo, oq.oe, oq.ob))
                Else
                    res = Controladores.ControladorMultimedia.SetMultimedias(oq.oc, 20074, String.Format("{0}-{1}-{2}", item.CodAtributo, oq.oe, oq.ob), CType(item.ValorObj, List(Of Interfaces.Multimedia.IMultimedia)))
                End If
                If res.HasErrors() Then
                    oq.nz.Merge(res)
                End If
            End If
        End Sub

        Friend Sub ou(k As String)
            DBHelper.SetDataAdapterTransaction(Me.op.Item(k), Me.oq.oc)
        End Sub
    End Class

#End Region

#Region "Save Attributes"

    Private Class bx
        Public ov As DataSet
        Public ow As String
        Public ox As Date
        Public oy As Integer
        Public oz As String
        Public pa As String
        Public pb As Dictionary(Of String, SqlDataAdapter)
        Public pc As SqlTransaction

        Public Sub New(other As bx)
            If other IsNot Nothing Then
                Me.ov = other.ov
                Me.ow = other.ow
                Me.ox = other.ox
                Me.oy = other.oy
                Me.oz = other.oz
                Me.pa = other.pa
                Me.pb = other.pb
                Me.pc = other.pc
            End If
        End Sub

        Friend Sub pd(item As AttributeValue)
            Dim row As DataRow = ov.Tables(ow).NewRow()
            row("Date") = ox
            row("UserId") = oy
            row("Module") = oz
            row("Key") = pa
            row("AttributeId") = item.Id
            row("Value") = item.Valor
            row("ValueRTF") = item.ValorRtf
            ov.Tables(ow).Rows.Add(row)
        End Sub

        Friend Sub pe(k As String)
            DBHelper.SetDataAdapterTransaction(Me.pb.Item(k), Me.pc)
        End Sub

    End Class

#End Region

#Region "ModuleType Attributes"

    Private Class bz
        Public pf As List(Of ModuleType)
        Public pg As Attribute
        Public ph As SqlTransaction

        Public Sub New(other As bz)
            If other IsNot Nothing Then
                Me.pf = other.pf
                Me.pg = other.pg
                Me.ph = other.ph
            End If
        End Sub

        Friend Function pi(m As Attribute.[Module]) As Boolean
            Return Not pf.Any(Function(m2) m2.Identifier = m.CodModulo)
        End Function

        Friend Sub pj(r As DataRow)
            If Not pg.Modules.Any(Function(a) a.CodModulo = CStr(r.Item("CodModulo"))) Then
                r.Delete()
            End If
        End Sub
    End Class

#End Region

#Region "Save ModuleType Attributes"

    Private Class cd
        Public po As DataSet
        Public pp As Integer
        Public pq As Dictionary(Of String, SqlDataAdapter)
        Public pr As bz

        Public Sub New(other As cd)
            If other IsNot Nothing Then
                Me.po = other.po
                Me.pp = other.pp
                Me.pq = other.pq
            End If
        End Sub

        Friend Sub ps(a As Attribute.[Module])
            Dim filtro As String = String.Format("CodModulo='{0}'", a.CodModulo)
            Dim isNew As Boolean = po.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If isNew Then
                row = po.Tables(TableName_Module).NewRow()
                pp += 1
                row("Ln") = pp
                row("CodAtributo") = pr.pg.Id
            Else
                row = po.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
            End If
            row("CodModulo") = a.CodModulo
            row("Fixo") = a.Fixo
            row("Ordem") = BUtils.ACNullableInt(a.Order)
            If isNew Then
                po.Tables(TableName_Module).Rows.Add(row)
            Else
                po.Tables(TableName_Module).Columns("ControlTS").ReadOnly = False
                po.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
                po.Tables(TableName_Module).Columns("ControlTS").ReadOnly = True
            End If
        End Sub

        Friend Sub pt(k As String)
            DBHelper.SetDataAdapterTransaction(Me.pq.Item(k), Me.pr.ph)
        End Sub

    End Class

#End Region

    Private Class ce
        Public pu As String

        Public Sub New(other As ce)
            If other IsNot Nothing Then
                Me.pu = other.pu
            End If
        End Sub

        Friend Function pv(r As Key) As Boolean
            Return r.Name.ToLower() = pu.ToLower()
        End Function
    End Class

    Private Class cf
        Public pw As System.Text.StringBuilder

        Public Sub New(other As cf)
            If other IsNot Nothing Then
                Me.pw = other.pw
            End If
        End Sub

        Friend Sub px(keyItem As Key)
            pw.Append(String.Format("@{0} {1}", keyItem.Name, DBHelper.TypeToSqlDbType(keyItem.Type).ToString()))
        End Sub
    End Class

    Private Class cg
        Public py As Dictionary(Of String, SqlDataAdapter)
        Public pz As ch

        Public Sub New(other As cg)
            If other IsNot Nothing Then
                Me.py = other.py
            End If
        End Sub

        Friend Sub qa(k As String)
            DBHelper.SetDataAdapterTransaction(Me.py.Item(k), Me.pz.qb)
        End Sub
    End Class

    Private Class ch
        Public qb As SqlTransaction

        Public Sub New(other As ch)
            If other IsNot Nothing Then
                Me.qb = other.qb
            End If
        End Sub
    End Class

#Region "Group Attributes"

    Private Class ci
        Public qc As List(Of Attribute)
        Public qd As Group
        Public qe As SqlTransaction

        Public Sub New(other As ci)
            If other IsNot Nothing Then
                Me.qc = other.qc
                Me.qd = other.qd
                Me.qe = other.qe
            End If
        End Sub

        Friend Function qf(a As Group.Attribute) As Boolean
            Return Not qc.Any(Function(a2) a2.Id = a.CodAtributo)
        End Function

        Friend Function qg(a As Group.Attribute) As Boolean
            Return Not qc.Any(Function(a2) a2.Id = a.CodAtributo)
        End Function

        Friend Sub qh(r As DataRow)
            If Not qd.Attributes.Any(Function(a) a.CodAtributo = CInt(r("CodAtributo"))) Then
                r.Delete()
            End If
        End Sub
    End Class

    Private Class cl
        Public qm As List(Of Attribute)

        Public Sub New(other As cl)
            If other IsNot Nothing Then
                Me.qm = other.qm
            End If
        End Sub

        Friend Function qn(a As Group.Attribute) As String
            Return String.Format("'{0}'", qm.FirstOrDefault(Function(a3) a3.Id = a.CodAtributo).Descricao)
        End Function
    End Class

#End Region

#Region "Save Group Attributes"
    Private Class co
        Public qs As DataSet
        Public qt As Integer
        Public qu As Dictionary(Of String, SqlDataAdapter)
        Public qv As ci

        Public Sub New(other As co)
            If other IsNot Nothing Then
                Me.qs = other.qs
                Me.qt = other.qt
                Me.qu = other.qu
            End If
        End Sub

        Friend Sub qw(a As Group.Attribute)
            Dim filtro As String = String.Format("CodAtributo={0}", a.CodAtributo)
            Dim isNew As Boolean = qs.Tables(TableName_Group_Attributes).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If isNew Then
                row = qs.Tables(TableName_Group_Attributes).NewRow()
                qt += 1
                row("Ln") = qt
                row("IDGrupo") = qv.qd.Id
            Else
                row = qs.Tables(TableName_Group_Attributes).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
            End If
            row("CodAtributo") = a.CodAtributo
            row("Descricao") = a.Descricao
            row("Sequencia") = a.Sequencia
            row("ValorDefault") = a.ValorDefault
            row("ValorDefaultRtf") = a.ValorDefaultRtf
            If isNew Then
                qs.Tables(TableName_Group_Attributes).Rows.Add(row)
            Else
                qs.Tables(TableName_Group_Attributes).Columns("ControlTS").ReadOnly = False
                qs.Tables(TableName_Group_Attributes).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
                qs.Tables(TableName_Group_Attributes).Columns("ControlTS").ReadOnly = True
            End If
        End Sub

        Friend Sub qx(k As String)
            DBHelper.SetDataAdapterTransaction(Me.qu.Item(k), Me.qv.qe)
        End Sub
    End Class
#End Region

#Region "Save Module Attributes"

    Private Class cp
        Public qy As Dictionary(Of String, SqlDataAdapter)
        Public qz As SqlTransaction

        Public Sub New(other As cp)
            If other IsNot Nothing Then
                Me.qy = other.qy
                Me.qz = other.qz
            End If
        End Sub

        Friend Sub ra(k As String)
            DBHelper.SetDataAdapterTransaction(Me.qy.Item(k), Me.qz)
        End Sub
    End Class

    Private Class cq
        Public rb As DataSet
        Public rc As Dictionary(Of String, SqlDataAdapter)
        Public rd As cr

        Public Sub New(other As cq)
            If other IsNot Nothing Then
                Me.rb = other.rb
                Me.rc = other.rc
            End If
        End Sub

        Friend Sub re(a As Attribute.[Module])
            Dim filtro As String = String.Format("CodModulo='{0}' and CodAtributo={1}", a.CodModulo, a.AttributeId)
            Dim isNew As Boolean = rb.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If Not isNew Then
                row = rb.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
                row("CodModulo") = a.CodModulo
                row("Ordem") = BUtils.ACNullableInt(a.Order)
                row("Fixo") = BUtils.ACNullableBool(a.Fixo)
                rb.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
            End If
        End Sub

        Friend Sub rf(k As String)
            DBHelper.SetDataAdapterTransaction(Me.rc.Item(k), Me.rd.rg)
        End Sub
    End Class

    Private Class cr
        Public rg As SqlTransaction

        Public Sub New(other As cr)
            If other IsNot Nothing Then
                Me.rg = other.rg
            End If
        End Sub
    End Class

#End Region

#End Region

End Class
