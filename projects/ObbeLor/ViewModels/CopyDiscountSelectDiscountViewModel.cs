/*
 * Builds one checkbox wrapper per discount in the shared copy info, adds it to the shared
 * SelectableDiscounts list and exposes the same wrappers through ClientDiscounts. SelectAll and
 * SelectNone set IsSelected on every wrapper, IsValidToAdvance reads those flags at call time, and
 * LoadStep sets the six button visibilities for this step. The summary step copies only what it
 * finds in SelectableDiscounts, so these wrappers are what feed it.
 */
using System.Linq;
using System.Collections.ObjectModel;
using System.Windows;

using TormeVex;
using TormeVex.WPF;

using GarbeLia;

using PrineDex;

namespace ObbeLor.ViewModels
{
    /// <summary>
    /// First wizard step: lists the source customer's discounts, all checked by default, for the
    /// user to confirm.
    /// </summary>
    public class CopyDiscountSelectDiscountViewModel : ACopyDiscountViewModelBase
    {
        public CopyDiscountSelectDiscountViewModel(CopyDiscountsInfo copyDiscountInfo)
        {
            m_oCopyDiscountsInfo = copyDiscountInfo; 
            m_sConnectionString = copyDiscountInfo.ConnectionString;
            SelectAllCommand = new RelayCommand(SelectAll, CanSelectAll);
            SelectNoneCommand = new RelayCommand(SelectNone, CanSelectNone);
            // Wrappers are appended to the shared SelectableDiscounts, which the summary step
            // reads. Building this view model a second time over the same info would add every
            // discount twice.
            foreach (ClientCompanyDiscount discount in m_oCopyDiscountsInfo.Discounts)
            {
                SelectableItemWrapper<ClientCompanyDiscount> item = new SelectableItemWrapper<ClientCompanyDiscount>();
                // Starting checked means a user who advances without touching the list copies
                // every discount.
                item.IsSelected = true;
                item.Item = discount;
                m_oCopyDiscountsInfo.SelectableDiscounts.Add(item);
            }

            // ClientDiscounts is a separate collection over the same wrapper objects, so ticking a
            // box here changes what the summary step copies.
            m_clientDiscounts= new ObservableCollection<SelectableItemWrapper<ClientCompanyDiscount>>(m_oCopyDiscountsInfo.SelectableDiscounts);
            this.OnPropertyChanged("ClientDiscounts");
        }

        #region Public Overrides

        /// <summary>
        /// Advancing needs at least one checked discount.
        /// </summary>
        public override bool IsValidToAdvance()
        {
            // An empty discount list, or one after SelectNone, leaves nothing checked, so the step
            // cannot advance.
            return ClientDiscounts.Any(x => x.IsSelected == true);
        }

        public override void LoadStep()
        {
            base.LoadStep();
            // Every wizard step sets all six visibilities, so each step fully replaces whatever
            // the previous step showed.
            this.SelectCustomerVisibility = Visibility.Visible;
            this.CancelVisibility = Visibility.Visible;
            this.BackVisibility = Visibility.Collapsed;
            this.CopyDiscountsVisibility = Visibility.Collapsed;
            this.SaveResultsVisibility = Visibility.Collapsed;
            this.CloseVisibility = Visibility.Collapsed;
        }

        #endregion // Public Overrides

        #region Public Properties

        public override string Header
        {
            get
            {
                return "Select Discounts to Copy";
            }
        }

        public override string Title
        {
            get
            {
                return "Confirm that all discounts listed below should be copied. Uncheck any that should not be copied.";
            }
        }

        /// <summary>
        /// Assigned only in the constructor and exposed without a setter, so the bound list keeps
        /// the same wrappers for the view model's lifetime.
        /// </summary>
        private ObservableCollection<SelectableItemWrapper<ClientCompanyDiscount>> m_clientDiscounts;
        public ObservableCollection<SelectableItemWrapper<ClientCompanyDiscount>> ClientDiscounts
        {
            get
            {
                return m_clientDiscounts;
            }
        }

        #endregion // Public Properties

        #region Commands

        #region SelectAll

        public System.Windows.Input.ICommand SelectAllCommand
        {
            get;
            set;
        }

        private bool CanSelectAll()
        {
            // Always enabled, even when every box is already checked or the list is empty.
            return true;
        }

        private void SelectAll()
        {
            // Only the flags change; the list itself is fixed after construction, so no discount
            // can be added or removed here.
            foreach (SelectableItemWrapper<ClientCompanyDiscount> discount in m_clientDiscounts)
            {
                discount.IsSelected = true;
            }
        }

        #endregion // SelectAll

        #region SelectNone

        public System.Windows.Input.ICommand SelectNoneCommand
        {
            get;
            set;
        }

        private bool CanSelectNone()
        {
            // Like CanSelectAll, this never disables the command.
            return true;
        }

        private void SelectNone()
        {
            foreach (SelectableItemWrapper<ClientCompanyDiscount> discount in m_clientDiscounts)
            {
                discount.IsSelected = false;
            }
        }

        #endregion // SelectNone

        #endregion // Commands
    }
}
