/*
 * Holds three settable references, an application object, quote operations and programming points,
 * in one object; none is initialized here, so each stays null until assigned.
 */
using ZALDETIA.ApplicationObject;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
namespace BrataTec
{
    public class CommonParameters
    {
        public clsApplicationObject AppObject
        {
            get;
            set;
        }
        public SimpleQuoteOperations SimpleQuoteOperations
        {
            get;
            set;
        }
        public AProgrammingPoints ProgrammingPoints
        {
            get;
            set;
        }
    }
}
