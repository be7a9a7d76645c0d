/*
 * Rule action that points at an entry door group by ID and records where the glass image sits; it
 * defaults to group 0 and InFrontOfSlab. Copy and DeepCopy give the same result: the base
 * information is copied first, then both values.
 */
using System.Data;
using System.Windows.Forms;

using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.Participants;

namespace WeltaRiaEditor
{
    public class EntryDoorRuleAction : ActionInformation
    {
        /// <summary>
        /// Id of the entry Door Rule
        /// </summary>
        int m_iTargetEntryDoorGroupID = 0;

        GlassImageLocation m_eGlassLocation = GlassImageLocation.InFrontOfSlab;

        /// <summary>
        /// FieldName (Not used) (UFID)
        /// </summary>
        public int EntryDoorRuleActionID;

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public EntryDoorRuleAction()
            : base()
        {
        }

        #endregion

        #region properties

        public GlassImageLocation GlassLocation
        {
            get { return m_eGlassLocation; }
            set { m_eGlassLocation = value; }
        }

        public int TargetEntryDoorGroupID
        {
            get { return m_iTargetEntryDoorGroupID; }
            set { m_iTargetEntryDoorGroupID = value; }
        }

        #endregion

        public override void Copy(ActionInformation SourceObject)
        {
            DeepCopy(SourceObject);
        }

        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);

            // The source must be an EntryDoorRuleAction. Any other ActionInformation makes the
            // cast give null, and the next line throws NullReferenceException.
            EntryDoorRuleAction lhs1 = SourceObject as EntryDoorRuleAction;

            this.TargetEntryDoorGroupID = lhs1.TargetEntryDoorGroupID;
            this.GlassLocation = lhs1.GlassLocation;
        }
    }
}
