// Stand-in for the CRM host program's framework API (Act.Framework and the namespaces below it):
// records, field descriptors, phone numbers, users and teams held in memory. Only the members
// that the plug-in calls, plus what the example host needs to fill the database.
namespace Act.Shared.Collections
{
    public class SortCriteria
    {
    }
}

namespace Act.Data
{
    public class CommandLoader
    {
        public CommandLoader(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; private set; }
    }
}

namespace Act.Framework.Database
{
    public enum FieldDataType
    {
        Character,
        Phone
    }
}

namespace Act.Framework
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Act.Framework.Companies;
    using Act.Framework.Contacts;
    using Act.Framework.Database;
    using Act.Framework.Groups;
    using Act.Framework.Phones;
    using Act.Framework.Teams;
    using Act.Framework.Users;

    /// <summary>A contact, company or group: a name and the values of its fields.</summary>
    public abstract class Record
    {
        public readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public Guid ID { get; } = Guid.NewGuid();

        public string Name { get; set; }
    }

    public class FieldDescriptor
    {
        public FieldDescriptor(string name, string displayName, FieldDataType type)
        {
            Name = name;
            DisplayName = displayName;
            ACTFieldType = type;
        }

        public string Name { get; private set; }

        public string DisplayName { get; private set; }

        public FieldDataType ACTFieldType { get; private set; }
    }

    /// <summary>The records and fields of one kind.</summary>
    public class RecordManager<TRecord, TField> where TRecord : Record where TField : FieldDescriptor
    {
        public readonly List<TRecord> Records = new List<TRecord>();
        public readonly List<TField> Fields = new List<TField>();

        protected IList<TRecord> ByID(Guid[] ids)
        {
            return ids.Select(id => Records.FirstOrDefault(r => r.ID == id)).Where(r => r != null).ToList();
        }
    }

    public class SessionManager
    {
        private readonly Act.Data.CommandLoader loader;

        public SessionManager(string connectionString)
        {
            loader = new Act.Data.CommandLoader(connectionString);
        }
    }

    public class Workgroup
    {
        public string Path { get; set; }
    }

    public class SupplementalFileManager
    {
        public Workgroup Workgroup { get; } = new Workgroup();
    }

    public class ActFramework
    {
        public ActFramework()
        {
            PhoneManager = new PhoneManager(this);
        }

        public ContactManager Contacts { get; } = new ContactManager();

        public CompanyManager Companies { get; } = new CompanyManager();

        public GroupManager Groups { get; } = new GroupManager();

        public PhoneManager PhoneManager { get; private set; }

        public TeamManager Teams { get; } = new TeamManager();

        public User CurrentUser { get; set; }

        public SupplementalFileManager SupplementalFileManager { get; } = new SupplementalFileManager();

        public SessionManager SessionManager { get; set; }
    }
}

namespace Act.Framework.Contacts
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using Act.Framework.Database;
    using Act.Shared.Collections;

    public class Contact : Record
    {
    }

    public class ContactFieldDescriptor : FieldDescriptor
    {
        public ContactFieldDescriptor(string name, string displayName, FieldDataType type) : base(name, displayName, type)
        {
        }
    }

    public class ContactList : ReadOnlyCollection<Contact>
    {
        public ContactList(IList<Contact> list) : base(list)
        {
        }
    }

    public class ContactManager : RecordManager<Contact, ContactFieldDescriptor>
    {
        public ContactList GetContactsByID(SortCriteria[] sortCriteria, Guid[] ids)
        {
            // sortCriteria is ignored here: the list keeps the order of ids and leaves out any id
            // with no record, whereas the host framework sorts the returned records by the given
            // criteria.
            return new ContactList(ByID(ids));
        }

        public ContactFieldDescriptor[] GetContactFieldDescriptors()
        {
            return Fields.ToArray();
        }
    }
}

namespace Act.Framework.Companies
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using Act.Framework.Database;
    using Act.Shared.Collections;

    public class Company : Record
    {
    }

    public class CompanyFieldDescriptor : FieldDescriptor
    {
        public CompanyFieldDescriptor(string name, string displayName, FieldDataType type) : base(name, displayName, type)
        {
        }
    }

    public class CompanyList : ReadOnlyCollection<Company>
    {
        public CompanyList(IList<Company> list) : base(list)
        {
        }
    }

    public class CompanyManager : RecordManager<Company, CompanyFieldDescriptor>
    {
        public CompanyList GetCompaniesByID(SortCriteria[] sortCriteria, Guid[] ids)
        {
            // As with contacts, sortCriteria is ignored in this stub, while the host framework
            // sorts the companies by it.
            return new CompanyList(ByID(ids));
        }

        public CompanyFieldDescriptor[] GetCompanyFieldDescriptors()
        {
            return Fields.ToArray();
        }
    }
}

namespace Act.Framework.Groups
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using Act.Framework.Database;
    using Act.Shared.Collections;

    public class Group : Record
    {
    }

    public class GroupFieldDescriptor : FieldDescriptor
    {
        public GroupFieldDescriptor(string name, string displayName, FieldDataType type) : base(name, displayName, type)
        {
        }
    }

    public class GroupList : ReadOnlyCollection<Group>
    {
        public GroupList(IList<Group> list) : base(list)
        {
        }
    }

    public class GroupManager : RecordManager<Group, GroupFieldDescriptor>
    {
        public GroupList GetGroupsByID(SortCriteria[] sortCriteria, Guid[] ids)
        {
            // sortCriteria is ignored for groups too, unlike the host framework, which orders the
            // result by it.
            return new GroupList(ByID(ids));
        }

        public GroupFieldDescriptor[] GetGroupFieldDescriptors()
        {
            return Fields.ToArray();
        }
    }
}

namespace Act.Framework.Users
{
    using System;

    public class Role
    {
        public string Name { get; set; }
    }

    public class User
    {
        public Guid ID { get; } = Guid.NewGuid();

        public string Name { get; set; }

        public Role Role { get; set; }

        /// <summary>The user's own contact record.</summary>
        public Act.Framework.Contacts.Contact MyRecord { get; set; }
    }
}

namespace Act.Framework.Teams
{
    using System.Collections.Generic;
    using Act.Framework.Users;

    public class Team
    {
        public string Name { get; set; }

        public List<User> Roster { get; } = new List<User>();
    }

    public class TeamManager
    {
        public List<Team> Teams { get; } = new List<Team>();
    }
}

namespace Act.Framework.Phones
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public class Country
    {
        public Country(string name, int code)
        {
            Name = name;
            Code = code;
        }

        public string Name { get; private set; }

        public int Code { get; private set; }
    }

    public class Mask
    {
        public string MaskText { get; set; }

        public Country Country { get; set; }

        public bool IsActive { get; set; }
    }

    public class PhoneNumber
    {
        public PhoneNumber(string formattedNumber, string rawNumber, Mask mask, int countryCode)
        {
            FormattedNumber = formattedNumber;
            RawNumber = rawNumber;
            Mask = mask;
            CountryCode = countryCode;
        }

        public string FormattedNumber { get; private set; }

        public string RawNumber { get; private set; }

        public Mask Mask { get; private set; }

        public int CountryCode { get; private set; }
    }

    /// <summary>Reads and writes one phone field of a contact, company or group.</summary>
    public class PhoneNumberFieldDescriptor
    {
        public PhoneNumberFieldDescriptor(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }

        public PhoneNumber GetValue(object record)
        {
            object value;
            ((Record)record).Values.TryGetValue(Name, out value);
            return value as PhoneNumber;
        }

        public void SetValue(object record, PhoneNumber value)
        {
            ((Record)record).Values[Name] = value;
        }
    }

    public class PhoneManager
    {
        private readonly ActFramework framework;
        private readonly List<Mask> masks = new List<Mask>();
        private readonly List<Country> countries = new List<Country>();

        public PhoneManager(ActFramework framework)
        {
            this.framework = framework;
        }

        /// <summary>The country field of the current user's own contact record.</summary>
        public string CountryNameFromMyRecord(bool refresh)
        {
            object country = null;
            if (framework.CurrentUser != null && framework.CurrentUser.MyRecord != null)
            {
                framework.CurrentUser.MyRecord.Values.TryGetValue("Country", out country);
            }
            return (country as string) ?? "";
        }

        public int GetCountryCodeFromCountry(string countryName)
        {
            Country country = countries.FirstOrDefault(c => c.Name == countryName);
            return country == null ? 0 : country.Code;
        }

        public PhoneNumberFieldDescriptor GetPhoneNumberFieldDescriptor(string fieldName)
        {
            return new PhoneNumberFieldDescriptor(fieldName);
        }

        public Mask[] GetAllMasks()
        {
            return masks.ToArray();
        }

        public Country[] GetAllCountries()
        {
            return countries.ToArray();
        }

        public Country AddCountry(string name, int code = 0)
        {
            Country country = new Country(name, code);
            countries.Add(country);
            return country;
        }

        public Mask AddMask(string maskText, Country country, bool isDefault)
        {
            Mask mask = new Mask { MaskText = maskText, Country = country, IsActive = true };
            masks.Add(mask);
            return mask;
        }
    }
}
