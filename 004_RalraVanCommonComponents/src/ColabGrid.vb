' Shows a list of collaborators in an Infragistics grid whose rows come from a local dataset.
' Inicia reads the collaborator table once through DBHelper into an ID-keyed cache of name,
' thumbnail and active flag, binds the grid to the local table, applies the regular layout and
' empties it. AddColab or ShowAllColabs then fill rows from that cache, so StConnection must be
' set and Inicia must run before them. Grid events add a default photo, grey out inactive rows,
' expand the hovered row and are re-raised as the control's own events. An Up press on the first
' row is handed to the host.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.Text


Public Class ColabGrid

#Region "Membros"
    ''' <summary>
    ''' Cached data for one collaborator, filled by Inicia and copied into grid rows by AddColab.
    ''' </summary>
    Public Structure ColabInfo
        Public Nome As String
        Public FotoThumb As Byte()
        Public Activo As Boolean
    End Structure

    Enum enumGridStyle
        RegularView = 1
        CardView = 2
    End Enum

    ''' <summary>
    ''' Row heights in pixels: rows normally use 40, and with ExpandOnMouseOver the row under the
    ''' pointer grows to 100 while the rest return to 40.
    ''' </summary>
    Const DEFAULT_ROW_HEIGTH = 40
    Const EXPANDED_ROW_HEIGTH = 100

    Private Const PROP_CATEGORY As String = "QualityFramework"

#End Region
#Region "Variáveis"

#Region "Locais"
    ''' <summary>
    ''' Local table the grid is bound to; it is empty after Inicia and gains one row per AddColab
    ''' call, plus any extra columns AddColab creates.
    ''' </summary>
    Dim LocalDs As New RalraVan.CommonComponents.DsColab
    Dim _StConnection As String

    ''' <summary>
    ''' ID-keyed cache rebuilt by Inicia; AddColab takes names and photos from here, so an ID
    ''' missing from it gets an empty name and the default photo.
    ''' </summary>
    Dim ListaColab As New Dictionary(Of Integer, ColabInfo)

#End Region
#Region "Públicas"

    Public Event DoubleClickGrid(ByVal ultraGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow)
    Public Event MyBeforeRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event MyAfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event MyAfterRowActivate(sender As Object, e As EventArgs)
    Public Event UpKeyPressedEvent()

#End Region


    Private _GridStyle As enumGridStyle = enumGridStyle.RegularView

    Private _ExpandOnMouseOver As Boolean = False
    Private _ShowHeaders As Boolean = False
    Private _MostraEmailColaborador As Boolean = False
    ''' <summary>
    ''' Custom query used by Inicia and ShowAllColabs instead of their built-in SELECT when not
    ''' empty.
    ''' </summary>
    Private _StSQL As String = ""

    Public Property StConnection() As String
        Get
            Return _StConnection
        End Get
        Set(ByVal Value As String)
            _StConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the style applies it at once; the regular layout needs band 0 with 'Nome' and 'Foto'
    ''' columns, and any failure there is shown in a message box.
    ''' </summary>
    Public Property GridStyle() As enumGridStyle
        Get
            Return _GridStyle
        End Get
        Set(ByVal Value As enumGridStyle)
            _GridStyle = Value


            If _GridStyle = enumGridStyle.CardView Then
                SetCardViewGridStyle()
            Else
                SetRegularViewGridStyle()
            End If
        End Set
    End Property


    Public Property ExpandOnMouseOver() As Boolean
        Get
            Return _ExpandOnMouseOver
        End Get
        Set(ByVal Value As Boolean)
            _ExpandOnMouseOver = Value
        End Set
    End Property

    Public Property ShowHeaders() As Boolean
        Get
            Return _ShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            _ShowHeaders = Value
            ' Applied directly to band 0, so the grid must already have a band whenever this is
            ' set, including in the constructor.
            Me.grid.DisplayLayout.Bands(0).ColHeadersVisible = _ShowHeaders
        End Set
    End Property


    Public Property MostraEmailColaborador() As Boolean
        Get
            Return _MostraEmailColaborador
        End Get
        Set(ByVal Value As Boolean)
            _MostraEmailColaborador = Value
        End Set
    End Property

    Public ReadOnly Property myGrid() As Infragistics.Win.UltraWinGrid.UltraGrid
        Get
            Return grid
        End Get
    End Property


#End Region


    ''' <summary>
    ''' Regular layout: every column gets left-aligned headers and word ellipsis, the photo column
    ''' can't be sorted and draws its bytes as an image, names wrap and accept formatted text, and
    ''' header clicks sort by several columns.
    ''' </summary>
    Private Sub SetRegularViewGridStyle()
        Try
            Dim oBand As UltraGridBand = Me.grid.DisplayLayout.Bands(0)
            Dim c As UltraGridColumn
            Dim enu As ColumnEnumerator

            enu = oBand.Columns.GetEnumerator

            While enu.MoveNext
                c = enu.Current
                c.Header.Appearance.TextHAlign = HAlign.Left

                c.CellAppearance.TextTrimming = TextTrimming.EllipsisWord
                If c.Key = "Foto" Then
                    c.SortIndicator = SortIndicator.Disabled
                End If
            End While


            oBand.Columns("Nome").CellAppearance.TextVAlign = VAlign.Middle
            oBand.Columns("Nome").CellAppearance.TextHAlign = HAlign.Left
            oBand.Columns("Nome").CellMultiLine = DefaultableBoolean.True
            oBand.Columns("Nome").CellDisplayStyle = CellDisplayStyle.FormattedText


            oBand.Columns("Foto").Editor = New EmbeddableImageRenderer
            oBand.Columns("Foto").CellAppearance.ImageVAlign = VAlign.Middle
            oBand.Columns("Foto").CellAppearance.ImageHAlign = HAlign.Center
            oBand.Columns("Foto").CellAppearance.TextVAlign = VAlign.Middle
            oBand.Columns("Foto").CellAppearance.TextHAlign = HAlign.Center

            oBand.Override.RowSelectors = DefaultableBoolean.False
            oBand.Layout.Override.HeaderClickAction = HeaderClickAction.SortMulti
            Me.grid.DisplayLayout.Override.DefaultRowHeight = DEFAULT_ROW_HEIGTH

            ' Row-layout placement of the photo: two columns wide, six rows tall, starting at
            ' origin (0,2), with a 50 by 50 preferred cell.
            Dim l = oBand.Columns("Foto").RowLayoutColumnInfo
            l.SpanX = 2
            l.SpanY = 6
            l.OriginX = 0
            l.OriginY = 2
            l.PreferredCellSize = New Size(50, 50)




        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub SetCardViewGridStyle()

    End Sub

#Region "Eventos da Grid"

    ''' <summary>
    ''' Double-clicking a row raises DoubleClickGrid with that grid row.
    ''' </summary>
    Private Sub grid_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles grid.DoubleClickRow
        RaiseEvent DoubleClickGrid(e.Row)
    End Sub

    Private Sub grid_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grid.InitializeLayout

        ' Photo bytes are drawn as images whenever the layout is initialised, not only after
        ' SetRegularViewGridStyle runs.
        e.Layout.Bands(0).Columns("Foto").Editor = New EmbeddableImageRenderer
    End Sub

    Private Sub grid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles grid.InitializeRow

        ' Rows with no photo get the User resource encoded as PNG and resized by BUtils.ResizeFoto
        ' to 50 by 50; this applies to every bound row, whatever added it.
        If e.Row.Cells("Foto").Value Is Nothing OrElse e.Row.Cells("Foto").Value Is DBNull.Value Then
            Dim MemStreamImagem As New IO.MemoryStream
            Using imgUser As Bitmap = My.Resources.User
                imgUser.Save(MemStreamImagem, Imaging.ImageFormat.Png)
            End Using

            e.Row.Cells("Foto").Value = BUtils.ResizeFoto(MemStreamImagem.ToArray, 50, 50)
        End If
        '--------------------------------------------
        If e.Row.Cells.Exists("Activo") AndAlso e.Row.Cells("Activo").Value IsNot Nothing AndAlso e.Row.Cells("Activo").Value IsNot DBNull.Value AndAlso e.Row.Cells("Activo").Value = False Then
            e.Row.Appearance.FontData.Italic = DefaultableBoolean.True
            e.Row.Appearance.ForeColor = Color.Gray
            e.Row.Cells("Foto").Appearance.ForegroundAlpha = Alpha.Opaque
            e.Row.Cells("Foto").Appearance.AlphaLevel = 50
            e.Row.Appearance.BackColor = Color.LightGray
        End If

    End Sub

    Private Sub grid_MouseEnterElement(ByVal sender As System.Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles grid.MouseEnterElement
        ' GetContext yields the cell owning the hovered element, or Nothing over headers and empty
        ' space.
        Dim cell As UltraGridCell = e.Element.GetContext(GetType(UltraGridCell))
        If cell IsNot Nothing Then
            If cell.Column.Key.ToLower = "foto" Then
                ' The tooltip is created on the first hover over a photo and disposed with the
                ' control; it is attached to the whole grid, so each photo hover replaces its text
                ' with that row's Nome.
                If TipFoto Is Nothing Then TipFoto = New ToolTip()

                TipFoto.SetToolTip(sender, cell.Row.Cells("Nome").Value)
                TipFoto.UseFading = True
                TipFoto.IsBalloon = True
                TipFoto.InitialDelay = 1000
            End If
        End If
    End Sub

    Dim TipFoto As ToolTip

    Private Sub ColabGrid_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If TipFoto IsNot Nothing Then TipFoto.Dispose()
    End Sub

    Private Sub grid_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.MouseLeave
        ' Leaving the grid returns every row to the default height so no row stays expanded.
        If _ExpandOnMouseOver Then
            For Each r As UltraGridRow In Me.grid.DisplayLayout.Rows
                r.Height = DEFAULT_ROW_HEIGTH
            Next
        End If
    End Sub

    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grid.MouseMove
        If _ExpandOnMouseOver Then
            Dim el As UIElement = Me.grid.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            If el IsNot Nothing Then
                Dim cell As UltraGridCell = el.GetContext(GetType(UltraGridCell))

                ' All rows are reset first and then only the hovered row grows; e.g. moving from
                ' row 2 to row 5 leaves row 2 at 40 and sets row 5 to 100, while pointing outside
                ' any cell leaves every row at 40.
                For Each r As UltraGridRow In Me.grid.DisplayLayout.Rows
                    r.Height = DEFAULT_ROW_HEIGTH

                Next

                If cell IsNot Nothing Then
                    cell.Row.Height = EXPANDED_ROW_HEIGTH
                End If
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Encodes the bitmap as JPEG bytes and disposes it, so callers must not use the bitmap
    ''' afterwards.
    ''' </summary>
    Private Function BmpToBytes_MemStream(ByVal bmp As Bitmap) As Byte()
        Dim ms As New IO.MemoryStream()
        ' Salva imagem no MemoryStream
        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
        ' Coloca imagem em array de bytes
        Dim byteImage As Byte() = ms.ToArray()
        ' Libera recursos
        bmp.Dispose()
        ms.Close()
        Return byteImage

    End Function

    ''' <summary>
    ''' Shows the message and always returns True; Inicia ignores the result.
    ''' </summary>
    Private Function MsgErro(ByVal m As String) As Boolean
        MsgBox(m)
        Return True
    End Function


    ''' <summary>
    ''' Headers are switched on once the designer code has created the grid.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.

        InitializeComponent()
        Me.ShowHeaders = True
    End Sub

    ''' <summary>
    ''' Does nothing without a connection string. Otherwise it reads every collaborator, rebuilds
    ''' the ID cache, binds the grid to the local table and clears it, so rows must be added
    ''' afterwards. Any error, including a repeated ID in the result, is shown in a message box and
    ''' stops the load before binding.
    ''' </summary>
    Public Sub Inicia()

        Dim sb As New StringBuilder
        Dim Ds As DataSet

        Try
            If String.IsNullOrEmpty(_StConnection) Then Exit Sub
            ' A custom query must return ID and Nome, and also Email when MostraEmailColaborador
            ' is on; Foto and Activo columns are optional.
            If String.IsNullOrEmpty(_StSQL) Then
                sb.Append("SELECT ID, Nome, FotoThumb Foto, Activo, Email FROM Colab")
            Else
                sb.Append(_StSQL)
            End If

            Ds = New DataSet()
            DBHelper.FillDataSet(_StConnection, sb.ToString, Nothing, Ds, "Colab")
            ListaColab.Clear()

            For Each r As DataRow In Ds.Tables(0).Rows
                Dim ci As New ColabInfo
                ' With emails shown, the display name becomes the name, then ' - <', the email and
                ' '>'; a row whose email is empty keeps the plain name.
                If _MostraEmailColaborador AndAlso Not String.IsNullOrEmpty(BUtils.ACStr(r("Email"))) Then
                    ci.Nome = String.Format("{0} - <{1}>", r("Nome"), r("Email"))
                Else
                    ci.Nome = r("Nome")
                End If

                ' A missing or null photo falls back to the User resource as JPEG bytes.
                If Ds.Tables(0).Columns.Contains("Foto") Then
                    If r("Foto") Is DBNull.Value Then
                        ci.FotoThumb = BmpToBytes_MemStream(My.Resources.User)

                    Else
                        ci.FotoThumb = r("Foto")
                    End If
                Else
                    ci.FotoThumb = BmpToBytes_MemStream(My.Resources.User)
                End If

                ' Activo defaults to True when the column is absent or null; only a value
                ' converting to False marks the collaborator inactive.
                If Ds.Tables(0).Columns.Contains("Activo") Then
                    If r("Activo") Is DBNull.Value Then
                        ci.Activo = True
                    Else
                        If CBool(r("Activo")) = False Then
                            ci.Activo = False
                        Else
                            ci.Activo = True
                        End If
                    End If
                Else
                    ci.Activo = True
                End If

                ' Dictionary.Add throws on a repeated ID, which aborts the whole load through the
                ' Catch.
                ListaColab.Add(r("ID"), ci)
            Next

            grid.DataSource = LocalDs
            grid.DataMember = "Colab"
            grid.DataBind()

            SetRegularViewGridStyle()
            ' Clearing after binding leaves an empty grid whose columns and layout are ready for
            ' AddColab.
            ClearAllColabs()
        Catch ex As Exception
            MsgErro(ex.Message)

        End Try
    End Sub

    Public Property stSQL() As String
        Get
            Return _StSQL
        End Get
        Set(ByVal Value As String)
            _StSQL = Value
        End Set
    End Property


    ''' <summary>
    ''' Sets the sort indicator only on an existing band-0 column; unknown names are ignored.
    ''' </summary>
    Public Sub SetColumnOrderBy(ByVal FieldName As String, Optional ByVal AscDesc As Infragistics.Win.UltraWinGrid.SortIndicator = SortIndicator.Ascending)


        If Me.grid.DisplayLayout.Bands(0).Columns.Contains(FieldName) Then
            Me.grid.DisplayLayout.Bands(0).Columns(FieldName).SortIndicator = AscDesc
        End If
    End Sub


    ''' <summary>
    ''' Wraps the local dataset in a DataViewManager, applies the expression to the view of its
    ''' first table and rebinds the grid to that manager; returns False if any step throws.
    ''' </summary>
    Public Function GridFiltering(ByVal Expression As String) As Boolean
        Try
            Dim DsDataSetView As New DataViewManager(LocalDs)
            DsDataSetView.DataViewSettings(0).RowFilter = Expression
            Me.grid.DataSource = DsDataSetView

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Row is a zero-based index into the top-level rows; values at or beyond the row count are
    ''' ignored.
    ''' </summary>
    Public Sub SeleccionaLinha(ByVal Row As Integer)
        If Me.grid.Rows.Count > Row Then
            Me.grid.ActiveRow = Me.grid.Rows(Row)
            Me.grid.Rows(Row).Selected = True
        End If
    End Sub

    Public Function CurrentRow() As Infragistics.Win.UltraWinGrid.UltraGridRow
        Return Me.grid.ActiveRow
    End Function

    ''' <summary>
    ''' True disables editing of every band-0 column and forbids adding and deleting rows; False
    ''' re-enables editing and restores default add and delete. The flag is stored even when the
    ''' grid has no bands, in which case no column changes.
    ''' </summary>
    <System.ComponentModel.Description("Controla o estado do componente (activo/inactivo)."), System.ComponentModel.Category(PROP_CATEGORY)> _
    Public Property estadoCampo() As Boolean
        Get
            Return ROnly
        End Get

        Set(ByVal Value As Boolean)
            If Value = True Then
                ROnly = True

                If Me.grid.DisplayLayout.Bands.Count > 0 Then

                    Dim ColumnEnum As ColumnEnumerator

                    ColumnEnum = Me.grid.DisplayLayout.Bands(0).Columns.GetEnumerator
                    While ColumnEnum.MoveNext
                        ColumnEnum.Current.CellActivation = Activation.Disabled
                    End While

                    Me.grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    Me.grid.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False

                End If

            Else
                ROnly = False

                If Me.grid.DisplayLayout.Bands.Count > 0 Then

                    Dim ColumnEnum As ColumnEnumerator

                    ColumnEnum = Me.grid.DisplayLayout.Bands(0).Columns.GetEnumerator
                    While ColumnEnum.MoveNext
                        ColumnEnum.Current.CellActivation = Activation.AllowEdit

                        Me.grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.Default
                        Me.grid.DisplayLayout.Override.AllowDelete = DefaultableBoolean.Default


                    End While
                End If
            End If
        End Set
    End Property
    Dim ROnly As Boolean

#Region "Carregar Colabs Associados"

    ''' <summary>
    ''' Runs its own query (the custom one or a built-in one without Email) and adds one row per
    ''' returned ID through AddColab, so names and photos still come from Inicia's cache. Rows are
    ''' appended to what is there, and errors are not caught here.
    ''' </summary>
    Public Sub ShowAllColabs()
        Dim sb As New StringBuilder
        Dim Ds As DataSet

        If String.IsNullOrEmpty(_StConnection) Then Exit Sub
        If String.IsNullOrEmpty(_StSQL) Then
            sb.Append("SELECT ID,Nome,FotoThumb Foto, Activo FROM Colab")

        Else
            sb.Append(_StSQL)

        End If

        Ds = New DataSet()
        DBHelper.FillDataSet(_StConnection, sb.ToString, Nothing, Ds, "Colab")

        For Each r As DataRow In Ds.Tables(0).Rows
            AddColab(r("ID"))
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Removes the rows of the local dataset, which the bound grid then shows empty; columns added
    ''' by AddColab remain.
    ''' </summary>
    Public Sub ClearAllColabs()
        LocalDs.Clear()
    End Sub

    Public Delegate Function DoControlAction(ByVal row As UltraGridRow) As Boolean

    ''' <summary>
    ''' Calls Method for each top-level row, limited to selected rows when OnlySelectedRows is set.
    ''' A False result stops the walk unless ContinueOnError; e.g. with five rows and False on the
    ''' second, only two calls are made.
    ''' </summary>
    Public Sub GoThroughGrid(ByVal Method As DoControlAction, Optional ByVal ContinueOnError As Boolean = False, Optional ByVal OnlySelectedRows As Boolean = False)


        For Each r As UltraGridRow In Me.grid.DisplayLayout.Rows
            If ((OnlySelectedRows And r.Selected) OrElse Not OnlySelectedRows) Then
                If Not Method.Invoke(r) AndAlso Not ContinueOnError Then Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a row from the cache, or with an empty name, default photo and active flag for an
    ''' unknown ID, and appends it. Each extra key becomes a column the first time it appears: Lista
    ''' as a String column, ListaDatas as a Date column with a date editor, ListaImagens as a
    ''' byte-array column drawn as an image. Rows added earlier hold null in new columns.
    ''' </summary>
    Public Sub AddColab(ByVal ColabID As Integer, Optional ByVal Lista As IDictionary(Of String, Object) = Nothing, Optional ByVal ListaImagens As IDictionary(Of String, Object) = Nothing, Optional ByVal ListaDatas As IDictionary(Of String, Date) = Nothing)
        Dim row As DataRow = LocalDs.Tables(0).NewRow()

        row("ID") = ColabID
        If ListaColab.ContainsKey(ColabID) Then
            row("Nome") = ListaColab.Item(ColabID).Nome
            row("Foto") = ListaColab.Item(ColabID).FotoThumb
            row("Activo") = ListaColab.Item(ColabID).Activo

        Else
            row("Nome") = String.Empty
            row("Foto") = BmpToBytes_MemStream(My.Resources.User)
            row("Activo") = True
        End If



        LocalDs.Tables(0).Rows.Add(row)
        ' Index of the row just added; the extra values are written to it by position.
        Dim i = LocalDs.Tables(0).Rows.Count - 1
        If i >= 0 Then
            If Lista IsNot Nothing Then

                For Each key As String In Lista.Keys
                    If Not LocalDs.Tables(0).Columns.Contains(key) Then
                        LocalDs.Tables(0).Columns.Add(key)
                    End If
                    LocalDs.Tables(0).Rows(i)(key) = Lista(key)
                Next
            End If

            If ListaDatas IsNot Nothing Then
                For Each key As String In ListaDatas.Keys
                    If Not LocalDs.Tables(0).Columns.Contains(key) Then
                        LocalDs.Tables(0).Columns.Add(key, GetType(Date))

                        ' Relies on the bound grid having picked up the new table column, so band
                        ' 0 already contains it.
                        Me.grid.DisplayLayout.Bands(0).Columns(key).Style = ColumnStyle.DateTime
                    End If
                    LocalDs.Tables(0).Rows(i)(key) = ListaDatas(key)
                Next
            End If


            If ListaImagens IsNot Nothing Then
                For Each key As String In ListaImagens.Keys
                    If Not LocalDs.Tables(0).Columns.Contains(key) Then
                        LocalDs.Tables(0).Columns.Add(key, GetType(Byte()))

                        Me.grid.DisplayLayout.Bands(0).Columns(key).Editor = New EmbeddableImageRenderer
                    End If
                    LocalDs.Tables(0).Rows(i)(key) = ListaImagens(key)
                Next
            End If
        End If

    End Sub

    Public Sub SetColumnWidthAndOrder(ByVal columns As Dictionary(Of String, ItemGridColabGrid))
        Try

            Dim col As Integer = 0


            ' Visible positions count only keys found in band 0, in the dictionary's order; e.g.
            ' keys Nome, Unknown, Email give Nome position 0 and Email position 1. A width of 0
            ' hides a column but it still takes a position.
            For Each key As String In columns.Keys
                If Me.grid.DisplayLayout.Bands(0).Columns.Exists(key) Then
                    If columns.Item(key).Tamanho = 0 Then
                        'Coloca a coluna invisivel
                        Me.grid.DisplayLayout.Bands(0).Columns(key).Hidden = True
                    Else

                        Me.grid.DisplayLayout.Bands(0).Columns(key).Hidden = False
                    End If
                    Me.grid.DisplayLayout.Bands(0).Columns(key).Width = columns.Item(key).Tamanho
                    Me.grid.DisplayLayout.Bands(0).Columns(key).Header.VisiblePosition = col
                    Me.grid.DisplayLayout.Bands(0).Columns(key).Header.Caption = columns.Item(key).HeaderColuna
                    col += 1
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

#Region "Trata Teclas de atalho"

    ''' <summary>
    ''' Reads the virtual-key code from WParam. Up on the first row is consumed by returning True
    ''' and raised as UpKeyPressedEvent; every other key, including Up with no active row, goes to
    ''' the base handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim res As Boolean

        Select Case msg.WParam.ToInt32()
            Case 40 'DownKey
                res = MyBase.ProcessCmdKey(msg, keyData)
            Case 38 'UpKey
                If Me.grid.ActiveRow Is Nothing OrElse Me.grid.ActiveRow.Index <> 0 Then ' se já estou na primeira linha
                    res = MyBase.ProcessCmdKey(msg, keyData)
                Else
                    RaiseEvent UpKeyPressedEvent()
                    res = True
                End If
            Case Else
                res = MyBase.ProcessCmdKey(msg, keyData)
        End Select

        Return res
    End Function

#End Region

    ''' <summary>
    ''' These handlers re-raise grid events as the control's own events, passing the grid as sender.
    ''' </summary>
    Private Sub grid_BeforeRowsDeleted(sender As Object, e As System.EventArgs) Handles grid.BeforeRowsDeleted
        RaiseEvent MyBeforeRowsDeleted(sender, e)
    End Sub

    Private Sub grid_AfterRowsDeleted(sender As Object, e As System.EventArgs) Handles grid.AfterRowsDeleted
        RaiseEvent MyAfterRowsDeleted(sender, e)
    End Sub

    Private Sub grid_AfterRowActivate(sender As Object, e As EventArgs) Handles grid.AfterRowActivate
        RaiseEvent MyAfterRowActivate(sender, e)
    End Sub
End Class
