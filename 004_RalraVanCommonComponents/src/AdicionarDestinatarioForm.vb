' A picker form for choosing recipients from up to four explorer-bar groups: responsibilities,
' collaborators, users and sectors. The host sets ConString, the Mostra* flags and, optionally,
' the Sql* queries before showing the form, because Load reads them once to hide groups and fill
' each list. Typing in a group's edit box re-runs that group's query wrapped in a name or
' description filter. Double-clicking a row or node raises one of the four events with the current
' selection, so the host collects the results and the form returns no value of its own.
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree
Imports Lanletia.GalveTor.Shared.Libraries
Imports Microsoft.Data.SqlClient

Partial Public Class AdicionarDestinatarioForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Set when the mouse enters a vertical scrollbar element and cleared when it enters a tree
    ''' node. The double-click handlers check it so that clicks on a scrollbar do not raise a
    ''' selection event.
    ''' </summary>
    Private DoScrollR As Boolean
    Private DoScrollC As Boolean
    ''' <summary>
    ''' The collaborator event carries one grid row, while the three tree events carry the tree's
    ''' whole SelectedNodes collection, so a multi-selection is returned in one raise.
    ''' </summary>
    Public Delegate Sub MyColabReturnEventHandler(ByVal row As UltraGridRow)
    Public Delegate Sub MyRespReturnEventHandler(ByVal resps As SelectedNodesCollection)
    Public Delegate Sub MySecReturnEventHandler(ByVal secs As SelectedNodesCollection)
    Public Delegate Sub MyUtilReturnEventHandler(ByVal utils As SelectedNodesCollection)
    Public Event MyColabReturnEvent As MyColabReturnEventHandler
    Public Event MyRespReturnEvent As MyRespReturnEventHandler
    Public Event MyUtilReturnEvent As MyUtilReturnEventHandler
    Public Event MySecReturnEvent As MySecReturnEventHandler


    Public ConString As String
    Private m_PermiteAddResponsabilidade As Boolean = True
    Private m_PermiteAddColaborador As Boolean = True
    Private m_PermiteAddUtilizador As Boolean = False
    Private m_PermiteAddSetor As Boolean = True
    Private m_MostraEmailUtilizadorColaborador As Boolean = False
    Private m_MostraColabsExternos As Boolean = True
    ''' <summary>
    ''' An empty string here means "not yet built". The matching property getter then builds the
    ''' default query, caches it in this field and returns it on every later read.
    ''' </summary>
    Private _SqlColabs As String = String.Empty
    Private _SqlResp As String = String.Empty
    Private _SqlUtilizadores As String = String.Empty
    Private _SqlSetores As String = String.Empty

    ''' <summary>
    ''' The default query is built on the first read and cached. MostraEmail and
    ''' MostraColabsExternos therefore affect it only if they are set before that read, and
    ''' assigning "" forces a rebuild. For example, with externals hidden and email off, the result
    ''' is "Select id,nome from Colab where activo = 1  and externo=0  ORDER BY Nome".
    ''' </summary>
    Public Property SqlColabs As String
        Get
            If _SqlColabs = String.Empty Then
                Dim StWhereColabsExternos As String = ""
                If Not m_MostraColabsExternos Then StWhereColabsExternos = " and externo=0 "
                If MostraEmail Then
                    _SqlColabs = "Select id,nome, email from Colab where activo = 1 " + StWhereColabsExternos + " ORDER BY Nome"
                Else
                    _SqlColabs = "Select id,nome from Colab where activo = 1 " + StWhereColabsExternos + " ORDER BY Nome"
                End If
            End If
            Return _SqlColabs
        End Get
        Set(value As String)
            _SqlColabs = value
        End Set
    End Property

    Public Property SqlResp As String
        Get
            If _SqlResp = String.Empty Then _SqlResp = "Select id,descr from Resp where activo = 1"
            Return _SqlResp
        End Get
        Set(value As String)
            _SqlResp = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy caching as SqlColabs: whether the email column is included depends on MostraEmail
    ''' at the time of the first read.
    ''' </summary>
    Public Property SqlUtilizadores As String
        Get
            If _SqlUtilizadores = String.Empty Then
                If MostraEmail Then
                    _SqlUtilizadores = "Select id,Nome, email from Utilizadores where Activo = 1"
                Else
                    _SqlUtilizadores = "Select id,Nome from Utilizadores where Activo = 1"
                End If
            End If
            Return _SqlUtilizadores
        End Get
        Set(value As String)
            _SqlUtilizadores = value
        End Set
    End Property

    Public Property SqlSetores As String
        Get
            If _SqlSetores = String.Empty Then
                _SqlSetores = "Select id,Descr from Sector"
            End If
            Return _SqlSetores
        End Get
        Set(value As String)
            _SqlSetores = value
        End Set
    End Property
    ''' <summary>
    ''' An alias for SqlColabs, so reading or writing either property uses the same cached query.
    ''' </summary>
    Public Property stSQL As String
        Get
            Return SqlColabs
        End Get
        Set(value As String)
            SqlColabs = value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object, and the setter converts with CBool. Nothing becomes False, and a value
    ''' CBool cannot convert throws InvalidCastException. The getter returns the stored Boolean.
    ''' </summary>
    Public Property MostraResponsabilidade As Object
        Get
            Return m_PermiteAddResponsabilidade
        End Get
        Set(value As Object)
            m_PermiteAddResponsabilidade = CBool(value)
        End Set
    End Property

    Public Property MostraColabsExternos As Boolean
        Get
            Return m_MostraColabsExternos
        End Get
        Set(value As Boolean)
            m_MostraColabsExternos = value
        End Set
    End Property

    Public Property MostraColaborador As Boolean
        Get
            Return m_PermiteAddColaborador
        End Get
        Set(value As Boolean)
            m_PermiteAddColaborador = value
        End Set
    End Property
    Public Property MostraUtilizador As Boolean
        Get
            Return m_PermiteAddUtilizador
        End Get
        Set(value As Boolean)
            m_PermiteAddUtilizador = value
        End Set
    End Property
    Public Property MostraSector As Boolean
        Get
            Return m_PermiteAddSetor
        End Get
        Set(value As Boolean)
            m_PermiteAddSetor = value
        End Set
    End Property
    Public Property MostraEmail As Boolean
        Get
            Return m_MostraEmailUtilizadorColaborador
        End Get
        Set(value As Boolean)
            m_MostraEmailUtilizadorColaborador = value
        End Set
    End Property

    ''' <summary>
    ''' Groups are addressed by position here, so the group order must stay responsibilities,
    ''' collaborators, users, sectors. The Set*Visible methods address the same groups by key
    ''' instead.
    ''' </summary>
    Private Sub AdicionarDestinatarioForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        TreeResponsabilidades.ImageList = ImageList1

        ' When responsibilities are hidden, group 1 (collaborators) is selected so the bar does
        ' not open on a hidden group.
        If Not m_PermiteAddResponsabilidade Then
            Me.UltraExplorerBar1.Groups(0).Visible = False
            Me.UltraExplorerBar1.SelectedGroup = Me.UltraExplorerBar1.Groups(1)
        Else
            PreencheArvoreResponsabilidades()
        End If

        If Not m_PermiteAddColaborador Then
            Me.UltraExplorerBar1.Groups(1).Visible = False
        Else
            ColabGrid1.StConnection = ConString
            ColabGrid1.MostraEmailColaborador = MostraEmail
            ColabGrid1.Inicia()
            ' This tests the field, not the property, so it checks whether the host supplied its
            ' own query. Only when none was supplied and email is off does the grid load
            ' everything itself. Otherwise the query is run through PreencheArvoreColaboradores.
            If _SqlColabs = String.Empty AndAlso Not MostraEmail Then
                ColabGrid1.ShowAllColabs()
            Else
                PreencheArvoreColaboradores()
            End If
        End If

        If Not m_PermiteAddUtilizador Then
            Me.UltraExplorerBar1.Groups(2).Visible = False
        Else
            PreencheArvoreUtilizadores()
        End If

        If Not m_PermiteAddSetor Then
            Me.UltraExplorerBar1.Groups(3).Visible = False
        Else
            PreencheArvoreSetores()
        End If
        ' Widens the form by 100 pixels to make room for the extra email text.
        If MostraEmail Then
            Me.Size = New Size(Me.Size.Width + 100, Me.Size.Height)
        End If

    End Sub

    Private Sub ColabGrid1_DoubleClick(ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow) Handles ColabGrid1.DoubleClickGrid
        RaiseEvent MyColabReturnEvent(row)

    End Sub


    ''' <summary>
    ''' Double-clicks on UltraTree1 also land here, and they too return
    ''' TreeResponsabilidades.SelectedNodes.
    ''' </summary>
    Private Sub TreeResponsabilidades_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeResponsabilidades.DoubleClick, UltraTree1.DoubleClick
        If DoScrollR = False Then
            RaiseEvent MyRespReturnEvent(TreeResponsabilidades.SelectedNodes)
        End If
    End Sub

    Private Sub TreeUtilizadores_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeUtilizadores.DoubleClick
        If DoScrollR = False Then
            RaiseEvent MyUtilReturnEvent(TreeUtilizadores.SelectedNodes)
        End If
    End Sub

    ''' <summary>
    ''' Checks the same DoScrollR flag. That flag is set only by the responsibility and user trees'
    ''' MouseEnterElement handlers.
    ''' </summary>
    Private Sub TreeSetores_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeSetores.DoubleClick
        If DoScrollR = False Then
            RaiseEvent MySecReturnEvent(TreeSetores.SelectedNodes)
        End If
    End Sub

    ''' <summary>
    ''' The flag changes only when the entered element is itself a node or a vertical scrollbar.
    ''' Entering any other element leaves the previous value in place.
    ''' </summary>
    Private Sub UltraTreeResp_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles TreeResponsabilidades.MouseEnterElement
        Dim TreeNodeUI As TreeNodeUIElement = e.Element.GetContext(GetType(TreeNodeUIElement))
        Dim VertScrollUI As VerticalScrollbarUIElement = e.Element.GetContext(GetType(VerticalScrollbarUIElement))
        If TypeOf e.Element Is TreeNodeUIElement Then
            DoScrollR = False
        ElseIf TypeOf e.Element Is VerticalScrollbarUIElement Then
            DoScrollR = True
        End If
        Dim tre As Object = e.Element
    End Sub

    ''' <summary>
    ''' Writes the same DoScrollR flag as the responsibility tree, so both trees and the sector
    ''' handler share one state.
    ''' </summary>
    Private Sub UltraTreeUtilizadores_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles TreeUtilizadores.MouseEnterElement
        Dim TreeNodeUI As TreeNodeUIElement = e.Element.GetContext(GetType(TreeNodeUIElement))
        Dim VertScrollUI As VerticalScrollbarUIElement = e.Element.GetContext(GetType(VerticalScrollbarUIElement))
        If TypeOf e.Element Is TreeNodeUIElement Then
            DoScrollR = False
        ElseIf TypeOf e.Element Is VerticalScrollbarUIElement Then
            DoScrollR = True
        End If
        Dim tre As Object = e.Element
    End Sub
    ''' <summary>
    ''' With a filter, the base query becomes a derived table "t", and a LIKE on Nome is added with
    ''' single quotes doubled. Any ORDER BY is moved outside, since SQL Server rejects ORDER BY
    ''' inside a derived table without TOP. For example, "Select id,nome from Colab where activo = 1
    ''' ORDER BY Nome" with "Ana" becomes "select * from (Select id,nome from Colab where activo =
    ''' 1)t where Nome like'%Ana%' ORDER BY Nome". The -1 in the Substring drops the space before
    ''' ORDER BY.
    ''' </summary>
    Public Function PreencheArvoreColaboradores(Optional ByVal FiltroColaboradores As String = Nothing)
        Dim DaColab As New SqlDataAdapter, i As Integer
        Dim DsColab As New DataSet
        Dim Dr As DataRow
        Dim StSql As String = SqlColabs
        Dim StSqlTemp As String = StSql
        ' TextChanged passes the box text, so an emptied box gives "" rather than Nothing. The
        ' query is still wrapped, with like '%%', which keeps every row whose Nome is not null.
        If FiltroColaboradores IsNot Nothing Then
            Dim StFiltro = ")t where Nome like'%" & FiltroColaboradores.Replace("'", "''") & "%' "
            StSqlTemp = "select * from ("
            If Not StSql.ToUpper.Contains("ORDER BY") Then
                StSqlTemp &= StSql & StFiltro
            Else
                StSqlTemp &= StSql.Substring(0, StSql.ToUpper.LastIndexOf("ORDER BY") - 1) & StFiltro & StSql.Substring(StSql.ToUpper.LastIndexOf("ORDER BY"))
            End If
        End If

        Try
            DBHelper.FillDataSet(ConString, StSqlTemp, DsColab, "Colab")
            If MostraEmail Then
                ' DataColumnCollection.Contains ignores case, so the default lowercase "id" and
                ' "nome" satisfy this check. A query that fails it is shown to the user, discarded
                ' by resetting SqlColabs to "", and replaced by the unfiltered default.
                If Not DsColab.Tables("Colab").Columns.Contains("ID") OrElse Not DsColab.Tables("Colab").Columns.Contains("Nome") OrElse Not DsColab.Tables("Colab").Columns.Contains("Email") Then
                    MessageController.Instance.ShowMessage("O SQL definido para filtro dos colaboradores deverá conter as colunas [ID], [Nome] e [Email]", MessageController.enumIcon.Information)
                    DsColab.Clear()
                    SqlColabs = ""
                    DBHelper.FillDataSet(ConString, SqlColabs, DsColab, "Colab")
                End If
            Else
                If Not DsColab.Tables("Colab").Columns.Contains("ID") OrElse Not DsColab.Tables("Colab").Columns.Contains("Nome") Then
                    MessageController.Instance.ShowMessage("O SQL definido para filtro dos colaboradores deverá conter as colunas [ID] e [Nome]", MessageController.enumIcon.Information)
                    DsColab.Clear()
                    SqlColabs = ""
                    DBHelper.FillDataSet(ConString, SqlColabs, DsColab, "Colab")
                End If
            End If

        Catch ex As SqlException
            Dim Err As New BError
            Err.SetError("LocalLibErrFiltroColab", BError.enumErrorType.SQLException)
            MessageController.Instance.ShowMessage(Err)

            DsColab.Clear()
            SqlColabs = ""
            DBHelper.FillDataSet(ConString, SqlColabs, DsColab, "Colab")
        Catch ex As Exception
            Dim Err As New BError
            Err.SetError(ex)
            MessageController.Instance.ShowMessage(Err)
            Exit Function
        End Try

        ' Only the ID column is passed to the grid. The name and email columns serve the column
        ' check and the filter.
        ColabGrid1.ClearAllColabs()
        For Each Dr In DsColab.Tables("Colab").Rows
            ColabGrid1.AddColab(CInt(Dr("ID")), Nothing, Nothing, Nothing)
        Next
    End Function


    ''' <summary>
    ''' Same filter wrapping as for collaborators, but the LIKE is on Descr. This method has no
    ''' error handling, so a failing query throws to the caller, which may be the Load or
    ''' TextChanged handler.
    ''' </summary>
    Public Function PreencheArvoreResponsabilidades(Optional ByVal FiltroResponsabilidades As String = Nothing)
        Dim DaResp As New SqlDataAdapter, i As Integer
        Dim DsResp As New DataSet
        Dim Dr As DataRow
        Dim StSql As String = SqlResp
        Dim StSqlTemp As String = StSql
        If FiltroResponsabilidades IsNot Nothing Then
            Dim StFiltro = ")t where Descr like'%" & FiltroResponsabilidades.Replace("'", "''") & "%' "
            StSqlTemp = "select * from ("
            If Not StSql.ToUpper.Contains("ORDER BY") Then
                StSqlTemp &= StSql & StFiltro
            Else
                StSqlTemp &= StSql.Substring(0, StSql.ToUpper.LastIndexOf("ORDER BY") - 1) & StFiltro & StSql.Substring(StSql.ToUpper.LastIndexOf("ORDER BY"))
            End If
        End If

        DBHelper.FillDataSet(ConString, StSqlTemp, DsResp, "Resp")

        TreeResponsabilidades.Nodes.Clear()

        For Each Dr In DsResp.Tables("Resp").Rows
            ' Nodes are keyed by ID and show Descr. Image 1 is an index into ImageList1, which
            ' Load assigns to this tree.
            TreeResponsabilidades.Nodes.Add(Dr.Item("ID"), Dr.Item("Descr")).Override.NodeAppearance.Image = 1
        Next
    End Function

    Public Function PreencheArvoreSetores(Optional ByVal FiltroSetores As String = Nothing)
        Dim DaSetor As New SqlDataAdapter, i As Integer
        Dim DsSetor As New DataSet
        Dim Dr As DataRow
        Dim Node As UltraTreeNode
        Dim StSql As String = SqlSetores
        Dim StSqlTemp As String = StSql
        If FiltroSetores IsNot Nothing Then
            Dim StFiltro = ")t where Descr like'%" & FiltroSetores.Replace("'", "''") & "%' "
            StSqlTemp = "select * from ("
            If Not StSql.ToUpper.Contains("ORDER BY") Then
                StSqlTemp &= StSql & StFiltro
            Else
                StSqlTemp &= StSql.Substring(0, StSql.ToUpper.LastIndexOf("ORDER BY") - 1) & StFiltro & StSql.Substring(StSql.ToUpper.LastIndexOf("ORDER BY"))
            End If
        End If

        DBHelper.FillDataSet(ConString, StSqlTemp, DsSetor, "Setor")

        TreeSetores.Nodes.Clear()

        ' Each sector becomes a node tagged 0 with two children. The child tagged 1 is keyed "SR§"
        ' plus the ID, and the child tagged 2 is keyed "SC§" plus the ID. The prefixes keep the
        ' child keys distinct from the plain-ID sector keys, and the tags let the receiver of
        ' MySecReturnEvent tell the three node kinds apart.
        For Each Dr In DsSetor.Tables("Setor").Rows
            Node = TreeSetores.Nodes.Add(Dr.Item("ID"), Dr.Item("Descr"))
            Node.Tag = 0
            If Not Node Is Nothing Then

                Dim NodeResp As UltraTreeNode = Node.Nodes.Add("SR§" & Dr.Item("ID"), Dr.Item("Descr") & " (Responsáveis)")
                NodeResp.Override.NodeAppearance.Image = 0
                NodeResp.Tag = 1

                Dim NodeColab As UltraTreeNode = Node.Nodes.Add("SC§" & Dr.Item("ID"), Dr.Item("Descr") & " (Colaboradores)")
                NodeColab.Override.NodeAppearance.Image = 1
                NodeColab.Tag = 2
            End If

        Next
    End Function


    ''' <summary>
    ''' Same filter wrapping on Nome. The text shown depends on MostraEmail at fill time.
    ''' </summary>
    Public Function PreencheArvoreUtilizadores(Optional ByVal FiltroUtilizadores As String = Nothing)
        Dim DaUtilizadores As New SqlDataAdapter, i As Integer
        Dim DsUtilizadores As New DataSet
        Dim Dr As DataRow
        Dim Node As UltraTreeNode
        Dim StSql As String = SqlUtilizadores
        Dim StSqlTemp As String = StSql
        If FiltroUtilizadores IsNot Nothing Then
            Dim StFiltro = ")t where Nome like'%" & FiltroUtilizadores.Replace("'", "''") & "%' "
            StSqlTemp = "select * from ("
            If Not StSql.ToUpper.Contains("ORDER BY") Then
                StSqlTemp &= StSql & StFiltro
            Else
                StSqlTemp &= StSql.Substring(0, StSql.ToUpper.LastIndexOf("ORDER BY") - 1) & StFiltro & StSql.Substring(StSql.ToUpper.LastIndexOf("ORDER BY"))
            End If
        End If

        DBHelper.FillDataSet(ConString, StSqlTemp, DsUtilizadores, "Utilizadores")


        TreeUtilizadores.Nodes.Clear()
        For Each Dr In DsUtilizadores.Tables("Utilizadores").Rows
            ' The email is appended as "Nome - <email>" only when email display is on and the row
            ' has a non-blank email. Reading Dr!email requires the email column whenever
            ' MostraEmail is True.
            If MostraEmail AndAlso Not String.IsNullOrWhiteSpace(BUtils.ACStr(Dr!email)) Then
                Node = TreeUtilizadores.Nodes.Add(Dr.Item("ID"), String.Format("{0} - <{1}>", Dr!Nome, Dr!email))
            Else
                Node = TreeUtilizadores.Nodes.Add(Dr.Item("ID"), Dr.Item("Nome"))
            End If
            Node.Override.NodeAppearance.Image = 1
        Next
    End Function

    ''' <summary>
    ''' These methods address groups by key, so they keep working if the group order changes. Load
    ''' itself still relies on that order.
    ''' </summary>
    Public Sub SetColabVisible(ByVal valor As Boolean)
        Me.UltraExplorerBar1.Groups("grpColab").Visible = valor
    End Sub

    Public Sub SetRespbVisible(ByVal valor As Boolean)
        Me.UltraExplorerBar1.Groups("grpResp").Visible = valor
    End Sub

    Public Sub SetUtilizadorVisible(ByVal valor As Boolean)
        Me.UltraExplorerBar1.Groups("grpUtil").Visible = valor
    End Sub

    Public Sub SetSetorVisible(ByVal valor As Boolean)
        Me.UltraExplorerBar1.Groups("grpSec").Visible = valor
    End Sub

    ''' <summary>
    ''' Each keystroke runs a new database query and rebuilds the whole list.
    ''' </summary>
    Private Sub EditResp_TextChanged(sender As Object, e As EventArgs) Handles EditResp.TextChanged
        PreencheArvoreResponsabilidades(EditResp.Text)
    End Sub

    Private Sub EditUtilizadores_TextChanged(sender As Object, e As EventArgs) Handles EditUtilizadores.TextChanged
        PreencheArvoreUtilizadores(EditUtilizadores.Text)
    End Sub

    Private Sub EditColaboradores_TextChanged(sender As Object, e As EventArgs) Handles EditColaboradores.TextChanged
        PreencheArvoreColaboradores(EditColaboradores.Text)
    End Sub

    Private Sub EditSec_TextChanged(sender As Object, e As EventArgs) Handles editSec.TextChanged
        PreencheArvoreSetores(editSec.Text)
    End Sub
End Class
