/*
 * Reports UTF-8 as the writer's encoding, so XML written through it declares utf-8 rather than
 * StringWriter's UTF-16.
 */
namespace ReportingShared
{
    using System.IO;
    using System.Text;

    public class Utf8StringWriter : StringWriter
    {
        public override Encoding Encoding
        {
            get
            {
                return Encoding.UTF8;
            }
        }
    }
}
