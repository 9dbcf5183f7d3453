' Shows a list of MyTileGroup objects, each holding MyTile descriptions, as the groups and tiles
' of a DevExpress TileControl, and keeps the two in step. Inicia stores the list and the
' connection string, then calls MyRefreshTiles. MyRefreshTiles can be called again whenever the
' list changes: it adds missing groups and tiles by name, updates the text, images, frames, badges
' and colours of each listed tile, and then removes any groups and tiles that no longer match the
' list. Group and tile names are built from prefixes joined by CharSeparador, and the lookup
' helpers strip the same literal prefixes to map control items back to list entries.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors


Namespace ComponentesVisuais
Public Class MyTileLayout
  Inherits DevExpress.XtraEditors.TileControl


  ''' <summary>
  ''' Action kinds carried by ClickTag.ActionType, which is the first argument of
  ''' MyMenuTileClickEvent; the explicit values 0 to 5 are what an Integer conversion yields.
  ''' </summary>
  Public Enum enumTipoAcao
    NovoGrupo = 0
    NovoObjeto = 1
    ApagarObjeto = 2
    AlterarObjeto = 3
    SaveLayout = 4
    AlterGroupName = 5
  End Enum

  Public Class ClickTag
    Public Property ActionType As enumTipoAcao
    Public Property ObjectClicked As Object
  End Class

  ''' <summary>
  ''' Source description of one group: the control group is named GROUP_ plus Key, Text becomes its
  ''' caption, and Tiles are placed in it by MyRefreshTiles.
  ''' </summary>
  Public Class MyTileGroup
    Public Property Key As String
    Public Property Tiles As List(Of MyTile)
    Public Property Text As String
    Public Sub New(Key_, Text_, Tiles_)
      Key = Key_
      Tiles = Tiles_
      Text = Text_
    End Sub
    Public Sub New()
    End Sub
  End Class

  ''' <summary>
  ''' Source description of one tile: Key and TagTypeName form the control tile name, TextFrame1,
  ''' Icon, TextFrame2 and Color set its look, and when AnimateTile is set, Frames supplies extra
  ''' animated frames.
  ''' </summary>
  Public Class MyTile


    Public Property Key As String
    Public Property TextFrame1 As String
    Public Property TextFrame2 As String
    Public Property Icon As Image

    ''' <summary>
    ''' One extra animated frame; MyRefreshTiles shows its Imagem but takes the frame text from the
    ''' owning MyTile, not from Texto.
    ''' </summary>
    Public Class MyFrame
      Public Property Texto As String
      Public Property Imagem As Image
      Public Sub New(Texto_, Imagem_)
        Texto = Texto_
        Imagem = Imagem_
      End Sub
      Public Sub New()
      End Sub
    End Class


    Public Class MyLink
      Public Property NomeModulo As String
      Public Property ModuloID As Integer
      Public Property EntradaMenuID As Integer
      Public Property ParEntrada As String
      Public Property ID As String
      Public Sub New(NomeModulo_, ModuloID_, ParEntrada_, ID_, EntradaMenuID_)
        NomeModulo = NomeModulo_
        ModuloID = ModuloID_
        ParEntrada = ParEntrada_
        ID = ID_
        EntradaMenuID = EntradaMenuID_
      End Sub
      Public Sub New()
      End Sub
    End Class

    Public Property Frames As List(Of MyFrame)
    Public Property Link As MyLink
    Public Property Tag As Object
    Public Property TagTypeName As String
    Public Property Size As DevExpress.XtraEditors.TileItemSize
    Public Property Color As Nullable(Of System.Drawing.Color)
    Public Property AnimateTile As Boolean = False

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Only key, texts, size, icon, link and tag are stored; Frames, TagTypeName, Color and
    ''' AnimateTile keep their defaults until the caller sets them, and a Frames list left as
    ''' Nothing cannot be iterated by MyRefreshTiles when AnimateTile is True.
    ''' </summary>
    Public Sub New(Key_ As String, TextFrame1_ As String, Size_ As DevExpress.XtraEditors.TileItemSize, Optional Link_ As MyLink = Nothing, Optional DocID_ As Integer = Nothing, Optional Icon_ As Image = Nothing, Optional Doc_ As Object = Nothing, Optional Tag_ As Object = Nothing, Optional TextFrame2_ As String = "")
      Key = Key_
      TextFrame1 = TextFrame1_
      TextFrame2 = TextFrame2_
      Icon = Icon_
      Link = Link_
      Tag = Tag_
      Size = Size_
    End Sub
  End Class
  Public Delegate Sub MyTileClickEventEventHandler(ObjectClicked As Object)
  ''' <summary>
  ''' Raised on each left click with the clicked tile's Tag, which for tiles added by MyRefreshTiles
  ''' is the MyTile from the refresh that first created them.
  ''' </summary>
  Public Event MyTileClickEvent As MyTileClickEventEventHandler

  Public Delegate Sub MyMenuTileClickEventEventHandler(Action As ClickTag, ObjectClicked As Object)
  Public Event MyMenuTileClickEvent As MyMenuTileClickEventEventHandler

  ''' <summary>
  ''' List the control is synced to; when it is Nothing, MyRefreshTiles only clears the control.
  ''' </summary>
  Public Property Items As List(Of MyTileGroup)


  Sub New()
    Me.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Near
  End Sub
  Public Property ReadOnly_ReadOnlyState As Boolean = True
  Public Property StConnection As String = ""
  Public Property EntradaId As Integer = 0
  Public Property UtilizadorId As Integer = 0

  ''' <summary>
  ''' Joins prefix and key in group and tile names; ExistsGroupList and ExistsTileList strip the
  ''' literal GROUP_ and LINK_, so they only match while this stays an underscore.
  ''' </summary>
  Private CharSeparador As String = "_"

  Private Sub MyTile_ItemClick(sender As Object, e As DevExpress.XtraEditors.TileItemEventArgs) Handles Me.ItemClick
    RaiseEvent MyTileClickEvent(e.Item.Tag)
  End Sub

  ''' <summary>
  ''' Items keeps a reference to the caller's list, so later edits to that list appear after another
  ''' MyRefreshTiles call; the returned BError is a new instance that is not filled in here.
  ''' </summary>
  Function Inicia(StConnection_ As String, ByRef Items_ As List(Of MyTileGroup), Optional IncludeContextOptionsMenu As Boolean = False) As Lanletia.GalveTor.Shared.Libraries.BError
    Dim Resultado As New Lanletia.GalveTor.Shared.Libraries.BError
    If Items_ Is Nothing Then
      Items = New List(Of MyTileGroup)
    Else
      Items = Items_
    End If
    StConnection = StConnection_
    Me.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Near
    Me.ShowGroupText = True
    MyRefreshTiles()
    Return Resultado
  End Function

  Public Sub ClearTiles()
    ' Empties each group item by item before removing the group, then clears the collection.
    Do While Me.Groups.Count > 0
      Do While Me.Groups(0).Items.Count > 0
        Me.Groups(0).Items.RemoveAt(0)
      Loop
      Me.Groups.RemoveAt(0)
    Loop
    Me.Groups.Clear()
  End Sub

  Public Function ExistsGroup(Name As String) As DevExpress.XtraEditors.TileGroup
    Dim Group As DevExpress.XtraEditors.TileGroup
    For Each Group In Me.Groups
      If Group.Name = Name Then
        Return Group
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Searches every group and returns the first tile with this Name, or Nothing; ExistsTileInGroup
  ''' limits the same search to a single group.
  ''' </summary>
  Public Function ExistsTile(Name As String) As DevExpress.XtraEditors.TileItem
    Dim TileItemAux As DevExpress.XtraEditors.TileItem
    For Each Group As DevExpress.XtraEditors.TileGroup In Me.Groups
      For Each TileItemAux In Group.Items
        If TileItemAux.Name = Name Then
          Return TileItemAux
        End If
      Next
    Next
    Return Nothing
  End Function

  Private Function ExistsTileInGroup(Group As DevExpress.XtraEditors.TileGroup, Name As String) As DevExpress.XtraEditors.TileItem
    For Each TileItemAux As DevExpress.XtraEditors.TileItem In Group.Items
      If TileItemAux.Name = Name Then
        Return TileItemAux
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Maps a control group name back to the list: every GROUP_ in Name is removed and the rest is
  ''' compared with Key, so GROUP_7 finds the group whose Key is 7.
  ''' </summary>
  Public Function ExistsGroupList(Name As String) As MyTileGroup
    Dim Group As MyTileGroup
    For Each Group In Items
      If Group.Key = Name.Replace("GROUP_", "") Then
        Return Group
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Every LINK_ is removed and the rest is compared with each tile Key across all groups; tiles
  ''' are named TagTypeName_Key, so LINK_12 matches Key 12, while DOC_12 finds nothing.
  ''' </summary>
  Public Function ExistsTileList(Name As String) As MyTile
    Dim TileItemAux As MyTile
    For Each Group As MyTileGroup In Items
      For Each TileItemAux In Group.Tiles
        If TileItemAux.Key = Name.Replace("LINK_", "") Then
          Return TileItemAux
        End If
      Next
    Next
    Return Nothing
  End Function

  Sub MyRefreshTiles()
    Dim TileItem_ As DevExpress.XtraEditors.TileItem
    Dim TileGroupChild_ As DevExpress.XtraEditors.TileGroup = Nothing
    Dim Color_ As System.Drawing.Color
    Dim AnimateThereAreTiles As Boolean = False
    Dim GroupName, TileName As String

    If Items Is Nothing Then
      ClearTiles()
      Exit Sub
    End If

    Me.SuspendAnimation()
    Me.SuspendAnimationCore()
    Me.SuspendLayout()

    For Each Group_ As MyTileGroup In Items
      '*** se não existir o grupo cria-o

      GroupName = "GROUP" + CharSeparador + Group_.Key
      ' A fresh group is built on each pass but added only when no control group has this name;
      ' otherwise the existing group is used and keeps its earlier Text and Tag.
      TileGroupChild_ = New DevExpress.XtraEditors.TileGroup()
      With TileGroupChild_
        .Text = Group_.Text
        .Name = GroupName
      End With
      TileGroupChild_.Tag = Group_
      ' Drawn once per group, so every tile in the group without its own Color shares this
      ' background, and the colour changes on each refresh.
      Color_ = RandomRGBColor()
      If Me.ExistsGroup(GroupName) Is Nothing Then
        Me.Groups.Add(TileGroupChild_)
      Else
        TileGroupChild_ = Me.ExistsGroup(GroupName)
      End If

      For Each Item_ In Group_.Tiles

        '*** Cria tile
        TileItem_ = New DevExpress.XtraEditors.TileItem()
        ' These properties reach the control only when the tile is new; when a tile with this name
        ' is already in the group, that tile is used instead and this object, with its Tag, is
        ' dropped.
        TileItem_ = New DevExpress.XtraEditors.TileItem() With {
          .Text = Item_.TextFrame1,
          .Tag = Item_, '*** use this to pass data associated with its tile
          .ItemSize = Item_.Size,
          .Image = Item_.Icon
          }
        ' For example, TagTypeName LINK and Key 12 give LINK_12, which is the form the cleanup
        ' pass at the end recognises.
        TileName = Item_.TagTypeName + CharSeparador + Item_.Key
        TileItem_.Name = TileName
        TileItem_.Id = Item_.Key
        TileItem_.AllowHtmlText = DefaultBoolean.True

        '*** Se não existir o item cria-o
        Dim iGroup As Integer = Me.Groups.IndexOf(TileGroupChild_)

        ' Only the current group is searched, so an existing tile with this name is reused when it
        ' is in this group.
        If ExistsTileInGroup(Me.Groups.Item(iGroup), TileItem_.Name) Is Nothing Then
          Me.Groups.Item(iGroup).Items.Add(TileItem_)
        Else
          TileItem_ = ExistsTileInGroup(Me.Groups.Item(iGroup), TileItem_.Name)
        End If

        ' TileItem_ is now the tile held by the group, so iTile locates it and tileNoGrupo is that
        ' same tile.
        Dim iTile As Integer = Me.Groups(iGroup).Items.IndexOf(TileItem_)
        Dim tileNoGrupo As DevExpress.XtraEditors.TileItem = Me.Groups(iGroup).Items.Item(iTile)
        ' Animated tiles get a SegmentedFade first frame with the icon and TextFrame1, then one
        ' Fade frame for each MyFrame.
        If Item_.AnimateTile Then
          AnimateThereAreTiles = True

          '*** Item primeiro Frame
          Dim Frame1 As New DevExpress.XtraEditors.TileItemFrame
          Frame1.AnimateBackgroundImage = True
          Frame1.AnimateImage = True
          Frame1.AnimateText = True
          Frame1.Animation = DevExpress.XtraEditors.TileItemContentAnimationType.SegmentedFade
          Frame1.Image = Item_.Icon
          Frame1.UseText = True
          If Item_.AnimateTile Then
            Frame1.Text = Item_.TextFrame1
          Else
            Frame1.Text = Item_.TextFrame1

            If Not String.IsNullOrEmpty(Item_.TextFrame2) Then
              '*** Coloca primeiro elemento que é o badge
              Dim TileItemElement1 As New DevExpress.XtraEditors.TileItemElement With {
                .Text = Item_.TextFrame2,
                .TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.BottomRight
              }
              ' adds element to the collection
              TileItem_.Elements.Add(TileItemElement1)

            End If
          End If

          ' Clearing first stops frames from an earlier refresh from piling up on a reused tile.
          TileItem_.Frames.Clear()
          TileItem_.Frames.Add(Frame1)
          '*** Todos os Frames do Tile
          If Item_.AnimateTile Then
            For Each Frame_ As MyTile.MyFrame In Item_.Frames
              '*** Cria Frame
              Dim Frame2 As New DevExpress.XtraEditors.TileItemFrame
              Frame2.AnimateBackgroundImage = True
              Frame2.AnimateImage = True
              Frame2.AnimateText = True

              Frame2.Animation = DevExpress.XtraEditors.TileItemContentAnimationType.Fade
              Frame2.Image = Frame_.Imagem
              Frame2.UseText = True
              ' Each extra frame shows TextFrame2 when it is set, otherwise TextFrame1.
              Frame2.Text = IIf(String.IsNullOrEmpty(Item_.TextFrame2), Item_.TextFrame1, Item_.TextFrame2)
              Me.Groups(iGroup).Items(iTile).AllowHtmlText = DefaultBoolean.True
              TileItem_.Frames.Add(Frame2)
            Next
          End If
        Else

          ' Static tiles show TextFrame1 enlarged through HTML markup, which AllowHtmlText
          ' enables, along with the icon.
          tileNoGrupo.Frames.Clear() ' remove default frame
          tileNoGrupo.Text = "<size=+3>" & Item_.TextFrame1 & "</size>"
          tileNoGrupo.Image = Item_.Icon
          If Not String.IsNullOrEmpty(Item_.TextFrame2) Then
            Dim TileItemElement1_ As DevExpress.XtraEditors.TileItemElement
            ' Cria primeiro elemento que é o badge
            If TileItem_.Elements.Count = 2 Then
              TileItemElement1_ = TileItem_.Elements(1)
            Else
              TileItemElement1_ = New DevExpress.XtraEditors.TileItemElement()
              ' adds element to the collection
              tileNoGrupo.Elements.Add(TileItemElement1_)
            End If
            TileItemElement1_.Text = Item_.TextFrame2
            TileItemElement1_.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.BottomRight
          End If
        End If
        tileNoGrupo = Nothing
        '*** Altera de acordo com o que é passado no Tile
        If iTile >= 0 Then
          ' Reached for every tile found in its group, including index 0.
          If Item_.Color IsNot Nothing Then
            ' An explicit Color takes priority over the group's random colour; the border is made
            ' transparent in both cases.
            Me.Groups(iGroup).Items(iTile).AppearanceItem.Normal.BackColor = Item_.Color.Value
            Me.Groups(iGroup).Items(iTile).AppearanceItem.Normal.BorderColor = Color.Transparent
          Else
            Me.Groups(iGroup).Items(iTile).AppearanceItem.Normal.BackColor = Color_
            Me.Groups(iGroup).Items(iTile).AppearanceItem.Normal.BorderColor = Color.Transparent
          End If
        End If
      Next

    Next

    '*** Apaga os grupos que já não existem
    For iGroup As Integer = Me.Groups.Count - 1 To 0 Step -1
      ' Walking backwards keeps the indexes of groups not yet visited valid while groups are
      ' removed; a group survives only when ExistsGroupList maps its name to a list entry.
      Dim tileGroup_ As DevExpress.XtraEditors.TileGroup = Me.Groups.Item(iGroup)
      Dim tileGroupML_ As MyTileGroup = ExistsGroupList(tileGroup_.Name)
      If tileGroupML_ Is Nothing Then
        Me.Groups.Remove(tileGroup_)
      Else
        '*** Apaga os Tiles que já não existem
        For iTile As Integer = tileGroup_.Items.Count - 1 To 0 Step -1
          Dim tileItemAux_ As DevExpress.XtraEditors.TileItem = tileGroup_.Items.Item(iTile)
          ' Each tile is checked against the tiles of every group, not only this one.
          Dim tileItemML_ As MyTile = ExistsTileList(tileItemAux_.Name)
          If tileItemML_ Is Nothing Then
            tileGroup_.Items.Remove(tileItemAux_)
          End If
        Next
      End If
    Next
    ' Item content animation starts only when at least one tile animates; the animation suspended
    ' at the start always resumes.
    If AnimateThereAreTiles Then
      Me.StartItemContentAnimation()
    End If
    Me.ResumeAnimation()
    Me.ResumeAnimationCore()
    Me.ResumeLayout()
  End Sub

  Private Sub MyTileLayout_RightItemClick(sender As Object, e As DevExpress.XtraEditors.TileItemEventArgs) Handles Me.RightItemClick
    ' Makes the right-clicked tile the selected one, so code that reads SelectedItem afterwards
    ' sees it.
    Me.SelectedItem = e.Item
  End Sub

  Private Shared SharedGenerator As Random = New Random()

  Public Shared Function RandomRGBColor() As Color
    ' One generator is shared by all calls, so calls in quick succession give different colours.
    ' The upper bound of Next is exclusive, so each channel falls in 0 to 254.
    Return Color.FromArgb(255, SharedGenerator.Next(0, 255), SharedGenerator.Next(0, 255), SharedGenerator.Next(0, 255))
  End Function
End Class
End Namespace
