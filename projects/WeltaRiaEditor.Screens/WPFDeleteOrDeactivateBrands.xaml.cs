/*
 * A confirmation dialog for deactivating or deleting a brand, showing quote and user figures tied
 * to that brand. Initialize must run after construction and before the window is shown. It records
 * the brand and app object, parents the window to a native handle, picks the button and title text
 * from the requested status, and fills the labels from the data layer. The accept and cancel
 * buttons only set DialogResult, and QuotesTiedToBrand exposes the loaded quote count.
 */
namespace WeltaRiaEditor
{
    using TormeVex;
    using TormeVex.Brands;

    using System;

    using System.Windows;

    /// <summary>
    /// Interaction logic for WPFDeleteOrDeactivateBrands.xaml
    /// </summary>
    public partial class WPFDeleteOrDeactivateBrands : Window
    {
        private EditorAppObject m_oEditorAppObject;
        private Brand m_oSelectedBrand;

        public WPFDeleteOrDeactivateBrands()
        {
            InitializeComponent();
        }

        public void Initialize(WPFDeleteOrDeactivateBrandsInitializeParameters parameters, IntPtr handle)
        {
            m_oSelectedBrand = parameters.Brand;
            m_oEditorAppObject = parameters.EditorAppObject;

            UIHelper.SetWPFWindowWithParentHandle(this as Window, handle);
            // Only Inactive and Deleted are handled. Any other status throws before data is
            // loaded, so QuotesTiedToBrand keeps its default of 0.
            switch (parameters.NewStatus)
            {
                case BrandStatus.Inactive:
                    this.bAccept.Content = "Deactivate";
                    this.Title = "Deactivate Brand";
                    break;

                case BrandStatus.Deleted:
                    this.bAccept.Content = "Delete";
                    this.Title = "Delete Brand";
                    break;

                default:
                    throw new NotImplementedException();
            }

            // -1 marks the count as not yet loaded. Both branches below replace it, so it survives
            // only if the data call throws.
            this.QuotesTiedToBrand = -1;

            DeactivationQuoteDataForBrandInformation dataStructure = m_oEditorAppObject.DataAccess.GetDeactivationQuoteDataForBrand(m_oSelectedBrand.BrandID);
            // A null result means no quote data exists for the brand. Every label then shows "None
            // found" and the count becomes 0, which tells an empty brand (0) apart from an
            // unloaded one (-1).
            if (dataStructure != null)
            {
                this.tbQuoteNumber.Content = dataStructure.QuoteNumber;
                this.tbUserName.Content = dataStructure.UserName;
                this.tbCreationDate.Content = dataStructure.CreationDate;
                this.tbQuoteCount.Content = dataStructure.QuoteCount;
                this.tbActiveQuoteCount.Content = dataStructure.ActiveQuoteCount;
                this.tbOrderedQuoteCount.Content = dataStructure.OrderedQuoteCount;
                this.tbUserCount.Content = dataStructure.UserCount;
                this.QuotesTiedToBrand = dataStructure.QuoteCount;
            }
            else
            {
                this.tbQuoteNumber.Content = "None found";
                this.tbUserName.Content = "None found";
                this.tbCreationDate.Content = "None found";
                this.tbQuoteCount.Content = "None found";
                this.tbActiveQuoteCount.Content = "None found";
                this.tbOrderedQuoteCount.Content = "None found";
                this.tbUserCount.Content = "None found";
                this.QuotesTiedToBrand = 0;
            }
        }

        private void bCancel_Click(object sender, RoutedEventArgs e)
        {
            // On a window opened with ShowDialog, setting DialogResult closes it and makes
            // ShowDialog return this value.
            this.DialogResult = false;
        }

        private void bAccept_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }

        #region Properties

        public int QuotesTiedToBrand { get; set; }

        #endregion Properties
    }
}
