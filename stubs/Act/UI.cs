// Stand-in for the CRM host program's user interface API (Act.UI, Act.UI.Core): the application
// object that a plug-in gets in OnLoad, its command bars (WinForms tool strips), commands and the
// detail view of the current record. Only the members that the plug-in calls, plus what the
// example host needs to log on, switch records and log off.
namespace Act.UI.Core
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    public class CommandBarControl
    {
        public enum ItemDisplayStyle
        {
            Text,
            Image,
            ImageAndText
        }

        internal readonly ToolStripButton Item = new ToolStripButton();

        public string UniqueName { get; protected set; }

        public ItemDisplayStyle DisplayStyle
        {
            get { return (ItemDisplayStyle)(Item.DisplayStyle - 1); }
            set { Item.DisplayStyle = (ToolStripItemDisplayStyle)(value + 1); }
        }
    }

    public class CommandBarButton : CommandBarControl
    {
        public CommandBarButton(string caption, string toolTip, object owner, string uniqueName, Icon icon)
            : this(caption, toolTip, owner, uniqueName, icon.ToBitmap(), null)
        {
        }

        /// <summary>
        /// largeImage is dropped and only image goes on the tool strip button, whereas the host
        /// uses the large image for large toolbar buttons.
        /// </summary>
        public CommandBarButton(string caption, string toolTip, object owner, string uniqueName, Image image, Image largeImage)
        {
            UniqueName = uniqueName;
            Item.Name = uniqueName;
            Item.Text = caption;
            Item.ToolTipText = toolTip;
            Item.Image = image;
        }
    }

    public class ControlCollection
    {
        private readonly CommandBar bar;

        internal ControlCollection(CommandBar bar)
        {
            this.bar = bar;
        }

        public CommandBarControl this[string uniqueName]
        {
            get { return bar.Controls.FirstOrDefault(c => c.UniqueName == uniqueName); }
        }

        public void Add(CommandBarControl control)
        {
            bar.Controls.Add(control);
            control.Item.Click += (sender, e) => bar.App.RunCommand(control.UniqueName);
            bar.ToolStrip.Items.Add(control.Item);
        }

        public void Remove(CommandBarControl control)
        {
            bar.Controls.Remove(control);
            bar.ToolStrip.Items.Remove(control.Item);
        }
    }

    /// <summary>One toolbar of the host window.</summary>
    public class CommandBar
    {
        internal readonly List<CommandBarControl> Controls = new List<CommandBarControl>();
        internal readonly ActApplication App;

        internal CommandBar(ActApplication app, string name)
        {
            App = app;
            ToolStrip = new ToolStrip { Name = name, Text = name };
            ToolStrip.Items.Add(new ToolStripLabel(name));
            ControlCollection = new ControlCollection(this);
        }

        public ToolStrip ToolStrip { get; private set; }

        public ControlCollection ControlCollection { get; private set; }
    }

    public class CommandBarCollection
    {
        private readonly Dictionary<string, CommandBar> bars = new Dictionary<string, CommandBar>();

        public CommandBar this[string name]
        {
            get { return bars[name]; }
        }

        public IEnumerable<CommandBar> All
        {
            get { return bars.Values; }
        }

        internal void Add(CommandBar bar)
        {
            bars.Add(bar.ToolStrip.Name, bar);
        }
    }
}

namespace Act.UI
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Forms;
    using Act.Framework;
    using Act.Framework.Companies;
    using Act.Framework.Contacts;
    using Act.Framework.Database;
    using Act.Framework.Groups;
    using Act.UI.Core;

    public delegate void CommandHandler(string command);

    public enum RegisterType
    {
        ToolListeners
    }

    public interface IPlugin
    {
        void OnLoad(ActApplication actApp);

        void OnUnLoad();
    }

    public class ActApplicationState
    {
        public Contact CurrentContact { get; internal set; }

        public Company CurrentCompany { get; internal set; }

        public Group CurrentGroup { get; internal set; }
    }

    public class Explorer
    {
        public CommandBarCollection CommandBarCollection { get; } = new CommandBarCollection();
    }

    /// <summary>
    /// The detail view of the current record: its name and phone fields on a "Phones" tab of the
    /// TabControl "Tabs" in the panel "PanelTabs".
    /// </summary>
    public class DetailView : Form
    {
        private readonly ActApplication app;
        private readonly TextBox text = new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill };

        internal DetailView(ActApplication app, Type kind)
        {
            this.app = app;
            Kind = kind;
            Name = kind.Name + "DetailView";
            TopLevel = false;
            FormBorderStyle = FormBorderStyle.None;
            Dock = DockStyle.Fill;
            TabControl tabs = new TabControl { Name = "Tabs", Dock = DockStyle.Fill };
            tabs.TabPages.Add(new TabPage("Phones"));
            tabs.TabPages[0].Controls.Add(text);
            Panel panel = new Panel { Name = "PanelTabs", Dock = DockStyle.Fill };
            panel.Controls.Add(tabs);
            Controls.Add(panel);
        }

        internal Type Kind { get; private set; }

        public void RefreshView()
        {
            Record record = app.CurrentRecord;
            IEnumerable<FieldDescriptor> fields = record is Contact ? app.ActFramework.Contacts.Fields.Cast<FieldDescriptor>()
                : record is Company ? app.ActFramework.Companies.Fields.Cast<FieldDescriptor>() : app.ActFramework.Groups.Fields;
            List<string> lines = new List<string> { record.GetType().Name + ": " + record.Name };
            foreach (FieldDescriptor field in fields.Where(f => f.ACTFieldType == FieldDataType.Phone))
            {
                Act.Framework.Phones.PhoneNumber number = app.ActFramework.PhoneManager.GetPhoneNumberFieldDescriptor(field.Name).GetValue(record);
                lines.Add(field.DisplayName + ": " + (number == null ? "" : "+" + number.CountryCode + " " + number.FormattedNumber));
            }
            text.Text = string.Join(Environment.NewLine, lines);
        }
    }

    public class ActApplication
    {
        private readonly Dictionary<string, CommandHandler> commands = new Dictionary<string, CommandHandler>();
        private readonly List<DetailView> views = new List<DetailView>();

        public ActApplication(ActFramework framework, string productVersion, IEnumerable<string> toolBars)
        {
            ActFramework = framework;
            ProductVersion = productVersion;
            foreach (string name in toolBars)
            {
                Explorer.CommandBarCollection.Add(new CommandBar(this, name));
            }
        }

        public event EventHandler AfterLogon;

        public event EventHandler BeforeLogoff;

        public event EventHandler CurrentViewChanged;

        public ActFramework ActFramework { get; private set; }

        public ActApplicationState ApplicationState { get; } = new ActApplicationState();

        public string ProductVersion { get; private set; }

        public Explorer Explorer { get; } = new Explorer();

        public DetailView CurrentView { get; private set; }

        internal Record CurrentRecord { get; private set; }

        public void RegisterCommand(string command, CommandHandler handler, RegisterType type)
        {
            commands[command] = handler;
        }

        public void RevokeCommand(string command)
        {
            commands.Remove(command);
        }

        /// <summary>Runs the handler registered for a command, as a click on its button does.</summary>
        public void RunCommand(string command)
        {
            CommandHandler handler;
            if (commands.TryGetValue(command, out handler))
            {
                handler(command);
            }
        }

        public void Logon()
        {
            AfterLogon?.Invoke(this, EventArgs.Empty);
        }

        public void Logoff()
        {
            BeforeLogoff?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Makes a contact, company or group the current record and shows it; a change between
        /// the views of contacts, companies and groups raises CurrentViewChanged.
        /// </summary>
        public void ShowRecord(Record record)
        {
            CurrentRecord = record;
            if (record is Contact)
            {
                ApplicationState.CurrentContact = (Contact)record;
            }
            else if (record is Company)
            {
                ApplicationState.CurrentCompany = (Company)record;
            }
            else
            {
                ApplicationState.CurrentGroup = (Group)record;
            }
            DetailView view = views.FirstOrDefault(v => v.Kind == record.GetType());
            if (view == null)
            {
                view = new DetailView(this, record.GetType());
                views.Add(view);
            }
            view.RefreshView();
            if (view != CurrentView)
            {
                CurrentView = view;
                CurrentViewChanged?.Invoke(this, EventArgs.Empty);
            }
        }
    }
}
