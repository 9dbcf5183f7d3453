// Stand-in for DevExpress AIIntegration (WinForms): the extensions container that holds the registered Microsoft.Extensions.AI
// IChatClient and exception handler, text extensions (system prompt + the control's text sent to the chat client, the answer
// returned as TextResponse), and the context-menu behaviours that put the answer back into a RichEditControl / memo / text edit
// (directly, or through a plain request dialog). The prompts are the stand-in's own wording.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using DevExpress.AIIntegration.Desktop;
using DevExpress.AIIntegration.Extensions;
using DevExpress.AIIntegration.WinForms;
using DevExpress.AIIntegration.WinForms.Controls;
using DevExpress.Utils.Behaviors;
using DevExpress.Utils.Menu;
using Microsoft.Extensions.AI;

namespace DevExpress.AIIntegration
{
    public enum SummarizationMode { Abstractive, Extractive }

    public interface IAIExceptionHandler { void ProcessException(AIExceptionArgs args); }

    public partial class AIExceptionArgs : EventArgs
    {
        public AIExceptionArgs(Exception exception) { Exception = exception; }
        public Exception Exception { get; }
    }

    /// <summary>Holds the chat client, the exception handler and the request type → extension registrations.</summary>
    public partial class AIExtensionsStorage : IServiceProvider
    {
        private readonly Dictionary<Type, Func<IServiceProvider, object>> extensions = new Dictionary<Type, Func<IServiceProvider, object>>();
        internal IChatClient ChatClient;
        internal IAIExceptionHandler ExceptionHandler;

        public void Register<TRequest, TExtension>(Func<IServiceProvider, TExtension> factory)
        {
            extensions[typeof(TRequest)] = factory != null ? sp => factory(sp) : (Func<IServiceProvider, object>)(sp => Activator.CreateInstance(typeof(TExtension), sp));
        }

        /// <summary>The extension registered for a request type (built-in: custom prompts), or null.</summary>
        public object GetExtension(Type requestType)
        {
            return extensions.TryGetValue(requestType, out var make) ? make(this) : null;
        }

        public object GetService(Type serviceType)
        {
            if (serviceType == typeof(IChatClient)) return ChatClient;
            if (serviceType == typeof(IAIExceptionHandler)) return ExceptionHandler;
            return serviceType.IsInstanceOfType(this) ? this : null;
        }

        internal void HandleException(Exception ex)
        {
            if (ExceptionHandler == null) throw ex;
            ExceptionHandler.ProcessException(new AIExceptionArgs(ex));
        }
    }

    public static partial class AIExtensionsContainerDesktop
    {
        public static AIExtensionsStorage Default { get; } = new AIExtensionsStorage();
        public static void RegisterChatClient(this AIExtensionsStorage container, IChatClient client) => container.ChatClient = client;
        public static void RegisterAIExceptionHandler(this AIExtensionsStorage container, IAIExceptionHandler handler) => container.ExceptionHandler = handler;
    }

    public static partial class AIIntegration
    {
        public static int ChatMaxTokensDefault { get; set; } = 4096;
        public static float ChatTemperatureDefault { get; set; } = 0.7f;
        public static CustomPromptExtension CreateCustomPromptExtension(IServiceProvider container) => new CustomPromptExtension(container ?? AIExtensionsContainerDesktop.Default);
    }
}

namespace DevExpress.AIIntegration.Extensions
{
    public interface IAIExtension<TRequest, TResponse> { Task<TResponse> ExecuteAsync(TRequest request, CancellationToken cancellationToken = default); }

    public partial class RequestOptions
    {
        public float? Temperature { get; set; }
    }

    public partial class TextRequest
    {
        public TextRequest(string text) { Text = text ?? ""; }
        public string Text { get; }
        public RequestOptions Options { get; } = new RequestOptions();
    }

    public partial class CustomPromptRequest : TextRequest
    {
        public CustomPromptRequest(string prompt, string text) : base(text) { Prompt = prompt ?? ""; }
        public string Prompt { get; }
    }

    public partial class TextResponse
    {
        public TextResponse(string text) { Text = text ?? ""; }
        public string Text { get; }
        public override string ToString() => Text;
    }

    /// <summary>Sends the system prompt and the request's text to the registered chat client and returns its answer.</summary>
    public abstract partial class ChangeTextExtension<TRequest> : IAIExtension<TRequest, TextResponse> where TRequest : TextRequest
    {
        private readonly IServiceProvider serviceProvider;
        protected ChangeTextExtension(IServiceProvider serviceProvider) { this.serviceProvider = serviceProvider ?? AIExtensionsContainerDesktop.Default; }

        protected abstract string GetSystemPrompt(TRequest request);

        public virtual async Task<TextResponse> ExecuteAsync(TRequest request, CancellationToken cancellationToken = default)
        {
            var client = serviceProvider.GetService(typeof(IChatClient)) as IChatClient
                ?? throw new InvalidOperationException("No IChatClient is registered (AIExtensionsContainerDesktop.RegisterChatClient).");
            var messages = new List<ChatMessage> { new ChatMessage(ChatRole.System, GetSystemPrompt(request)), new ChatMessage(ChatRole.User, request.Text) };
            var options = new ChatOptions
            {
                Temperature = request.Options.Temperature ?? AIIntegration.ChatTemperatureDefault,
                MaxOutputTokens = AIIntegration.ChatMaxTokensDefault,
            };
            var response = await client.GetResponseAsync(messages, options, cancellationToken).ConfigureAwait(true);
            return new TextResponse(response.Text);
        }
    }

    public partial class CustomPromptExtension : ChangeTextExtension<CustomPromptRequest>
    {
        public CustomPromptExtension(IServiceProvider serviceProvider) : base(serviceProvider) { }
        protected override string GetSystemPrompt(CustomPromptRequest request) => request.Prompt;
    }

    /// <summary>The extension of a built-in behaviour: one fixed system prompt.</summary>
    internal sealed class PromptExtension : ChangeTextExtension<TextRequest>
    {
        private readonly string prompt;
        internal PromptExtension(IServiceProvider sp, string prompt) : base(sp) { this.prompt = prompt; }
        protected override string GetSystemPrompt(TextRequest request) => prompt;
    }

    /// <summary>Runs a prompt typed in the request dialog.</summary>
    public partial class TextExecutor
    {
        private readonly Func<string, CancellationToken, Task<TextResponse>> execute;
        public TextExecutor(Func<string, CancellationToken, Task<TextResponse>> execute) { this.execute = execute; }
        public Task<TextResponse> ExecuteAsync(string prompt, CancellationToken cancellationToken) => execute(prompt, cancellationToken);
    }
}

namespace DevExpress.AIIntegration.Desktop
{
    [Flags]
    public enum CustomAIRequestControlButtons { None = 0, Copy = 1, Replace = 2, InsertAbove = 4, InsertBelow = 8, Custom = 16, All = Copy | Replace | InsertAbove | InsertBelow }
}

namespace DevExpress.AIIntegration.Localization
{
    public enum AIIntegrationStringId { DXAIBehavior_CustomPromptCaption }

    public static partial class AIIntegrationLocalizer
    {
        /// <summary>
        /// Builds the text from the id's own name instead of returning the active localizer's
        /// string, as the DevExpress localizer does. For DXAIBehavior_CustomPromptCaption,
        /// everything up to the underscore and the word Caption are dropped, which leaves
        /// CustomPrompt. A space then goes before each capital after the first, which gives Custom
        /// Prompt.
        /// </summary>
        public static string GetString(AIIntegrationStringId id)
        {
            var name = id.ToString();
            name = name.Substring(name.IndexOf('_') + 1).Replace("Caption", "");
            return string.Concat(name.Select((c, i) => i > 0 && char.IsUpper(c) ? " " + c : c.ToString()));
        }
    }
}

namespace DevExpress.AIIntegration.WinForms
{
    /// <summary>What the request dialog needs of a behaviour source.</summary>
    public interface IAIBehaviorSource { CustomAIRequestControlButtons ControlButtons { get; } }

    public partial class CustomizeMenuEventArgs : EventArgs
    {
        public CustomizeMenuEventArgs() { }
        public CustomizeMenuEventArgs(DXPopupMenu menu) { Menu = menu; }
        public DXPopupMenu Menu { get; set; }
    }

    public partial class LanguageInfo
    {
        public LanguageInfo(string culture) { Culture = culture ?? ""; }
        public string Culture { get; }
        public string Name { get { try { return System.Globalization.CultureInfo.GetCultureInfo(Culture).EnglishName; } catch { return Culture; } } }
        public override string ToString() => Name;
    }

    /// <summary>The control side of an AI behaviour: the text it sends and where the answer goes.</summary>
    public abstract partial class ChangeTextBehaviorSourceBase : IAIBehaviorSource, IDisposable
    {
        protected ChangeTextBehaviorSourceBase() { }

        public abstract Control Control { get; }
        public abstract string GetText();
        public abstract void ReplaceText(string text);
        public abstract void InsertTextAbove(string text);
        public abstract void InsertTextBelow(string text);
        public virtual CustomAIRequestControlButtons ControlButtons => CustomAIRequestControlButtons.All;
        public virtual bool IsOperationAllowed => Control != null && !string.IsNullOrWhiteSpace(GetText());
        public virtual bool UseDialog => false;

        public event EventHandler<CustomizeMenuEventArgs> CustomizeMenu;
        protected void RaiseCustomizeMenu(object sender, CustomizeMenuEventArgs e) => CustomizeMenu?.Invoke(sender, e);

        public virtual void Dispose() { }

        /// <summary>Raises CustomizeMenu when the control's shared right-click menu (see ControlMenus) opens.</summary>
        internal Action<DXPopupMenu> HookRightClick(Control control)
        {
            Action<DXPopupMenu> hook = menu => RaiseCustomizeMenu(control, new CustomizeMenuEventArgs(menu));
            ControlMenus.For(control).Showing += hook;
            return hook;
        }
    }

    /// <summary>One right-click menu per plain control (and its inner editors), filled by every AI source attached to it, shown
    /// by the editor's MenuManager (or the standard one).</summary>
    internal sealed class ControlMenus
    {
        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<Control, ControlMenus> menus = new System.Runtime.CompilerServices.ConditionalWeakTable<Control, ControlMenus>();
        internal event Action<DXPopupMenu> Showing;

        internal static ControlMenus For(Control control) => menus.GetValue(control, c =>
        {
            var hook = new ControlMenus();
            MouseEventHandler up = (s, e) =>
            {
                if (e.Button != MouseButtons.Right) return;
                var menu = new DXPopupMenu();
                hook.Showing?.Invoke(menu);
                if (menu.Items.Count > 0) ((c as XtraEditors.BaseEdit)?.MenuManager as IDXMenuManager ?? MenuManagerHelper.Standard).ShowPopupMenu(menu, (Control)s, e.Location);
            };
            c.MouseUp += up;
            // A text edit raises its own MouseUp for its inner box.
            if (!(c is XtraEditors.TextEdit)) foreach (Control child in c.Controls) child.MouseUp += up;
            return hook;
        });
    }

    /// <summary>A RichEditControl as an AI source: its text is sent, and the answer replaces it or goes above/below it.</summary>
    public partial class RichEditTextModificationBehaviorSourceBase : ChangeTextBehaviorSourceBase
    {
        private readonly XtraRichEdit.RichEditControl edit;
        public RichEditTextModificationBehaviorSourceBase(XtraRichEdit.RichEditControl source)
        {
            edit = source;
            edit.PopupMenuShowing += OnPopupMenuShowing;
        }
        private void OnPopupMenuShowing(object sender, XtraRichEdit.PopupMenuShowingEventArgs e) => RaiseCustomizeMenu(sender, new CustomizeMenuEventArgs(e.Menu));
        public override Control Control => edit;
        public override string GetText() => edit.Text;
        public override void ReplaceText(string text) => edit.Text = text;
        public override void InsertTextAbove(string text) => edit.Text = text + Environment.NewLine + edit.Text;
        public override void InsertTextBelow(string text) => edit.Text = edit.Text + Environment.NewLine + text;
        public override void Dispose() => edit.PopupMenuShowing -= OnPopupMenuShowing;
    }

    /// <summary>A memo (or text) edit as an AI source: its Text is sent and replaced.</summary>
    public partial class MemoEditChangeTextBehaviorSourceBase : ChangeTextBehaviorSourceBase
    {
        private readonly Control edit;
        private readonly Action<DXPopupMenu> hook;
        public MemoEditChangeTextBehaviorSourceBase(XtraEditors.MemoEdit source) : this((Control)source) { }
        internal MemoEditChangeTextBehaviorSourceBase(Control source) { edit = source; hook = HookRightClick(source); }
        public override void Dispose() => ControlMenus.For(edit).Showing -= hook;
        public override Control Control => edit;
        public override string GetText() => edit.Text;
        public override void ReplaceText(string text) => edit.Text = text;
        public override void InsertTextAbove(string text) => edit.Text = text + Environment.NewLine + edit.Text;
        public override void InsertTextBelow(string text) => edit.Text = edit.Text + Environment.NewLine + text;
    }

    public partial class ChangeTextBehaviorProperties { public float? Temperature { get; set; } }
    public partial class SummarizeBehaviorProperties : ChangeTextBehaviorProperties { public SummarizationMode SummarizationMode { get; set; } }
    public partial class TranslateBehaviorProperties : ChangeTextBehaviorProperties { public IEnumerable<LanguageInfo> Languages { get; set; } = new LanguageInfo[0]; }

    /// <summary>An AI behaviour: a context-menu item on its source's control that sends the text to an extension and puts the answer back.</summary>
    public abstract partial class ChangeTextBehaviorBase : Behavior
    {
        protected ChangeTextBehaviorBase(Type behaviorSourceType, float? temperature) : this(behaviorSourceType, temperature, new ChangeTextBehaviorProperties()) { }
        internal ChangeTextBehaviorBase(Type behaviorSourceType, float? temperature, ChangeTextBehaviorProperties properties)
        {
            BehaviorSourceType = behaviorSourceType;
            Properties = properties;
            Properties.Temperature = temperature;
        }

        public Type BehaviorSourceType { get; }
        public ChangeTextBehaviorProperties Properties { get; }
        public ChangeTextBehaviorSourceBase BehaviorSource { get; private set; }

        protected abstract string MenuCaption { get; }
        /// <summary>System prompt of a built-in behaviour (null: the behaviour builds its own requests).</summary>
        internal virtual string SystemPrompt => null;

        /// <summary>Takes the registered source, or wraps a RichEditControl / text edit target that has none.</summary>
        protected internal override void OnAttach(object source)
        {
            BehaviorSource = source as ChangeTextBehaviorSourceBase
                ?? (source is XtraRichEdit.RichEditControl rich ? new RichEditTextModificationBehaviorSourceBase(rich)
                : source is XtraEditors.TextEdit text ? new MemoEditChangeTextBehaviorSourceBase((Control)text) : (ChangeTextBehaviorSourceBase)null);
            if (BehaviorSource != null) BehaviorSource.CustomizeMenu += OnCustomizeMenu;
        }

        protected internal override void OnDetach()
        {
            if (BehaviorSource != null) { BehaviorSource.CustomizeMenu -= OnCustomizeMenu; BehaviorSource.Dispose(); }
            BehaviorSource = null;
        }

        private void OnCustomizeMenu(object sender, CustomizeMenuEventArgs e)
        {
            // A grid view's source raises it without a menu: the items go to the menu the view is showing.
            var menu = e.Menu ?? (sender as XtraGrid.Views.Grid.GridView)?.MenuShowing?.Menu;
            if (menu == null || BehaviorSource == null || !BehaviorSource.IsOperationAllowed) return;
            menu.Items.Add(CreateDXMenuItem());
        }

        protected virtual DXMenuItem CreateDXMenuItem() => new DXMenuItem(MenuCaption, async (s, e) => await ProcessMenuItem(s, e));

        /// <summary>Default action: the dialog (when the source asks for one) or the built-in prompt run on the source's text.</summary>
        protected virtual Task ProcessMenuItem(object sender, EventArgs e)
        {
            if (BehaviorSource.UseDialog)
            {
                using (var dialog = GetDialogForm(new TextExecutor((prompt, token) => Ask(prompt ?? SystemPrompt, token))))
                    dialog.ShowDialog();
                return Task.CompletedTask;
            }
            return ExecuteRequestBehaviorBased(new PromptExtension(QueryIAIExtensionsContainer(), SystemPrompt), new TextRequest(BehaviorSource.GetText()));
        }

        internal Task<TextResponse> Ask(string prompt, CancellationToken token)
        {
            var request = new CustomPromptRequest(prompt, BehaviorSource.GetText());
            request.Options.Temperature = Properties.Temperature;
            return AIIntegration.CreateCustomPromptExtension(QueryIAIExtensionsContainer()).ExecuteAsync(request, token);
        }

        protected virtual void InitControl(AIRequestControl requestControl)
        {
            requestControl.OriginalText = BehaviorSource.GetText();
            requestControl.EnableButtons(BehaviorSource.ControlButtons);
        }

        /// <summary>Runs a request through an extension: the answer replaces the source's text, or is shown in the dialog when the source uses one.</summary>
        protected async Task ExecuteRequestBehaviorBased<TRequest>(IAIExtension<TRequest, TextResponse> extension, TRequest request) where TRequest : TextRequest
        {
            var container = QueryIAIExtensionsContainer();
            if (request.Options.Temperature == null) request.Options.Temperature = Properties.Temperature;
            try
            {
                if (BehaviorSource.UseDialog)
                {
                    using (var dialog = GetDialogForm(new TextExecutor((p, t) => extension.ExecuteAsync(request, t))))
                    {
                        dialog.RequestControl.RunOnShow = true;
                        dialog.ShowDialog();
                    }
                    return;
                }
                var response = await extension.ExecuteAsync(request, CancellationToken.None);
                BehaviorSource.ReplaceText(response.Text);
            }
            catch (Exception ex) { container.HandleException(ex); }
        }

        protected AIRequestDialogForm GetDialogForm(TextExecutor executor)
        {
            var form = new AIRequestDialogForm(executor, BehaviorSource, QueryIAIExtensionsContainer()) { Text = MenuCaption };
            InitControl(form.RequestControl);
            return form;
        }

        protected AIExtensionsStorage QueryIAIExtensionsContainer() => AIExtensionsContainerDesktop.Default;
    }

    /// <summary>A built-in behaviour: one menu item, or a sub-menu of variants, each a system prompt.</summary>
    public abstract partial class PromptBehaviorBase : ChangeTextBehaviorBase
    {
        internal PromptBehaviorBase(ChangeTextBehaviorProperties properties) : base(null, null, properties) { }
        internal virtual IEnumerable<KeyValuePair<string, string>> Variants => null;

        protected override DXMenuItem CreateDXMenuItem()
        {
            var variants = Variants?.ToList();
            if (variants == null) return base.CreateDXMenuItem();
            var sub = new DXSubMenuItem(MenuCaption);
            foreach (var v in variants)
                sub.Items.Add(new DXMenuItem(v.Key, async (s, e) => await ExecuteRequestBehaviorBased(new PromptExtension(QueryIAIExtensionsContainer(), v.Value), new TextRequest(BehaviorSource.GetText()))));
            return sub;
        }

        protected override Behavior Clone() => (Behavior)MemberwiseClone();
    }

    public partial class ChangeStyleBehavior : PromptBehaviorBase
    {
        public ChangeStyleBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Change Style";
        internal override IEnumerable<KeyValuePair<string, string>> Variants => new[] { "Formal", "Casual", "Academic", "Business", "Technical", "Journalistic" }
            .Select(s => new KeyValuePair<string, string>(s, $"Rewrite the text in a {s.ToLowerInvariant()} style. Keep its language and meaning. Answer with the rewritten text only."));
    }

    public partial class ChangeToneBehavior : PromptBehaviorBase
    {
        public ChangeToneBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Change Tone";
        internal override IEnumerable<KeyValuePair<string, string>> Variants => new[] { "Friendly", "Professional", "Confident", "Straightforward", "Empathic" }
            .Select(s => new KeyValuePair<string, string>(s, $"Rewrite the text in a {s.ToLowerInvariant()} tone. Keep its language and meaning. Answer with the rewritten text only."));
    }

    public partial class ExpandBehavior : PromptBehaviorBase
    {
        public ExpandBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Expand";
        internal override string SystemPrompt => "Expand the text with more detail, in its language. Answer with the expanded text only.";
    }

    public partial class ExplainBehavior : PromptBehaviorBase
    {
        public ExplainBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Explain";
        internal override string SystemPrompt => "Explain the text in simple words, in its language. Answer with the explanation only.";
    }

    public partial class ProofreadBehavior : PromptBehaviorBase
    {
        public ProofreadBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Proofread";
        internal override string SystemPrompt => "Correct the spelling, grammar and punctuation of the text without changing its meaning or language. Answer with the corrected text only.";
    }

    public partial class ShortenBehavior : PromptBehaviorBase
    {
        public ShortenBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Shorten";
        internal override string SystemPrompt => "Shorten the text, keeping its meaning and language. Answer with the shortened text only.";
    }

    public partial class SummarizeBehavior : PromptBehaviorBase
    {
        public SummarizeBehavior() : base(new SummarizeBehaviorProperties()) { }
        public new SummarizeBehaviorProperties Properties => (SummarizeBehaviorProperties)base.Properties;
        protected override string MenuCaption => "Summarize";
        internal override string SystemPrompt => Properties.SummarizationMode == SummarizationMode.Extractive
            ? "Summarize the text by picking its key sentences unchanged, in its language. Answer with the summary only."
            : "Summarize the text in its language. Answer with the summary only.";
    }

    public partial class TranslateBehavior : PromptBehaviorBase
    {
        public TranslateBehavior() : base(new TranslateBehaviorProperties()) { }
        public new TranslateBehaviorProperties Properties => (TranslateBehaviorProperties)base.Properties;
        protected override string MenuCaption => "Translate";
        internal override IEnumerable<KeyValuePair<string, string>> Variants => (Properties.Languages ?? new LanguageInfo[0])
            .Select(l => new KeyValuePair<string, string>(l.Name, $"Translate the text into {l.Name} ({l.Culture}). Answer with the translation only."));
    }

    public partial class CustomRequestBehavior : PromptBehaviorBase
    {
        public CustomRequestBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Ask AI";
        protected override Task ProcessMenuItem(object sender, EventArgs e)
        {
            using (var dialog = GetDialogForm(new TextExecutor(Ask)))
            {
                dialog.RequestControl.EnableUserInput();
                dialog.ShowDialog();
            }
            return Task.CompletedTask;
        }
    }

    /// <summary>Describes images: the stand-in's documents hold no images, so the item never shows.</summary>
    public partial class GenerateImageDescriptionBehavior : PromptBehaviorBase
    {
        public GenerateImageDescriptionBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Generate Image Description";
        protected internal override void OnAttach(object source) { }
    }

    /// <summary>Pastes clipboard text into a form's fields: not rebuilt (no menu item).</summary>
    public partial class SmartPasteBehavior : PromptBehaviorBase
    {
        public SmartPasteBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Smart Paste";
        protected internal override void OnAttach(object source) { }
    }

    /// <summary>AI search of ribbon/accordion items: not rebuilt (the normal search stays).</summary>
    public partial class SmartSearchBehavior : PromptBehaviorBase
    {
        public SmartSearchBehavior() : base(new ChangeTextBehaviorProperties()) { }
        protected override string MenuCaption => "Smart Search";
        protected internal override void OnAttach(object source) { }
    }

    /// <summary>Registers the sources of the built-in behaviours for RichEditControl, MemoEdit and TextEdit.</summary>
    public static partial class BehaviorInitializer
    {
        private static bool done;
        public static void Initialize()
        {
            if (done) return;
            done = true;
            RegisterAll<ChangeStyleBehavior>(); RegisterAll<ChangeToneBehavior>(); RegisterAll<ExpandBehavior>(); RegisterAll<ExplainBehavior>();
            RegisterAll<ProofreadBehavior>(); RegisterAll<ShortenBehavior>(); RegisterAll<SummarizeBehavior>(); RegisterAll<TranslateBehavior>();
            RegisterAll<CustomRequestBehavior>(); RegisterAll<GenerateImageDescriptionBehavior>();
        }

        private static void RegisterAll<TBehavior>() where TBehavior : Behavior
        {
            BehaviorManager.Register<XtraRichEdit.RichEditControl, TBehavior, RichEditTextModificationBehaviorSourceBase>(c => new RichEditTextModificationBehaviorSourceBase(c));
            BehaviorManager.Register<XtraEditors.MemoEdit, TBehavior, MemoEditChangeTextBehaviorSourceBase>(c => new MemoEditChangeTextBehaviorSourceBase(c));
            BehaviorManager.Register<XtraEditors.TextEdit, TBehavior, MemoEditChangeTextBehaviorSourceBase>(c => new MemoEditChangeTextBehaviorSourceBase((Control)c));
        }
    }
}

namespace DevExpress.AIIntegration.WinForms.Controls
{
    /// <summary>The request panel: original text, an optional prompt, Send, the answer, and buttons that put the answer into the source.</summary>
    public partial class AIRequestControl : UserControl
    {
        private readonly TextBox original = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Top, Height = 120 };
        private readonly TextBox prompt = new TextBox { Dock = DockStyle.Top, Visible = false };
        private readonly TextBox result = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };
        private readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
        internal TextExecutor Executor;
        internal ChangeTextBehaviorSourceBase Source;
        internal AIExtensionsStorage Storage;
        internal bool RunOnShow;

        public AIRequestControl()
        {
            Controls.Add(result);
            Controls.Add(prompt);
            Controls.Add(original);
            Controls.Add(buttons);
            AddButton("Send", async () => await Send());
            Load += async (s, e) => { if (RunOnShow) await Send(); };
        }

        public string OriginalText { get => original.Text; set => original.Text = value ?? ""; }
        public string ResultText => result.Text;

        public void EnableUserInput() => prompt.Visible = true;

        public void EnableButtons(CustomAIRequestControlButtons which)
        {
            if ((which & CustomAIRequestControlButtons.Replace) != 0) AddButton("Replace", () => Apply(t => Source.ReplaceText(t)));
            if ((which & CustomAIRequestControlButtons.InsertAbove) != 0) AddButton("Insert Above", () => Apply(t => Source.InsertTextAbove(t)));
            if ((which & CustomAIRequestControlButtons.InsertBelow) != 0) AddButton("Insert Below", () => Apply(t => Source.InsertTextBelow(t)));
            if ((which & (CustomAIRequestControlButtons.Copy | CustomAIRequestControlButtons.Custom)) != 0) AddButton("Copy", () => { if (result.Text.Length > 0) Clipboard.SetText(result.Text); });
        }

        private void Apply(Action<string> put)
        {
            if (Source == null || result.Text.Length == 0) return;
            put(result.Text);
            FindForm()?.Close();
        }

        private void AddButton(string caption, Action click)
        {
            var b = new Button { Text = caption, AutoSize = true };
            b.Click += (s, e) => click();
            buttons.Controls.Add(b);
        }

        internal async Task Send()
        {
            if (Executor == null) return;
            try
            {
                UseWaitCursor = true;
                result.Text = (await Executor.ExecuteAsync(prompt.Visible ? prompt.Text : null, CancellationToken.None))?.Text ?? "";
            }
            catch (Exception ex) { if (Storage != null) Storage.HandleException(ex); else throw; }
            finally { UseWaitCursor = false; }
        }
    }

    public partial class AIRequestDialogForm : Form
    {
        public AIRequestDialogForm(TextExecutor executor, ChangeTextBehaviorSourceBase source, AIExtensionsStorage container)
        {
            RequestControl = new AIRequestControl { Dock = DockStyle.Fill, Executor = executor, Source = source, Storage = container };
            Controls.Add(RequestControl);
            Size = new Size(640, 480);
            StartPosition = FormStartPosition.CenterParent;
        }
        public AIRequestControl RequestControl { get; }
    }
}
