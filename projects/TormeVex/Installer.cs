using System;

namespace TormeVex
{
    /// <summary>An installer who can be planned for, or did, the installation of a line item.</summary>
    public class Installer
    {
        public Installer()
        {
        }

        public Installer(Guid id)
        {
            this.ID = id;
        }

        public Guid ID { get; set; }

        public string Name { get; set; }

        public string Address1 { get; set; }

        public string Address2 { get; set; }

        public string City { get; set; }

        public string State { get; set; }

        public string Zip { get; set; }

        public string Phone { get; set; }

        public string Fax { get; set; }

        public string Email { get; set; }
    }
}
