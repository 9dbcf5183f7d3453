Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Errors

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Lanletia.GalveTor.Shared.Libraries.Errors", GetType(Errors).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrInterno() As String
            Get
                Return ResourceManager.GetString("ErrInterno", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrPesqInsucesso() As String
            Get
                Return ResourceManager.GetString("ErrPesqInsucesso", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrAllowNew() As String
            Get
                Return ResourceManager.GetString("ErrAllowNew", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrAllowUpdate() As String
            Get
                Return ResourceManager.GetString("ErrAllowUpdate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrAllowRemove() As String
            Get
                Return ResourceManager.GetString("ErrAllowRemove", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegistoAltOutroUt() As String
            Get
                Return ResourceManager.GetString("ErrRegistoAltOutroUt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNoList() As String
            Get
                Return ResourceManager.GetString("ErrNoList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrConfigList() As String
            Get
                Return ResourceManager.GetString("ErrConfigList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegCriado() As String
            Get
                Return ResourceManager.GetString("ErrRegCriado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegAlterado() As String
            Get
                Return ResourceManager.GetString("ErrRegAlterado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegApagado() As String
            Get
                Return ResourceManager.GetString("ErrRegApagado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegCriadoSemID() As String
            Get
                Return ResourceManager.GetString("ErrRegCriadoSemID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegAlteradoSemID() As String
            Get
                Return ResourceManager.GetString("ErrRegAlteradoSemID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrRegApagadoSemID() As String
            Get
                Return ResourceManager.GetString("ErrRegApagadoSemID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCampoObrig() As String
            Get
                Return ResourceManager.GetString("ErrCampoObrig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCampoInvalido() As String
            Get
                Return ResourceManager.GetString("ErrCampoInvalido", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCampoInt() As String
            Get
                Return ResourceManager.GetString("ErrCampoInt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCampoIgual() As String
            Get
                Return ResourceManager.GetString("ErrCampoIgual", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCamposObrig() As String
            Get
                Return ResourceManager.GetString("ErrCamposObrig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrEmailFormat() As String
            Get
                Return ResourceManager.GetString("ErrEmailFormat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrIPFormat() As String
            Get
                Return ResourceManager.GetString("ErrIPFormat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNumInterval() As String
            Get
                Return ResourceManager.GetString("ErrNumInterval", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNumMin() As String
            Get
                Return ResourceManager.GetString("ErrNumMin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNumMax() As String
            Get
                Return ResourceManager.GetString("ErrNumMax", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDateInterval() As String
            Get
                Return ResourceManager.GetString("ErrDateInterval", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDateMin() As String
            Get
                Return ResourceManager.GetString("ErrDateMin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDateMax() As String
            Get
                Return ResourceManager.GetString("ErrDateMax", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamAbs() As String
            Get
                Return ResourceManager.GetString("ErrTamAbs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamMax() As String
            Get
                Return ResourceManager.GetString("ErrTamMax", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamMin() As String
            Get
                Return ResourceManager.GetString("ErrTamMin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNoFill() As String
            Get
                Return ResourceManager.GetString("ErrNoFill", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamText() As String
            Get
                Return ResourceManager.GetString("ErrTamText", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCampoObrigDet() As String
            Get
                Return ResourceManager.GetString("ErrCampoObrigDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrCampoInvalidoDet() As String
            Get
                Return ResourceManager.GetString("ErrCampoInvalidoDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNumIntervalDet() As String
            Get
                Return ResourceManager.GetString("ErrNumIntervalDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNumMinDet() As String
            Get
                Return ResourceManager.GetString("ErrNumMinDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNumMaxDet() As String
            Get
                Return ResourceManager.GetString("ErrNumMaxDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDateIntervalDet() As String
            Get
                Return ResourceManager.GetString("ErrDateIntervalDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDateMinDet() As String
            Get
                Return ResourceManager.GetString("ErrDateMinDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDateMaxDet() As String
            Get
                Return ResourceManager.GetString("ErrDateMaxDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamAbsDet() As String
            Get
                Return ResourceManager.GetString("ErrTamAbsDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamMaxDet() As String
            Get
                Return ResourceManager.GetString("ErrTamMaxDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamMinDet() As String
            Get
                Return ResourceManager.GetString("ErrTamMinDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNoFillDet() As String
            Get
                Return ResourceManager.GetString("ErrNoFillDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrTamTextDet() As String
            Get
                Return ResourceManager.GetString("ErrTamTextDet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDuplicatedField() As String
            Get
                Return ResourceManager.GetString("ErrDuplicatedField", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrDuplicatedField2() As String
            Get
                Return ResourceManager.GetString("ErrDuplicatedField2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ErrNoMailAccountsDefined() As String
            Get
                Return ResourceManager.GetString("ErrNoMailAccountsDefined", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property MandatoryEmail() As String
            Get
                Return ResourceManager.GetString("MandatoryEmail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property InvalidEmail() As String
            Get
                Return ResourceManager.GetString("InvalidEmail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property InvalidEmails() As String
            Get
                Return ResourceManager.GetString("InvalidEmails", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
