/*
 * Menu item that stores two extra values next to the usual ToolStripMenuItem behaviour: an EDML
 * element and a value of any type. Both are plain fields with no checks or change events, and they
 * stay null until a caller sets them.
 */
using ZALDETIA.EDMLCore;
using System.Windows.Forms;
using static System.Collections.Specialized.BitVector32;

namespace ZALDETIA.EDMLDesigner.Controls
{
    public class EDMLTypeToolStripMenuItem : ToolStripMenuItem
    {

        private AEDMLElement oEDMLElement;
        private object oTypeValue;

        public EDMLTypeToolStripMenuItem()
            : base()
        {

        }

        public EDMLTypeToolStripMenuItem(string Text)
            : base(Text)
        {
            
        }

        public AEDMLElement EDMLElement
        {
            set
            {
                oEDMLElement = value;
            }
            get
            {
                return oEDMLElement;
            }
        }

        /// <summary>
        /// Stored as object, so readers must cast it back to whatever type the caller put in.
        /// </summary>
        public object TypeValue
        {
            set
            {
                oTypeValue = value;
            }
            get
            {
                return oTypeValue;
            }
        }


    }
}
