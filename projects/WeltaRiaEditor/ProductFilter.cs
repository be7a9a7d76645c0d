/*
 * Holds one product filter's settings; ID, grouping ID and configurator context are nullable so
 * each can stay unset, and ToString shows Name.
 */
using TormeVex;
using ZALDETIA.DataServices;

namespace WeltaRiaEditor
{
    public class ProductFilter
    {
        #region Constants

        /// <summary>
        /// A limit offered to callers; nothing here enforces it on Name.
        /// </summary>
        public const int MaxNameLength = 50;

        #endregion

        public int? ID { get; set; }
        public int? PKClientGroupingID { get; set; }
        public string Name { get; set; }
        public string SecuritySettingName { get; set; }
        public WebConfiguratorContext? ConfiguratorContext { get; set; }
        public bool FilterDirection { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }
}
