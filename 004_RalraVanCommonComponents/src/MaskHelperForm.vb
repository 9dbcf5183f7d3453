' The form lets a user choose a DevExpress mask type and edit mask for a RepositoryItemTextEdit,
' and preview the result in a test editor before it is written back. Shared arrays of
' PredefinedMask samples are grouped by MaskType in allMasksSet. The combo box lists the types in
' the same order as maskTypesArray, so a selected index maps straight back to a MaskType. Choosing
' a type reloads the sample list, and choosing a sample fills the edit-mask box. Each change
' rebuilds a MaskProperties from the repository item's mask plus the current choices and applies
' it to the preview. The built mask is copied back to RepositoryItem only when the form closes
' with OK.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository

Public Class MaskHelperForm
    Inherits APopUpForm

#Region "Properties"

    ''' <summary>
    ''' The editor settings being edited. Callers set this before showing the form: its Mask
    ''' supplies the starting type and edit mask, its other mask settings carry into the result, and
    ''' it receives the result on OK.
    ''' </summary>
    Public Property RepositoryItem() As RepositoryItemTextEdit
        Get
            Return _repositoryItem
        End Get
        Set(ByVal value As RepositoryItemTextEdit)
            _repositoryItem = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for RepositoryItem; it stays Nothing until a caller assigns it.
    ''' </summary>
    Private _repositoryItem As RepositoryItemTextEdit
#End Region

#Region "Methods"

    ''' <summary>
    ''' One sample entry: ShortDescription labels it in the list, FullDescription is shown under the
    ''' list as an explanation or example, and EditMask is copied into the edit-mask box when the
    ''' entry is picked.
    ''' </summary>
    Public Structure PredefinedMask
        Public ShortDescription As String
        Public FullDescription As String
        Public EditMask As String

        Public Sub New(ByVal shortDesc As String, ByVal fullDesc As String, ByVal editMaskText As String)
            Me.ShortDescription = shortDesc
            Me.FullDescription = fullDesc
            Me.EditMask = editMaskText
        End Sub

        ''' <summary>
        ''' listMasks is bound directly to PredefinedMask arrays, so this return value is the text
        ''' each list row shows.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ShortDescription
        End Function
    End Structure

    ''' <summary>
    ''' Holds every MaskType except Custom, in the order Enum.GetValues returns them; position i
    ''' matches combo item i. It is shared, but each constructor rebuilds it.
    ''' </summary>
    Private Shared maskTypesArray As ArrayList
    ''' <summary>
    ''' Maps a MaskType to its sample array. A type with no entry looks up as Nothing, so the sample
    ''' list gets no data source for it.
    ''' </summary>
    Private Shared allMasksSet As IDictionary

#Region "Masks Samples Definition"
    ''' <summary>
    ''' Samples in Simple mask syntax. Each FullDescription is a literal value that fits the mask,
    ''' e.g. "123-456-789" for "000-000-000". Shared initializers run once per type load, so these
    ''' GetDictionaryValue lookups are not repeated for each new form.
    ''' </summary>
    Private Shared simpleMasksSet() As PredefinedMask = New PredefinedMask() _
    { _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Telémovel"), "123-456-789", "000-000-000"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Extenção"), "15023", "99999"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Segurança Social"), "555555555", "000000000"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Código postal (cidade)"), "9062", "0000"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Código postal"), "0628-000", "0000-999"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data"), "03/24/99", "99/99/00"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora completa"), "04:15:34PM", "90:00:00>LL"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora simples"), "21:45", "90:00")}

    ''' <summary>
    ''' The same labels and example values as simpleMasksSet, written in Regular syntax with \d and
    ''' ? in place of the Simple placeholders. The two arrays are kept parallel entry by entry.
    ''' </summary>
    Private Shared regularMasksSet() As PredefinedMask = New PredefinedMask() _
    { _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Telémovel"), "123-456-789", "\d\d\d-\d\d\d-\d\d\d"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Extenção"), "15023", "\d?\d?\d?\d?\d?"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Segurança Social"), "555555555", "\d\d\d\d\d\d\d\d\d"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Código postal (cidade)"), "9062", "\d\d\d\d"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Código postal"), "9068-0000", "\d\d\d\d-\d?\d?\d?"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data"), "03/24/99", "\d?\d?/\d?\d?/\d\d"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora completa"), "04:15:34PM", "\d?\d:\d\d:\d\d>[AP]M"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora simples"), "21:45", "\d?\d:\d\d")}


    ''' <summary>
    ''' Full regular-expression samples, which unlike the Regular set may use alternation and
    ''' groups, e.g. "Yes|No" or "(AM|PM)". Several full descriptions join looked-up text with
    ''' literal example values appended through &amp;.
    ''' </summary>
    Private Shared regExMasksSet() As PredefinedMask = New PredefinedMask() _
    { _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora do dia"), DictionaryController.Instance.GetDictionaryValue("Hora do dia com formato 24H: 15:25 / 2:05 / 03:57"), _
            "(0?\d|1\d|2[0-3])\:[0-5]\d" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora do dia com segundos"), DictionaryController.Instance.GetDictionaryValue("Hora do dia no formato 24H com segundos: 12:45:10 / 3:00:01"), _
            "(0?\d|1\d|2[0-3]):[0-5]\d:[0-5]\d" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora do dia (AM/PM)"), DictionaryController.Instance.GetDictionaryValue("Hora do dia com format 12H: 1:35PM / 12:45AM"), _
            "(0?[1-9]|1[012]):[0-5]\d(AM|PM)" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora do dia com segundos (AM/PM)"), _
            DictionaryController.Instance.GetDictionaryValue("Hora do dia no formato 12H com segundos") & ": 10:03:10AM / 03:00:01PM", _
            "(0?[1-9]|1[012]):[0-5]\d:[0-5]\d(AM|PM)" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data"), DictionaryController.Instance.GetDictionaryValue("O dd/MM/yy ou dd/MM/yyyy do ano 1000 ao 3999") & ": 12/3/99" & "  /  " & "25/06/1800", _
            "([012]?[1-9]|[123]0|31)/(0?[1-9]|1[012])/([123][0-9])?[0-9][0-9]" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número de telefone"), DictionaryController.Instance.GetDictionaryValue("Número de telemovel com ou sem extenção") & ": (351) 234-152-207 / 265-342-422", _
            "(\(\d\d\d\) )?\d\d\d-\d\d\d-\d\d\d" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Extenção"), "15450", _
            "\d{0,5}" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Segurança social"), "555555555", _
            "\d\d\d\d\d\d\d\d\d" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("ódigo postal (cidade)"), "11200", _
            "\d\d\d\d" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Código postal"), "1120-000", _
            "\d\d\d\d-\d\d\d" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número decimal"), DictionaryController.Instance.GetDictionaryValue("Qualquer número decimal"), _
            "\d+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número hexadecimal"), DictionaryController.Instance.GetDictionaryValue("Qualquer número hexadecimal"), _
            "[0-9A-Fa-f]+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número octal"), DictionaryController.Instance.GetDictionaryValue("Qualquer número na base octal"), _
            "[0-7]+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número binário"), DictionaryController.Instance.GetDictionaryValue("Qualquer número binário"), _
            "[01]+"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Yes/No"), "Yes", _
            "Yes|No" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("True/False"), "True", _
            "True|False" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Símbolos"), DictionaryController.Instance.GetDictionaryValue("Qualquer símbolo"), _
            ".+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Letras alfabeto Latim"), DictionaryController.Instance.GetDictionaryValue("Qualquer letra do alfabeto latim"), _
            "[a-zA-Z]+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Letras"), DictionaryController.Instance.GetDictionaryValue("Qualquer letra"), _
            "\p{L}+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Letras maiúsculas"), DictionaryController.Instance.GetDictionaryValue("Qualquer letra maiúscula"), _
            "\p{Lu}+" _
        ), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Letras minúsculas"), DictionaryController.Instance.GetDictionaryValue("Qualquer letra minúscula"), _
            "\p{Ll}+" _
        )}

    ''' <summary>
    ''' Each EditMask is a standard .NET date/time format specifier, and its example is DateTime.Now
    ''' formatted with that same specifier. The example is computed once, when the shared fields
    ''' initialize, so it shows that moment in the culture current at that time. This array serves
    ''' both DateTime and DateTimeAdvancingCaret.
    ''' </summary>
    Private Shared dateTimeMasksSet() As PredefinedMask = New PredefinedMask() _
    { _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data simples"), DateTime.Now.ToString("d"), "d"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data completa"), DateTime.Now.ToString("D"), "D"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora simples"), DateTime.Now.ToString("t"), "t"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Hora completa"), DateTime.Now.ToString("T"), "T"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data completa com hora simples"), DateTime.Now.ToString("f"), "f"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data completa com hora completa"), DateTime.Now.ToString("F"), "F"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data/hora geral (hora simples)"), DateTime.Now.ToString("g"), "g"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data/hora geral (hora completa)"), DateTime.Now.ToString("G"), "G"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Dia e mês"), DateTime.Now.ToString("m"), "m"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("RFC1123"), DateTime.Now.ToString("r"), "r"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data/hora ordenável"), "Conforms to ISO 8601 " & Chr(10) & DateTime.Now.ToString("s"), "s"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Data/hora universal ordenável"), DateTime.Now.ToString("u"), "u"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Mês e ano"), DateTime.Now.ToString("y"), "y") _
    }

    ''' <summary>
    ''' These two texts must stay above numericMasksSet. Shared field initializers run in textual
    ''' order, and if they were moved below it, the &amp; concatenations would read Nothing and the
    ''' explanations would vanish from the examples.
    ''' </summary>
    Private Shared PercentMode1Explanation As String = "If Text is '12%' then EditValue=12"
    Private Shared PercentMode2Explanation As String = "If Text is '12%' then EditValue=0.12"

    ''' <summary>
    ''' The first three entries use standard TimeSpan specifiers and format one fixed tick count as
    ''' their example. The custom entries use looked-up text as the example instead. This array
    ''' serves both TimeSpan mask types.
    ''' </summary>
    Private Shared timeSpanMasksSet() As PredefinedMask = New PredefinedMask() _
    { _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Formato constante"), TimeSpan.FromTicks(99999999990000L).ToString("c"), "c"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Formato curto geral"), TimeSpan.FromTicks(99999999990000L).ToString("g"), "g"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Formato longo geral"), TimeSpan.FromTicks(99999999990000L).ToString("G"), "G"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Customizado: relógio"), DictionaryController.Instance.GetDictionaryValue("115 dias 17 horas 46 minutos"), "dd DD hh HH mm MM"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Customizado: relógio countdown"), DictionaryController.Instance.GetDictionaryValue("Faltam 115 dias"), "'Faltam' dd DD") _
    }

    ''' <summary>
    ''' Each example formats the same fixed Decimal values with the entry's own specifier, separated
    ''' by Chr(10), so the description shows how that specifier renders. Uppercase "P" entries are
    ''' paired with PercentMode1Explanation and lowercase "p" entries with PercentMode2Explanation.
    ''' </summary>
    Private Shared numericMasksSet() As PredefinedMask = New PredefinedMask() _
    { _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Moeda"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("c") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("c"), "c"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Decimal"), (123456789).ToString("d") & Chr(10) & (-12).ToString("d"), "d"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Ponto fixo"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("f") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("f"), "f"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("n") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("n"), "n"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 1"), PercentMode1Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p") & Chr(10) & (-1.23456789).ToString("p"), "P"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 2"), PercentMode2Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p") & Chr(10) & (-1.23456789).ToString("p"), "p"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Moeda inteira"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("c0") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("c0"), "c0"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Inteiro ponto fixo"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("f0") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("f0"), "f0"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número inteiro"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("n0") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("n0"), "n0"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 1 inteiro"), PercentMode1Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p0") & Chr(10) & (-1.23456789).ToString("p0"), "P0"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 2 inteiro"), PercentMode2Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p0") & Chr(10) & (-1.23456789).ToString("p0"), "p0"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Moeda com 2 casas decimais"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("c2") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("c2"), "c2"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Ponto fixo com 2 casas decimais"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("f2") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("f2"), "f2"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número com 2 casas decimais"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("n2") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("n2"), "n2"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 1 com 2 casas decimais"), PercentMode1Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p2") & Chr(10) & (-1.23456789).ToString("p2"), "P2"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 2 com 2 casas decimais"), PercentMode2Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p2") & Chr(10) & (-1.23456789).ToString("p2"), "p2"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Moeda com 3 casas decimais"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("c3") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("c3"), "c3"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Ponto fixo com 3 casas decimais"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("f3") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("f3"), "f3"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Número com 3 casas decimais"), New Decimal(-1395630315, 28744523, 0, False, 9).ToString("n3") & Chr(10) & New Decimal(12345678, 0, 0, True, 6).ToString("n3"), "n3"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 1 com 3 casas decimais"), PercentMode1Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p3") & Chr(10) & (-1.23456789).ToString("p3"), "P3"), _
        New PredefinedMask(DictionaryController.Instance.GetDictionaryValue("Modo percentagem 2 com 3 casas decimais"), PercentMode2Explanation & Chr(10) & New Decimal(123456789, 0, 0, False, 9).ToString("p3") & Chr(10) & (-1.23456789).ToString("p3"), "p3") _
     }

#End Region

    ''' <summary>
    ''' Rebuilds the shared lookup tables on every call. The AdvancingCaret types reuse the same
    ''' arrays as their plain counterparts, so both show identical samples.
    ''' </summary>
    Private Sub LoadMaskSettings()
        allMasksSet = New System.Collections.Specialized.ListDictionary()
        allMasksSet.Add(MaskType.Simple, simpleMasksSet)
        allMasksSet.Add(MaskType.Regular, regularMasksSet)
        allMasksSet.Add(MaskType.RegEx, regExMasksSet)
        allMasksSet.Add(MaskType.DateTime, dateTimeMasksSet)
        allMasksSet.Add(MaskType.DateTimeAdvancingCaret, dateTimeMasksSet)
        allMasksSet.Add(MaskType.TimeSpan, timeSpanMasksSet)
        allMasksSet.Add(MaskType.TimeSpanAdvancingCaret, timeSpanMasksSet)
        allMasksSet.Add(MaskType.Numeric, numericMasksSet)

        ' Enum.GetValues returns the values ordered by their underlying value, and that order
        ' becomes the combo order.
        Dim maskTypes As MaskType() = CType([Enum].GetValues(GetType(MaskType)), MaskType())
        maskTypesArray = New ArrayList(maskTypes.Length)
        For Each currentMaskType As MaskType In maskTypes
            ' Custom is left out of the list, so it never appears in the combo. A repository item
            ' whose mask type is Custom gets index 0 preselected when the form is shown.
            If currentMaskType <> MaskType.Custom Then
                maskTypesArray.Add(currentMaskType)
            End If
        Next currentMaskType
        ' Display names for the combo; GetEnumNameByValue falls back to the enum's own name for
        ' any type not added here.
        enumNameKeeper = New System.Collections.Specialized.ListDictionary()
        enumNameKeeper.Add(MaskType.None, DictionaryController.Instance.GetDictionaryValue("Nenhuma"))
        enumNameKeeper.Add(MaskType.DateTime, DictionaryController.Instance.GetDictionaryValue("Data/hora"))
        enumNameKeeper.Add(MaskType.DateTimeAdvancingCaret, DictionaryController.Instance.GetDictionaryValue("Data/hora com preenchimento intuitivo"))
        enumNameKeeper.Add(MaskType.Numeric, DictionaryController.Instance.GetDictionaryValue("Numérico"))
        enumNameKeeper.Add(MaskType.RegEx, DictionaryController.Instance.GetDictionaryValue("RegEx"))
        enumNameKeeper.Add(MaskType.Regular, DictionaryController.Instance.GetDictionaryValue("Regular"))
        enumNameKeeper.Add(MaskType.Simple, DictionaryController.Instance.GetDictionaryValue("Simples"))
    End Sub

    ''' <summary>
    ''' Filled by LoadMaskSettings, which must have run before GetEnumNameByValue is called, or this
    ''' lookup is still Nothing.
    ''' </summary>
    Private Shared enumNameKeeper As IDictionary

    ''' <summary>
    ''' Returns the looked-up display name when the type is a key in enumNameKeeper.
    ''' MaskType.TimeSpan, for example, is not a key, so its enum name "TimeSpan" is returned as is.
    ''' </summary>
    Private Shared Function GetEnumNameByValue(ByVal val As Object) As String
        If enumNameKeeper.Contains(val) Then
            Return enumNameKeeper(val).ToString()
        Else
            Return (val.ToString())
        End If
    End Function

#End Region

#Region "Ctor"

    ''' <summary>
    ''' LoadMaskSettings has to run before the loop because it fills maskTypesArray. The items are
    ''' added in that array's order, which keeps combo indexes and mask types aligned.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' HTML is enabled so the <b> tag in the notice below renders as bold text; wrapping and
        ' vertical auto-size let the label grow to fit the whole notice.
        Me.LabelControl1.AllowHtmlString = True
        Me.LabelControl1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl1.AutoSizeMode = LabelAutoSizeMode.Vertical
        Me.LabelControl1.Text = "<b>Formatos de máscara ainda não disponíveis na introdução de resultados.</b>"

        LoadMaskSettings()
        For Each currentMaskType As MaskType In maskTypesArray
            maskTypeCombobox.Properties.Items.Add(GetEnumNameByValue(currentMaskType))
        Next currentMaskType
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Combo index i resolves to maskTypesArray(i). With nothing selected (-1), the result is
    ''' MaskType.None.
    ''' </summary>
    Public Function GetSelectedMaskType() As MaskType
        If maskTypeCombobox.SelectedIndex > -1 Then
            Return CType(maskTypesArray(maskTypeCombobox.SelectedIndex), MaskType)
        End If

        Return MaskType.None
    End Function

    ''' <summary>
    ''' Returns the explanation shown under the combo. Types without a case here, such as the
    ''' TimeSpan types, get an empty string.
    ''' </summary>
    Private Shared Function GetMaskTypeDescription(ByVal maskTypeValue As MaskType) As String
        Select Case maskTypeValue
            Case MaskType.None
                Return DictionaryController.Instance.GetDictionaryValue("Sem máscara definida")
            Case MaskType.DateTime, MaskType.DateTimeAdvancingCaret
                Return DictionaryController.Instance.GetDictionaryValue("Máscaras para introduzir datas e/ou hora")
            Case MaskType.Numeric
                Return DictionaryController.Instance.GetDictionaryValue("Máscaras para introduzir valores numéricos")
            Case MaskType.RegEx
                Return DictionaryController.Instance.GetDictionaryValue("Expressões regulares")
            Case MaskType.Regular
                Return DictionaryController.Instance.GetDictionaryValue("Expressões regulares simples (sem alternação)")
            Case MaskType.Simple
                Return DictionaryController.Instance.GetDictionaryValue("Máscaras para introduzir valores de formato fixo (ex.: número telemóvel)")
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Reloads the sample list for the chosen type and clears the list selection and the
    ''' description. The edit-mask text is only selected, not cleared, so the user's current mask
    ''' survives a type change and is then previewed under the new type.
    ''' </summary>
    Private Sub DoOnMaskTypeChanged()
        Dim selectedMaskType As MaskType = Me.GetSelectedMaskType()

        labelMaskTypeDescription.Text = GetMaskTypeDescription(selectedMaskType)
        listMasks.BeginUpdate()
        Try
            ' Yields Nothing for a type with no samples, which leaves the list empty.
            listMasks.DataSource = allMasksSet(selectedMaskType)
            listMasks.SelectedIndex = -1
            labelMaskDescription.Text = "-"
        Finally
            listMasks.EndUpdate()
        End Try

        ' Selecting the existing text means the next keystrokes replace the old mask.
        editEditMask.SelectAll()
        DoUpdateSample()
    End Sub

    ''' <summary>
    ''' Copies the repository item's settings into the preview editor, then tries to create a mask
    ''' manager for the combined mask. If that fails, the preview shows the error read-only and the
    ''' method returns before any mask is applied. Otherwise the mask is applied and the preview is
    ''' seeded with a value passed through the manager.
    ''' </summary>
    Private Sub DoUpdateSample()
        editTest.Properties.Assign(RepositoryItem)
        Dim resultMaskProperties As MaskProperties = GetResultMask()

        Dim manager As DevExpress.Data.Mask.MaskManager = Nothing
        Try

            ' MaskType.None needs no manager; manager stays Nothing, and the value is later
            ' assigned without conversion.
            If resultMaskProperties.MaskType <> MaskType.None Then
                manager = resultMaskProperties.CreateDefaultMaskManager()
                If manager Is Nothing Then
                    ' Format argument {0} is the mask type and {1} the edit mask. The exception is
                    ' caught just below, so its message ends up displayed in the preview.
                    Throw New NotImplementedException(String.Format(CultureInfo.InvariantCulture, _
                        "The manager cannot be created for the mask {1} of {0} type. Specify another type of mask or implement the TextEdit.CreateManager method.", _
                        resultMaskProperties.MaskType, resultMaskProperties.EditMask))
                End If
            End If
        Catch e As Exception
            ' Every exception raised while building the manager, including the one thrown above,
            ' lands here. The mask is switched off so the message can be shown as plain text, and
            ' the editor is made read-only so the user cannot type into an error message.
            editTest.Properties.Mask.MaskType = MaskType.None
            editTest.Properties.ReadOnly = True
            editTest.EditValue = e.Message
            editTest.ErrorText = e.Message

            Return
        End Try


        ' The mask is applied only after manager creation has succeeded, so a failing mask never
        ' reaches the preview's mask settings.
        editTest.Properties.Mask.Assign(resultMaskProperties)
        editTest.Properties.ReadOnly = False

        ' The preview starts from the owning editor's current value, when the repository item has
        ' an owner.
        Dim value As Object = Nothing
        If RepositoryItem.OwnerEdit IsNot Nothing Then
            value = RepositoryItem.OwnerEdit.EditValue
        End If
        ' When no value is available, each type gets a default it can handle: the current
        ' date/time for DateTime types, Decimal.Zero for Numeric, and an empty string for
        ' everything else. For example, a Numeric mask with no owner previews as zero formatted by
        ' the mask.
        If value Is Nothing Then
            Select Case resultMaskProperties.MaskType
                Case MaskType.DateTime, MaskType.DateTimeAdvancingCaret
                    value = Date.Now
                    Exit Select
                Case MaskType.Numeric
                    value = Decimal.Zero
                    Exit Select
                Case Else
                    value = String.Empty
                    Exit Select
            End Select
        End If

        ' With a manager, the value goes in through SetInitialEditValue and is read back through
        ' GetCurrentEditValue, so the preview holds the value as the mask manager converts it.
        If manager Is Nothing Then
            editTest.EditValue = value
        Else
            manager.SetInitialEditValue(value)
            editTest.EditValue = manager.GetCurrentEditValue()
        End If

        ' Clears any error text left by an earlier failed attempt or an earlier invalid input.
        editTest.ErrorText = String.Empty
    End Sub

    ''' <summary>
    ''' Copies all of the repository item's mask settings, then overrides the type and, unless the
    ''' type is None, the edit mask with the current UI values. For None the previous EditMask is
    ''' kept. Both the preview and the final write-back use this method, so what the user previews
    ''' is what gets saved.
    ''' </summary>
    Private Function GetResultMask() As MaskProperties
        Dim mask As MaskProperties = New MaskProperties()
        mask.Assign(RepositoryItem.Mask)

        mask.MaskType = GetSelectedMaskType()
        If mask.MaskType <> MaskType.None Then
            mask.EditMask = editEditMask.Text
        End If

        Return mask
    End Function

#End Region

#Region "Events"

    ''' <summary>
    ''' Any change of type in the combo reloads the samples and the preview.
    ''' </summary>
    Private Sub maskTypeCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles maskTypeCombobox.SelectedIndexChanged
        DoOnMaskTypeChanged()
    End Sub

    ''' <summary>
    ''' When shown, the form preselects the repository item's current type, falling back to index 0
    ''' when that type is not listed, such as Custom, and restores its edit mask. Setting
    ''' SelectedIndex can already trigger a refresh through the combo handler, but that refresh runs
    ''' before the edit mask is restored. The explicit call afterwards refreshes again with the
    ''' restored mask, and also covers the case where the index did not change.
    ''' </summary>
    Private Sub MaskHelperForm_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            If RepositoryItem IsNot Nothing Then
                Dim index As Integer = maskTypesArray.IndexOf(RepositoryItem.Mask.MaskType)
                If index < 0 Then
                    index = 0
                End If

                maskTypeCombobox.SelectedIndex = index
                editEditMask.Text = RepositoryItem.Mask.EditMask
            End If
            DoOnMaskTypeChanged()
        End If
    End Sub

    ''' <summary>
    ''' Typing in the edit-mask box refreshes the preview only while a sample is selected in the
    ''' list.
    ''' </summary>
    Private Sub editEditMask_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles editEditMask.EditValueChanged
        If listMasks.SelectedIndex >= 0 Then
            DoUpdateSample()
        End If
    End Sub

    Private Sub listMasks_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listMasks.SelectedIndexChanged
        If listMasks.SelectedIndex >= 0 Then
            ' The cast relies on DataSource being one of the PredefinedMask arrays from
            ' allMasksSet. The list index matches the array index because the list is bound
            ' directly to that array.
            Dim item As PredefinedMask = CType(listMasks.DataSource, PredefinedMask())(listMasks.SelectedIndex)
            editEditMask.Text = item.EditMask
            labelMaskDescription.Text = item.FullDescription
        End If
        ' Runs even when the selection is cleared (-1), so the preview follows the list state
        ' either way.
        DoUpdateSample()
    End Sub

    ''' <summary>
    ''' NoAction suppresses the editor's default handling of an invalid entry; the error text is
    ''' copied onto the preview instead, which keeps the preview usable while the mask is being
    ''' tried out.
    ''' </summary>
    Private Sub editTest_InvalidValue(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs) Handles editTest.InvalidValue
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.NoAction
        editTest.ErrorText = e.ErrorText
    End Sub

    ''' <summary>
    ''' The result is written back only for DialogResult.OK. Any other close leaves
    ''' RepositoryItem.Mask as it was.
    ''' </summary>
    Private Sub MaskHelperForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            RepositoryItem.Mask.Assign(GetResultMask())
        End If
    End Sub

#End Region

End Class
