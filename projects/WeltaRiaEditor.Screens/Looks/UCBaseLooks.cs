using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Looks Setup's base looks page (the editor's frmLooksSetup): the base looks of a configuration with the
    /// configuration's ratios they allow checked, added and saved through the data access (SaveBaseLooks,
    /// UpdateBaseLooks). Written from the form's calls. NeedToCheckedID names the base look to
    /// select when the page is loaded (-1: the first); a new base look raises OnBaseLookCountChanged.
    /// </summary>
    public class UCBaseLooks : UCLookSetupBase
    {
        public delegate void BaseLookdCountChangedEventHandler();

        public event BaseLookdCountChangedEventHandler OnBaseLookCountChanged;

        public int NeedToCheckedID { get; set; } = -1;

        public UCBaseLooks(EditorAppObject AO) : base(AO, "base look", "Name", true) { }

        protected override int CheckedID => NeedToCheckedID;

        protected override IEnumerable<object> GetItems(RatioConfiguration configuration) => m_AO.DataAccess.GetAllBaseLooks(configuration);

        protected override IEnumerable<object> GetLinkChoices(RatioConfiguration configuration) => m_AO.DataAccess.GetAllRatios(configuration);

        protected override bool IsLinked(object item, object choice)
        {
            int baseLookID = ((BaseLooks)item).BaseLookID;
            return baseLookID != 0 && m_AO.DataAccess.GetBaseLookToRatiosByBaseLookID(baseLookID).Any(link => link.RatioID == ((Ratios)choice).RatioID);
        }

        protected override object NewItem(RatioConfiguration configuration) => new BaseLooks { Name = "New Base Look", LookConfiguration = (int)configuration };

        protected override int IdOf(object item) => ((BaseLooks)item).BaseLookID;

        protected override void Save(object item, List<object> links)
        {
            var baseLook = (BaseLooks)item;
            if (baseLook.BaseLookID == 0)
                m_AO.DataAccess.SaveBaseLooks(baseLook, links.Cast<Ratios>().ToList());
            else
                m_AO.DataAccess.UpdateBaseLooks(baseLook, links.Cast<Ratios>().ToList());
        }

        protected override void CountChanged() => OnBaseLookCountChanged?.Invoke();
    }
}
