// Example host program: does the CRM host program's part for the plug-in and no more. It reads a
// data file (sample.xml beside it, or the file named on the command line), fills the host
// stand-in's in-memory database, writes into the registry what the host's installer and Windows
// would have, loads the plug-ins from PlugIns/ beside it, logs on and shows the current record
// with the detail toolbars; closing the window logs off.
namespace ExampleHost
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Windows.Forms;
    using System.Xml.Linq;
    using Act.Framework;
    using Act.Framework.Companies;
    using Act.Framework.Contacts;
    using Act.Framework.Database;
    using Act.Framework.Groups;
    using Act.Framework.Phones;
    using Act.Framework.Teams;
    using Act.Framework.Users;
    using Act.UI;
    using Microsoft.Win32;

    public static class Host
    {
        private const string CountryList = @"Software\Microsoft\Windows\CurrentVersion\Telephony\Country List";

        [STAThread]
        public static void Main(string[] args)
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            XElement data = XDocument.Load(args.Length > 0 ? args[0] : Path.Combine(folder, "sample.xml")).Root;
            ActApplication app = Start(data);
            AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
            {
                string file = Path.Combine(folder, "PlugIns", new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            List<IPlugin> plugins = Directory.GetFiles(Path.Combine(folder, "PlugIns"), "*.dll").SelectMany(f => LoadPlugIns(app, Assembly.LoadFrom(f))).ToList();
            app.Logon();
            Application.Run(new HostWindow(app, data, plugins));
        }

        /// <summary>Fills the database from the data file and writes the registry.</summary>
        public static ActApplication Start(XElement data)
        {
            ActFramework framework = new ActFramework();
            PhoneManager phones = framework.PhoneManager;
            Registry.LocalMachine.DeleteSubKeyTree(CountryList, false);
            foreach (XElement country in data.Elements("country"))
            {
                phones.AddCountry((string)country.Attribute("name"), (int)country.Attribute("code"));
                // Windows keeps further values under each country key, such as its dialing rules;
                // this host writes only the country code and the name.
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(CountryList + @"\" + (string)country.Attribute("id")))
                {
                    key.SetValue("CountryCode", (int)country.Attribute("code"));
                    key.SetValue("Name", (string)country.Attribute("name"));
                }
            }
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Act\Install"))
            {
                key.SetValue("Language", (string)data.Attribute("language"));
                key.SetValue("InstallPath", (string)data.Attribute("installPath"));
            }
            foreach (XElement field in data.Elements("field"))
            {
                string name = (string)field.Attribute("name"), display = (string)field.Attribute("display");
                FieldDataType type = (FieldDataType)Enum.Parse(typeof(FieldDataType), (string)field.Attribute("type"));
                switch ((string)field.Attribute("kind"))
                {
                    case "contact": framework.Contacts.Fields.Add(new ContactFieldDescriptor(name, display, type)); break;
                    case "company": framework.Companies.Fields.Add(new CompanyFieldDescriptor(name, display, type)); break;
                    default: framework.Groups.Fields.Add(new GroupFieldDescriptor(name, display, type)); break;
                }
            }
            foreach (XElement element in data.Elements().Where(e => new[] { "contact", "company", "group" }.Contains(e.Name.LocalName)))
            {
                Record record = Add(framework, element.Name.LocalName);
                record.Name = (string)element.Attribute("name");
                foreach (XElement value in element.Elements("value"))
                {
                    string country = (string)value.Attribute("country");
                    record.Values[(string)value.Attribute("field")] = country == null ? (object)value.Value
                        : new PhoneNumber(value.Value, new string(value.Value.Where(char.IsDigit).ToArray()), MaskOf(phones, country), (int)value.Attribute("code"));
                }
            }
            XElement user = data.Element("user");
            framework.CurrentUser = new User
            {
                Name = (string)user.Attribute("name"),
                Role = new Role { Name = (string)user.Attribute("role") },
                MyRecord = framework.Contacts.Records.FirstOrDefault(c => c.Name == (string)user.Attribute("record"))
            };
            foreach (XElement element in data.Elements("team"))
            {
                Team team = new Team { Name = (string)element.Attribute("name") };
                if (((string)element.Attribute("members")).Split(';').Contains(framework.CurrentUser.Name))
                {
                    team.Roster.Add(framework.CurrentUser);
                }
                framework.Teams.Teams.Add(team);
            }
            framework.SupplementalFileManager.Workgroup.Path = (string)data.Attribute("workgroup");
            framework.SessionManager = new SessionManager((string)data.Attribute("connectionString"));
            return new ActApplication(framework, (string)data.Attribute("productVersion"), data.Elements("toolbar").Select(t => t.Value));
        }

        /// <summary>Creates each type of the assembly that implements IPlugin and calls its OnLoad.</summary>
        public static IEnumerable<IPlugin> LoadPlugIns(ActApplication app, Assembly assembly)
        {
            List<IPlugin> plugins = assembly.GetTypes().Where(t => typeof(IPlugin).IsAssignableFrom(t) && !t.IsAbstract).Select(t => (IPlugin)Activator.CreateInstance(t)).ToList();
            plugins.ForEach(p => p.OnLoad(app));
            return plugins;
        }

        private static Record Add(ActFramework framework, string kind)
        {
            switch (kind)
            {
                case "contact": Contact contact = new Contact(); framework.Contacts.Records.Add(contact); return contact;
                case "company": Company company = new Company(); framework.Companies.Records.Add(company); return company;
                default: Group group = new Group(); framework.Groups.Records.Add(group); return group;
            }
        }

        private static Mask MaskOf(PhoneManager phones, string country)
        {
            return phones.GetAllMasks().FirstOrDefault(m => m.Country.Name == country)
                ?? phones.AddMask("%%%%%%%%%%%%%%%%%%%%", phones.GetAllCountries().First(c => c.Name == country), false);
        }
    }

    /// <summary>The host window: the detail toolbars, the records and the current record's view.</summary>
    public class HostWindow : Form
    {
        public HostWindow(ActApplication app, XElement data, List<IPlugin> plugins)
        {
            Text = "Example host";
            Size = new System.Drawing.Size(800, 500);
            Panel viewPanel = new Panel { Dock = DockStyle.Fill };
            ListBox records = new ListBox { Dock = DockStyle.Left, Width = 220, FormattingEnabled = true };
            ActFramework framework = app.ActFramework;
            records.Items.AddRange(framework.Contacts.Records.Cast<Record>().Concat(framework.Companies.Records).Concat(framework.Groups.Records).ToArray());
            records.Format += (sender, e) => e.Value = e.ListItem.GetType().Name + ": " + ((Record)e.ListItem).Name;
            Controls.Add(viewPanel);
            Controls.Add(records);
            foreach (Act.UI.Core.CommandBar bar in app.Explorer.CommandBarCollection.All)
            {
                Controls.Add(bar.ToolStrip);
            }
            records.SelectedIndexChanged += (sender, e) =>
            {
                Record record = (Record)records.SelectedItem;
                app.ShowRecord(record);
                foreach (XElement toolbar in data.Elements("toolbar"))
                {
                    app.Explorer.CommandBarCollection[toolbar.Value].ToolStrip.Visible = (string)toolbar.Attribute("kind") == record.GetType().Name.ToLower();
                }
                viewPanel.Controls.Clear();
                viewPanel.Controls.Add(app.CurrentView);
                app.CurrentView.Show();
            };
            records.SelectedIndex = 0;
            FormClosed += (sender, e) =>
            {
                app.Logoff();
                plugins.ForEach(p => p.OnUnLoad());
            };
        }
    }
}
