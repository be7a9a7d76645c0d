// Stand-in for MindFusion Scheduling's contact (third-party scheduling library, not served by any
// registry): a person that appointments and resource groups name. Only the members that the
// tree's callers use.
namespace MindFusion.Scheduling
{
    public class Contact
    {
        public string Id { get; set; }

        public string FirstName { get; set; }

        public string LastName { get; set; }

        public string Name { get; set; }
    }
}
