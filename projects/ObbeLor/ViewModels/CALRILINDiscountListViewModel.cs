using TormeVex;
using TormeVex.WPF;
using PrineDex;
using GarbeLia;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace ObbeLor.ViewModels
{
  /// <summary>
  /// Screen model for one client's discounts. Nothing can be searched until LoadDiscountsForClient
  /// has set a non-empty client; until then DoSearch returns at once, because the wrapper
  /// collection is only created there.
  /// </summary>
  public class CALRILINDiscountListViewModel : BaseViewModel
  {
    #region Fields
    private Guid m_gClientID;
    private SelectableItemWrapper<ClientCompanyDiscount> m_oSelectedClientCompanyDiscount;
    private string m_sConnectionString;
    private Guid m_gUserID;
    private bool m_discountListEnabled;
    private IUIWindowDialogService m_uiDialogService;
    private ICollectionView m_clientDiscounts;
    private ClientDiscountSearchParam m_oSearchParam;
    private string m_sID2TextBlockValue;
    private List<Company> m_oClientCompanyList;
    private ObservableCollection<SelectableItemWrapper<ClientCompanyDiscount>> m_oSelectableDiscountSource;
    internal List<Company> m_lCompany;
    internal bool m_bBlankDiscountList;

    #endregion Fields

    /// <summary>
    /// Maps display text to price method. PriceMethods.None is stored under the empty string key
    /// so a blank choice maps back to None.
    /// </summary>
    public Dictionary<string, PriceMethods> AllPriceMethods { get; set; }

    #region CTORS
    public CALRILINDiscountListViewModel(string connectionString, Guid userID)
    {
      m_sConnectionString = connectionString;
      m_gUserID = userID;
      m_lCompany = new List<Company>();
      m_bBlankDiscountList = false;

      m_sID2TextBlockValue = "Company ID";

      AddNewDiscountCommand = new RelayCommand(AddNewDiscount, CanAddNewClientDiscount);
      DeleteDiscountCommand = new RelayCommand(DeleteDiscount, CanDeleteDiscount);
      CopyDiscountCommand = new RelayCommand(CopyDiscount, CanCopyDiscount);
      SearchCommand = new RelayCommand(Search, CanSearch);
      ClearCommand = new RelayCommand(Clear, CanClear);
      // Set through the property so bindings receive the initial search parameters.
      SearchParam = new ClientDiscountSearchParam();

      m_uiDialogService = new WpfUIWindowDialogService();

      m_discountListEnabled = false;
      AllPriceMethods = new Dictionary<string, PriceMethods>();
      // Adding to a Dictionary throws on a duplicate key, so every enum name other than None
      // must be distinct.
      foreach (PriceMethods pm in Enum.GetValues(typeof(PriceMethods)))
      {
        if (pm == PriceMethods.None)
        {
          AllPriceMethods.Add("", pm);
        }
        else
        {
          AllPriceMethods.Add(pm.ToString(), pm);
        }
      }
    }

    #endregion CTORS

    #region Events

    public event ClientDiscountChangedEventHandler ClientDiscountChanged;

    /// <summary>
    /// Copying the delegate to a local first means a handler removed on another thread between the
    /// null check and the call cannot cause a null reference.
    /// </summary>
    private void OnClientDiscountChanged(ClientDiscountChangedEventArgs e)
    {
      ClientDiscountChangedEventHandler handler = ClientDiscountChanged;
      if (handler != null)
      {
        handler(this, e);
      }
    }

    #endregion Events

    #region Commands

    public System.Windows.Input.ICommand SearchCommand { get; set; }

    private bool CanSearch()
    {
      return true;
    }

    private void Search()
    {
      // The order check only runs when both dates are set. With a single date or none, the search
      // goes ahead.
      if ((m_oSearchParam.StartDate.HasValue) && (m_oSearchParam.EndDate.HasValue))
      {
        if (m_oSearchParam.StartDate > m_oSearchParam.EndDate)
        {
          //t> the search parameters are not valid
          WPFWindowDialogViewModel vm = new WPFWindowDialogViewModel()
          {
            PositiveButtonName = "Ok",
            ShowCancelButton = false,
            ShowNegativeButton = false,
            ShowPositiveButton = true,
            Text = @"End date can't be before the start date."
          };

          this.m_uiDialogService.ShowDialog("Error", vm);
          return;
        }
      }
      // A non-empty company list makes this one search per company. The list is cleared
      // afterwards, so the next search falls back to the single query unless companies are chosen
      // again.
      if (m_lCompany != null && m_lCompany.Count > 0)
      {
        DoTextSearch();
        m_lCompany.Clear();
      }
      else
      {
        DoSearch();
      }
    }

    public System.Windows.Input.ICommand CopyDiscountCommand { get; set; }

    /// <summary>
    /// At least one row must be ticked to copy. Returns false before any client is loaded, because
    /// the collection is still null.
    /// </summary>
    private bool CanCopyDiscount()
    {
      if (this.m_oSelectableDiscountSource != null)
      {
        return (from x in this.m_oSelectableDiscountSource.Where(w => w.IsSelected) select x.Item).ToList().Count > 0;
      }
      return false;
    }

    private void CopyDiscount()
    {
      // Copies every ticked row, not only the focused SelectedClientDiscount.
      var selectedDiscount = (from x in this.m_oSelectableDiscountSource.Where(w => w.IsSelected) select x.Item).ToList();

      CopyDiscountDialog copyDiscountDialog = new CopyDiscountDialog(this.m_sConnectionString, this.m_gUserID, this.m_gClientID, selectedDiscount);
      copyDiscountDialog.WindowStartupLocation = WindowStartupLocation.CenterScreen;
      copyDiscountDialog.ShowDialog();
    }

    public System.Windows.Input.ICommand ClearCommand { get; set; }

    private bool CanClear()
    {
      return true;
    }

    private void Clear()
    {
      this.SearchParam = new ClientDiscountSearchParam();
      DoSearch();
    }

    public System.Windows.Input.ICommand AddNewDiscountCommand { get; set; }

    private bool CanAddNewClientDiscount()
    {
      // A new discount needs a client to attach to, so this stays disabled until a client is
      // loaded.
      return m_gClientID != Guid.Empty;
    }

    private void AddNewDiscount()
    {
      // The new discount is not saved here. It is only handed to ClientDiscountChanged listeners
      // with a fresh ID and a 0 percent discount.
      var newClientDiscountID = Guid.NewGuid();
      float discount = 0;

      var apt = new ClientCompanyDiscount
      {
        ClientID = m_gClientID,
        ClientCompanyDiscountID = newClientDiscountID,
        DiscountPercent = discount
      };

      OnClientDiscountChanged(new ClientDiscountChangedEventArgs() { ClientDiscount = apt });
    }

    public System.Windows.Input.ICommand DeleteDiscountCommand { get; set; }

    /// <summary>
    /// Delete needs exactly one ticked row, a focused row with a discount chosen, and no current
    /// effective date on that row. Rows that are already deleted are excluded.
    /// </summary>
    private bool CanDeleteDiscount()
    {
      if (this.m_oSelectableDiscountSource != null)
        return (from x in this.m_oSelectableDiscountSource.Where(w => w.IsSelected) select x.Item).ToList().Count == 1 &&
          this.m_oSelectedClientCompanyDiscount != null &&
          this.m_oSelectedClientCompanyDiscount.Item.SelectedDiscount != null &&
          this.m_oSelectedClientCompanyDiscount.Item.CurrentClientDiscountEffectiveDate == null &&
          !this.m_oSelectedClientCompanyDiscount.Item.IsDeleted;
      return false;
    }

    private void DeleteDiscount()
    {
      if (this.m_oSelectedClientCompanyDiscount.Item.SelectedDiscount != null)
      {
        //t> ask to delete
        var vm = new WPFWindowDialogViewModel()
        {
          NegativeButtonName = "No",
          PositiveButtonName = "Yes",
          ShowCancelButton = false,
          ShowNegativeButton = true,
          ShowPositiveButton = true,
          Text = string.Format("Do you want to delete the selected discount from {0}?", ClientName)
        };

        // A null result, meaning the dialog closed without a choice, is treated the same as "No".
        bool? result = m_uiDialogService.ShowDialog("Message", vm);

        //t> user chose to delete
        if (result.HasValue)
        {
          if (result.Value)
          {
            ClientCompanyDiscount discountToBackup = m_oSelectedClientCompanyDiscount.Item;
            ObservableCollection<ClientDiscountEffectiveDate> effectiveDates = new ObservableCollection<ClientDiscountEffectiveDate>();

            // Discounts without a company load their effective dates by client and discount ID.
            // Company discounts load them by their own record ID.
            if (discountToBackup.Company == null)
            {
              effectiveDates = CustomRemoteDataAccess.GetClientDiscountEffecitveDates(discountToBackup.ClientID, discountToBackup.SelectedDiscount.DiscountID, this.m_sConnectionString);
            }
            else
            {
              effectiveDates = CustomRemoteDataAccess.GetClientDiscountEffectiveDates(discountToBackup.ClientCompanyDiscountID, false, this.m_sConnectionString);
            }

            // The loaded dates are stamped with the client and discount IDs so the backup records
            // which discount they belonged to.
            foreach (ClientDiscountEffectiveDate eDate in effectiveDates)
            {
              eDate.ClientID = discountToBackup.ClientID;
              eDate.DiscountID = discountToBackup.SelectedDiscount.DiscountID;
            }

            discountToBackup.EffectiveDates = effectiveDates;

            //t> first backup the client eff date range before deleting them
            CustomRemoteDataAccess.BackupDeletedDiscount(discountToBackup, this.m_sConnectionString);

            //t> client discount has companyDiscount record
            if (this.m_oSelectedClientCompanyDiscount.Item.Company == null)
            {
              //t> delete client discount and the effective dates
              CustomRemoteDataAccess.DeleteClientDiscount(discountToBackup.ClientID, this.m_oSelectedClientCompanyDiscount.Item.SelectedDiscount.DiscountID, this.m_sConnectionString);

              //t> create company aduit log
              List<DiscountEditorAuditLog> logs = new List<DiscountEditorAuditLog>();
              // Writes one audit row per effective date. If there are no dates, nothing is written
              // to the log.
              foreach (ClientDiscountEffectiveDate cde in discountToBackup.EffectiveDates)
              {
                DiscountEditorAuditLog log = new DiscountEditorAuditLog
                {
                  Action = AuditLogStatus.Delete,
                  UserID = this.m_gUserID,
                  ClientID = discountToBackup.ClientID,
                  DiscountID = this.m_oSelectedClientCompanyDiscount.Item.SelectedDiscount.DiscountID,
                  Description = string.Format(
                                    "Record Deleted, {0}: {1} - {2}",
                                    Math.Round(cde.Percent, 4, MidpointRounding.AwayFromZero).ToString(),//we round the %
                                    cde.StartDate.ToString("M/dd/yyyy"),
                                    (cde.EndDate == DateTime.MaxValue) ? String.Empty : cde.EndDate.ToString("M/dd/yyyy"))
                };

                logs.Add(log);
              }

              if (logs.Count > 0)
              {
                CustomRemoteDataAccess.SaveDiscountEditorAuditLogs(logs, this.m_sConnectionString);
              }
            }
            else
            {
              CustomRemoteDataAccess.DeleteClientDiscount(discountToBackup.ClientCompanyDiscountID, this.m_sConnectionString);
            }

            // DoSearch clears and reloads the list anyway, so this removal only matters while the
            // search runs.
            this.m_oSelectableDiscountSource.Remove(m_oSelectedClientCompanyDiscount);
            DoSearch();

            OnPropertyChanged("SelectedClientDiscount");

            // Setting the selection to null raises ClientDiscountChanged with a null discount,
            // which clears any editor bound to the selection.
            SelectedClientDiscount = null;
          }
        }
      }
      else
      {
        //t> alert user that he needs to select a selected discount
        var vm = new WPFWindowDialogViewModel()
        {
          PositiveButtonName = "OK",
          ShowCancelButton = false,
          ShowNegativeButton = false,
          ShowPositiveButton = true,
          Text = "You must select a discount first."
        };

        this.m_uiDialogService.ShowDialog("Error", vm);
      }
    }

    #endregion Commands

    public ICollectionView ClientDiscounts
    {
      get
      {
        return m_clientDiscounts;
      }
    }

    public bool DiscountListEnabled
    {
      get { return m_discountListEnabled; }
      set
      {
        if (value != m_discountListEnabled)
        {
          m_discountListEnabled = value;
          OnPropertyChanged("DiscountListEnabled");
        }
      }
    }

    public SelectableItemWrapper<ClientCompanyDiscount> SelectedClientDiscount
    {
      get { return m_oSelectedClientCompanyDiscount; }
      set
      {
        // Compares by reference. Reassigning the same wrapper raises neither PropertyChanged nor
        // ClientDiscountChanged.
        if (m_oSelectedClientCompanyDiscount != value)
        {
          m_oSelectedClientCompanyDiscount = value;
          OnPropertyChanged("SelectedClientDiscount");
          OnClientDiscountChanged(new ClientDiscountChangedEventArgs() { ClientDiscount = m_oSelectedClientCompanyDiscount?.Item });
        }
      }
    }

    public ClientDiscountSearchParam SearchParam
    {
      get
      {
        return m_oSearchParam;
      }
      set
      {
        if (m_oSearchParam != value)
        {
          m_oSearchParam = value;
          OnPropertyChanged("SearchParam");
        }
      }
    }

    public List<Company> ClientCompanyList
    {
      get
      {
        return this.m_oClientCompanyList;
      }
      set
      {
        if (this.m_oClientCompanyList != value)
        {
          this.m_oClientCompanyList = value;
          OnPropertyChanged("ClientCompanyList");
        }
      }
    }

    public string ClientName { get; set; }

    public bool ReadOnly { get; set; }

    public string textBlockID
    {
      get { return m_sID2TextBlockValue; }
    }

    public void LoadDiscountsForClient(Guid clientId)
    {
      // An empty ID disables the list and leaves the earlier client and rows in place. The
      // selection is still cleared below.
      if (clientId != Guid.Empty)
      {
        // Each client load gets a new collection, and DoSearch then binds a new default view to
        // it.
        m_oSelectableDiscountSource = new ObservableCollection<SelectableItemWrapper<ClientCompanyDiscount>>();
        m_gClientID = clientId;
        DoSearch();
        DiscountListEnabled = true;
      }
      else
      {
        DiscountListEnabled = false;
      }

      SelectedClientDiscount = null;
    }

    public void UpdateSavedDiscount(ClientCompanyDiscount discount, bool isNew)
    {
      if (isNew)
      {
        //t> so if it is a new discount the EffectiveDatesstartDate proerty should have a single item.
        //t>the EffectiveDatesstartDate and EffectiveDatesendDate properties are used to answer the 
        //t>CurrentClientDiscountEffectiveDate property of clientDiscount
        //t> so we'll add the record to the editor and show the item that comes from the clientdiscount.

        //t>t add discount that has the defaults as the discount from DB
        SelectableItemWrapper<ClientCompanyDiscount> ccd = new SelectableItemWrapper<ClientCompanyDiscount> { Item = discount };
        m_oSelectableDiscountSource.Add(ccd);

        //t> then fill the effective dates
        foreach (ClientDiscountEffectiveDate date in discount.EffectiveDates)
        {
          SelectableItemWrapper<ClientCompanyDiscount> cde = new SelectableItemWrapper<ClientCompanyDiscount>();
          ClientCompanyDiscount clone = discount.Clone();
          clone.CurrentClientDiscountEffectiveDate = date;
          cde.Item = clone;

          m_oSelectableDiscountSource.Add(cde);
        }
      }
      else
      {
        //t> so if we are editing we need to modif y the clientdiscount. the SelectableItemWrapper<ClientCompanyDiscount> does not have property changde events.
        //t> so the following code updates the model also updates the ClientCompayDiscount that are this model's discount.
        //t> we don't need to refresh the data here because the tasks that follows this up will re-search and refresh the data.

        if (this.SelectedClientDiscount != null)
        {
          // The wrapper raises no change events, so the fields are copied onto the existing item
          // before the search reloads the list.
          SelectedClientDiscount.Item.SelectedDiscount = discount.SelectedDiscount;
          SelectedClientDiscount.Item.SelectedPresetDiscount = discount.SelectedPresetDiscount;
          SelectedClientDiscount.Item.DiscountPercent = discount.DiscountPercent;
          SelectedClientDiscount.Item.EffectiveDates = discount.EffectiveDates;
          SelectedClientDiscount.Item.CurrentClientDiscountEffectiveDate = discount.CurrentClientDiscountEffectiveDate;
          SelectedClientDiscount.Item.Company = discount.Company;

          DoSearch();
        }
        else
        {
          DoSearch();
        }
      }

      SelectedClientDiscount = null;
      OnPropertyChanged("ClientDiscounts");
    }

    #region Private Methods

    private void DoSearch()
    {
      if (this.m_oSelectableDiscountSource == null)
      {
        return;
      }
      m_oSearchParam.ClientID = m_gClientID;
      this.m_oSelectableDiscountSource.Clear();
      // When m_bBlankDiscountList is set, the list is cleared and stays empty.
      if (!m_bBlankDiscountList)
      {
        var list = CustomRemoteDataAccess.GetClientDiscountsForSearch(m_oSearchParam, this.m_sConnectionString);

        list = FilterDiscounts(list, m_oSearchParam.StartDate, m_oSearchParam.EndDate);

        foreach (ClientCompanyDiscount discount in list)
        {
          SelectableItemWrapper<ClientCompanyDiscount> oCCD = new SelectableItemWrapper<ClientCompanyDiscount>();
          oCCD.Item = discount;
          this.m_oSelectableDiscountSource.Add(oCCD);
        }
        // The view is only fetched and announced after the rows are added, so the UI sees the
        // complete list.
        m_clientDiscounts = CollectionViewSource.GetDefaultView(m_oSelectableDiscountSource);
        OnPropertyChanged("ClientDiscounts");
      }
    }

    void DoTextSearch()
    {
      m_oSearchParam.ClientID = m_gClientID;
      this.m_oSelectableDiscountSource.Clear();
      var previousCompany = SearchParam.Company;
      foreach (var company in m_lCompany)
      {
        // This writes each company into SearchParam, and the earlier company is put back after
        // the loop ends.
        SearchParam.Company = company;
        var list = CustomRemoteDataAccess.GetClientDiscountsForSearch(m_oSearchParam, this.m_sConnectionString);

        list = FilterDiscounts(list, m_oSearchParam.StartDate, m_oSearchParam.EndDate);

        foreach (ClientCompanyDiscount discount in list)
        {
          SelectableItemWrapper<ClientCompanyDiscount> oCCD = new SelectableItemWrapper<ClientCompanyDiscount>();
          oCCD.Item = discount;
          this.m_oSelectableDiscountSource.Add(oCCD);
        }
        m_clientDiscounts = CollectionViewSource.GetDefaultView(m_oSelectableDiscountSource);
        OnPropertyChanged("ClientDiscounts");
      }
      SearchParam.Company = previousCompany;
    }

    //t> TFS#3952
    private ClientCompanyDiscountList FilterDiscounts(ClientCompanyDiscountList discountList, DateTime? searchStartDate, DateTime? searchEndDate)
    {
      // Range filtering needs both dates. With only one date or none, the list is returned
      // unchanged.
      if (!searchStartDate.HasValue || !searchEndDate.HasValue)
      {
        return discountList;
      }
      else
      {
        var result = new ClientCompanyDiscountList();

        //t> separate discounts by product
        Dictionary<string, ClientCompanyDiscountList> separatedByprodut = new Dictionary<string, ClientCompanyDiscountList>();
        foreach (ClientCompanyDiscount dis in discountList)
        {
          var pID = dis.SelectedDiscount.DiscountID; //t> product ID
          var cID = new Guid(); //t> company ID, we can have only one company per selectedDiscount, so this can be default Guid
          if (dis.Company != null)
          {
            cID = dis.Company.CompanyID;
          }
          var delted = dis.IsDeleted;
          // Groups by discount, company and deleted flag. Discounts without a company share the
          // all-zero Guid part of the key.
          var key = pID.ToString() + cID.ToString() + delted.ToString();

          if (separatedByprodut.ContainsKey(key))
          {
            separatedByprodut[key].Add(dis);
          }
          else
          {
            var listForProduct = new ClientCompanyDiscountList();
            listForProduct.Add(dis);
            separatedByprodut.Add(key, listForProduct);
          }
        }

        //t> for each product, check the overall range
        foreach (var pPair in separatedByprodut)
        {
          var productList = pPair.Value;
          //t> THIS PART CHECKS THE RANGE

          var isGap = false; //t> flag that the discount product list contains a gap between the records
          var overallRangeEnd = DateTime.MinValue;
          var prevEndDate = DateTime.MinValue;
          // Only the first effective date of each discount is checked. The rows must be in
          // start-date order for the gap checks to mean anything.
          foreach (var d in productList)
          {
            if (d.EffectiveDates != null && d.EffectiveDates.Count > 0)
            {
              var start = d.EffectiveDates[0].StartDate;
              var end = d.EffectiveDates[0].EndDate;

              if (overallRangeEnd == DateTime.MinValue)
              {
                // The first dated row starting after the search start means the range is not
                // covered from the beginning.
                if(start > searchStartDate)
                {
                  //t> if the firs listed start date > start date, we should add this record since this product
                  //t> does not have a record in the range.
                  isGap = true;
                  break;
                }
              }

              if (end > overallRangeEnd)
              {
                overallRangeEnd = end;
              }

              // A start more than one day after the previous end is a gap. For example, an end of
              // 3/10 followed by a start of 3/12 is a gap, while a start of 3/11 is continuous.
              if (prevEndDate != DateTime.MinValue && start > prevEndDate.AddDays(1))
              {
                //t> we now that psoduct discount list is not continuental.
                //t> we want to add the contiuental records to the final result 
                //t> so this step is to break the loop and continue
                isGap = true;
                break;
              }
              else
              {
                prevEndDate = end;
              }
            }
          }

          // Coverage that ends before the search end also counts as a gap.
          if (overallRangeEnd != DateTime.MinValue)
          {
            if (overallRangeEnd < searchEndDate)
            {
              //t> we want to add this records to the result
              isGap = true;
            }
          }

          //t> the product discounts were empty
          if (overallRangeEnd == DateTime.MinValue)
          {
            isGap = true;
          }

          // A group with a gap is kept whole. A fully covered group keeps only the discounts that
          // have at least one effective date.
          if (isGap)
          {
            //t> we know the dates are not complete so we want to add all discounts to the result
            result.AddRange(pPair.Value);
          }
          else
          {
            //t> we know the ranges are total so we know we don't want to show discounts outside the range
            var includedInTheRange = new ClientCompanyDiscountList();
            foreach (var d in productList)
            {
              if (d.EffectiveDates != null && d.EffectiveDates.Count > 0)
              {
                includedInTheRange.Add(d);
              }
            }
            result.AddRange(includedInTheRange);
          }
        }

        return result;
      }
    }

    /// <summary>
    /// Picks the effective date for the current search. When several dates match, the last one
    /// matching in the list wins.
    /// </summary>
    private void SetClientDiscountCurrentClientDiscountEffectiveDate(ClientCompanyDiscount clientDiscount)
    {
      clientDiscount.CurrentClientDiscountEffectiveDate = null;
      foreach (ClientDiscountEffectiveDate clientDiscountEffectiveDate in clientDiscount.EffectiveDates)
      {
        //t> no date is selected, select the one that has this day among its start&end dates
        if ((this.m_oSearchParam.StartDate == null) && (this.m_oSearchParam.EndDate == null))
        {
          if ((clientDiscountEffectiveDate.StartDate <= DateTime.Today) && (clientDiscountEffectiveDate.EndDate >= DateTime.Today))
          {
            clientDiscount.CurrentClientDiscountEffectiveDate = clientDiscountEffectiveDate;
          }
        }
        //t> just start date selected
        else if ((this.m_oSearchParam.StartDate != null) && (this.m_oSearchParam.EndDate == null))
        {
          if (this.m_oSearchParam.StartDate <= this.m_oSearchParam.EndDate)
          {
            clientDiscount.CurrentClientDiscountEffectiveDate = clientDiscountEffectiveDate;
          }
        }
        //t> just end date selected
        else if ((this.m_oSearchParam.StartDate == null) && (this.m_oSearchParam.EndDate != null))
        {
          if (clientDiscountEffectiveDate.StartDate <= this.m_oSearchParam.EndDate)
          {
            clientDiscount.CurrentClientDiscountEffectiveDate = clientDiscountEffectiveDate;
          }
        }
        //t> both dates selected, select the one that overlaps the range
        else
        {
          // Counts as an overlap only when the dates strictly overlap. A period that only touches
          // a search boundary does not match.
          if (!((clientDiscountEffectiveDate.StartDate >= this.m_oSearchParam.EndDate) || (clientDiscountEffectiveDate.EndDate <= this.m_oSearchParam.StartDate)))
          {
            clientDiscount.CurrentClientDiscountEffectiveDate = clientDiscountEffectiveDate;
          }
        }
      }
    }

    #endregion
  }
}
