/*
 * Draws one quote line item as a row of WPF cells inside LineItemGrid and turns edits, clicks, key
 * presses and drags on those cells into calls on the bound LineItemDisplayData. OnApplyTemplate
 * builds the grid columns from the header control's visible columns and then calls RenderData,
 * which clears the grid and picks the error, full or lite layout. Every cell is a Border whose Tag
 * holds a CellInformation, so a later in-place render started by the RefreshLine event finds the
 * same Border through FindOrCreateBorder and rewrites its content instead of adding a second one.
 * In the full view the price cells go into a second grid, m_oPriceRowGrid, laid over the main
 * grid's price columns. LineItemInformation must be set before the template is applied, because
 * almost every member reads it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;

using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using MyUtilities = TormeVex.MyUtilities;

namespace ZALDETIA.Controls.LineItemControl {
  public partial class WPFLineItemDisplayControl : UserControl {

    /// <summary>
    /// Static, so every instance in the process shares it; only one constructor at a time can be
    /// inside InitializeComponent.
    /// </summary>
    static object WPFLineItemDisplayControlLock = new object();
    /// <summary>
    /// Hidden text box that RenderData adds at the end of each full rebuild. ForceLooseFocus moves
    /// keyboard focus onto it, which makes the edit box that had focus raise LostFocus and so
    /// commit through ProcessEditAction. It stays null until the first RenderData(true), which
    /// OnApplyTemplate performs.
    /// </summary>
    TextBox m_oDummyTextBoxForFocus;
    /// <summary>
    /// Set from outside through IsUserMouseOver; the icon popup closes only when both this flag is
    /// false and the mouse is off the popup.
    /// </summary>
    bool m_bIsUserMouseOver;
    /// <summary>
    /// The three flags below feed SetBackGroundColor, where drag-over outranks highlight and
    /// highlight outranks selection.
    /// </summary>
    bool m_bIsUserHighlight;
    bool m_bIsUserSelected;
    bool m_bIsDragOver;
    /// <summary>
    /// The popup that lists the line's icons. imgIcon_ToolTipOpening creates and opens it, and it
    /// is closed and set to null by IsUserMouseOver or m_oIconPopup_MouseLeave once the mouse has
    /// left both the line and the popup.
    /// </summary>
    Popup m_oIconPopup;
    /// <summary>
    /// Lock target for every read and write of the popup through the IconPopup property and the
    /// popup handlers.
    /// </summary>
    object m_oIconPopupLocker = "locker";
    /// <summary>
    /// Grid that holds the dealer, manufacturer and customer price cells in the full view.
    /// SetupPriceGrid creates it lazily and ClearData removes and nulls it; any cell placed with
    /// LineItemDisplayGridTypes.Price is looked up in and added to this grid, so it must exist
    /// before such a cell is placed.
    /// </summary>
    Grid m_oPriceRowGrid;
    /// <summary>
    /// Control loaded by reflection from the assembly and class named in the application
    /// configuration. It is null until RenderDataFull creates it, ClearData drops it, and the
    /// LineItemInformation setter passes the new data on to it.
    /// </summary>
    ICustomLineItemControl m_oCustomLineItemControl;

    /// <summary>
    /// Identifies the LineItemInformation dependency property.
    /// </summary>
    public static DependencyProperty LineItemInformationProperty =
        DependencyProperty.Register("LineItemInformation",
        typeof(LineItemDisplayData), typeof(WPFLineItemDisplayControl));

    /// <summary>
    /// InitializeComponent runs under the shared lock. The handlers added below run for the control
    /// and for every child cell.
    /// </summary>
    public WPFLineItemDisplayControl() {
      lock (WPFLineItemDisplayControlLock) {
        InitializeComponent();
        m_oCustomLineItemControl = null;
      }
      // Preview handlers fire on the way down, before any child cell sees the event, so the
      // double-click and right-click reach LineItemInformation even when a text box or button
      // would have handled them.
      this.PreviewMouseDoubleClick += new MouseButtonEventHandler(WPFLineItemDisplayControl_PreviewMouseDoubleClick);
      this.PreviewMouseRightButtonDown += new MouseButtonEventHandler(WPFLineItemDisplayControl_PreviewMouseRightButtonDown);
      // The final true asks WPF to call SelectAllText even for events a child has already marked
      // handled, so a WPFTextBox selects all its text on mouse capture, keyboard focus,
      // double-click or left press.
      this.AddHandler(Control.GotMouseCaptureEvent, new RoutedEventHandler(SelectAllText), true);
      this.AddHandler(UIElement.GotKeyboardFocusEvent, new RoutedEventHandler(SelectAllText), true);
      this.AddHandler(Control.MouseDoubleClickEvent, new RoutedEventHandler(SelectAllText), true);
      this.AddHandler(Control.PreviewMouseLeftButtonDownEvent, new RoutedEventHandler(SelectAllText), true);
    }

    /// <summary>
    /// Order matters: the data's Parent link and the column definitions must exist before any cell
    /// is placed, the list item's selection state is synced before the background is painted, and
    /// RefreshLine is subscribed only after the first full render so a refresh cannot arrive before
    /// the grid is built.
    /// </summary>
    public override void OnApplyTemplate() {
      LineItemInformation.Parent = this;
      SetupColumns();
      base.OnApplyTemplate();
      // SelectedViaCode marks a selection made by code before the control existed; the field is
      // set directly so the setter does not repaint, since SetBackGroundColor runs a few steps
      // later.
      if (LineItemInformation.SelectedViaCode == true) {
        m_bIsUserSelected = true;
      }
      // The list item is told about the state through an empty DependencyPropertyChangedEventArgs,
      // so it runs its selection or highlight logic as if the property had just changed.
      WPFLineItemControlListViewItem oListItem = LineItemInformation.ParentListViewItem;
      System.Windows.DependencyPropertyChangedEventArgs oEventArgs = new DependencyPropertyChangedEventArgs();
      if (m_bIsUserSelected) {
        oListItem.ForceSelectChanged(oListItem, oEventArgs);
      }
      else {
        oListItem.ForceHightlightChanged(oListItem, oEventArgs);
      }
      SetBackGroundColor();
      // Cleared so a later template application does not select the line again.
      LineItemInformation.SelectedViaCode = false;
      // A full rebuild: ClearData empties the grid first, then the layout for the current view and
      // status is drawn.
      RenderData(true);
      // RefreshLine passes its clearExistingControls flag straight to RenderData, so the data
      // object decides between a rebuild and an in-place update.
      LineItemInformation.RefreshLine +=
        new RefreshLineEventHandler(LineItemInformation_RefreshLine);
      // Writes the zoom cursor that matches the current screen DPI into the application folder
      // under ZoomCursorFilename, where imgDrawing_MouseEnter loads it. Any exception while
      // writing is discarded so template application still completes, and the mouse-enter handler
      // then falls back to loading the cursor from the embedded bytes.
      try {
        System.IO.File.WriteAllBytes(
          System.IO.Path.Combine(
              LineItemInformation.SharedResources.Settings.AppObject.AppPath,
              WPFLineItemDisplayControl.ZoomCursorFilename),
          ZoomCursorResource);
      }
      catch(Exception)
      { 
      }
    }

    /// <summary>
    /// Detaches what the constructor and OnApplyTemplate attached. Removing a newly built delegate
    /// works because delegates compare equal when their target and method match. The handlers added
    /// with AddHandler stay attached.
    /// </summary>
    public void Dispose() {
      this.PreviewMouseDoubleClick -= new MouseButtonEventHandler(WPFLineItemDisplayControl_PreviewMouseDoubleClick);
      this.PreviewMouseRightButtonDown -= new MouseButtonEventHandler(WPFLineItemDisplayControl_PreviewMouseRightButtonDown);
      // Parent is cleared so the data object no longer refers to this control after it is
      // disposed.
      if (LineItemInformation != null) {
        LineItemInformation.RefreshLine -= new RefreshLineEventHandler(LineItemInformation_RefreshLine);
        LineItemInformation.Parent = null;
      }
    }

    /// <summary>
    /// Needs a prior RenderData(true); before that the dummy text box is null. Focusable is
    /// switched off again at once so Tab and mouse clicks can never land on the hidden box.
    /// </summary>
    public void ForceLooseFocus() {
      m_oDummyTextBoxForFocus.Focusable = true;
      m_oDummyTextBoxForFocus.Focus();
      m_oDummyTextBoxForFocus.Focusable = false;
    }

    #region Public Properties

    /// <summary>
    /// Each of the state setters below repaints only when the value really changes, so setting the
    /// same value twice costs nothing.
    /// </summary>
    public bool IsUserSelected {
      get { return m_bIsUserSelected; }
      set {
        if (m_bIsUserSelected != value) {
          m_bIsUserSelected = value;
          SetBackGroundColor();
        }
      }
    }

    public bool IsUserHighlight {
      get { return m_bIsUserHighlight; }
      set {
        if (m_bIsUserHighlight != value) {
          m_bIsUserHighlight = value;
          SetBackGroundColor();
        }
      }
    }

    public bool IsDragOver {
      get { return m_bIsDragOver; }
      set {
        if (m_bIsDragOver != value) {
          m_bIsDragOver = value;
          SetBackGroundColor();
        }
      }
    }

    /// <summary>
    /// Always stores the value, unlike the other state setters, and closes and forgets the icon
    /// popup once the mouse is off both the line and the popup.
    /// </summary>
    public bool IsUserMouseOver {
      get { return m_bIsUserMouseOver; }
      set {
        m_bIsUserMouseOver = value;
        if ((m_oIconPopup != null) && !m_bIsUserMouseOver && !m_oIconPopup.IsMouseOver) {
          m_oIconPopup.IsOpen = false;
          m_oIconPopup = null;
        }
      }
    }

    /// <summary>
    /// Backed by LineItemInformationProperty. A value set through a binding or XAML goes straight
    /// to SetValue and skips this setter, so only assignments from code are passed on to the custom
    /// line item control.
    /// </summary>
    public LineItemDisplayData LineItemInformation {
      get {
        return (LineItemDisplayData)GetValue(LineItemInformationProperty);
      }
      set {
        SetValue(LineItemInformationProperty, value);
        if (m_oCustomLineItemControl != null)
          m_oCustomLineItemControl.LineItemInformation = value;
      }
    }

    /// <summary>
    /// Reads the horizontal DPI of the screen from a GDI+ Graphics made for the desktop window
    /// handle and picks an embedded cursor of matching size. The thresholds must stay in step with
    /// ZoomCursorFilename; for example 120 DPI gives the zoom32 bytes and the name "zoom32.cur",
    /// and 150 DPI falls past 144 to zoom64.
    /// </summary>
    private byte[] ZoomCursorResource {
      get {
        float dpiX;
        using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)) {
          dpiX = graphics.DpiX;
        }//end using
        if (dpiX <= 96) {
          return LineItemControl.resources.ResourceCursors.zoom;
        }
        else if (dpiX <= 120) {
          return LineItemControl.resources.ResourceCursors.zoom32;
        }
        else if (dpiX <= 144) {
          return LineItemControl.resources.ResourceCursors.zoom48;
        }
        else {
          return LineItemControl.resources.ResourceCursors.zoom64;
        }
      }
    }// end property

    /// <summary>
    /// Same DPI test and thresholds as ZoomCursorResource, returning the file name the cursor bytes
    /// are written under; at 96 DPI or below it is "zoom.cur", at 144 it is "zoom48.cur".
    /// </summary>
    public static string ZoomCursorFilename {
      get {
        float dpiX;
        using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)) {
          dpiX = graphics.DpiX;
        }//end using
        if (dpiX <= 96) {
          return "zoom.cur";
        }
        else if (dpiX <= 120) {
          return "zoom32.cur";
        }
        else if (dpiX <= 144) {
          return "zoom48.cur";
        }
        else {
          return "zoom64.cur";
        }
      }
    } // end property

    /// <summary>
    /// True only while RenderData is running.
    /// </summary>
    private bool Loading { get; set; }

    #endregion



    #region Private Methods
    /// <summary>
    /// Chooses the row background. Without a style dictionary the line's own BackColor is used
    /// flat. With one, drag-over wins over highlight and highlight over selection; a white line
    /// uses the style brush directly where one applies, and any other colour is blended with the
    /// state colour in a vertical gradient. Style keys starting with "Custom" replace the default
    /// keys when present.
    /// </summary>
    public void SetBackGroundColor() {
      // See if the user has their own color
      if (LineItemInformation.SharedResources.Styles == null) {
        Background = CreateBackgroundBrush(GetColorFromLegacyColor(LineItemInformation.LineStyle.BackColor), 1);
      }
      else {
        LinearGradientBrush highlight = new LinearGradientBrush();

        SolidColorBrush selectedBrush = new SolidColorBrush();
        Color selectedBrushColor = new Color();

        // highlighted color
        if (LineItemInformation.SharedResources.Styles["CustomHighlightedLine"] != null) {
          highlight = (LinearGradientBrush)LineItemInformation.SharedResources.Styles["CustomHighlightedLine"];
        }
        else {
          highlight = (LinearGradientBrush)LineItemInformation.SharedResources.Styles["HightlightedLine"];
        }
        // selected color
        if (LineItemInformation.SharedResources.Styles["CustomSelectedBackgroundBrush"] != null) {
          selectedBrush = (SolidColorBrush)LineItemInformation.SharedResources.Styles["CustomSelectedBackgroundBrush"];
          selectedBrushColor = ((SolidColorBrush)LineItemInformation.SharedResources.Styles["CustomSelectedBackgroundBrush"]).Color;
        }
        else {
          selectedBrush = (SolidColorBrush)LineItemInformation.SharedResources.Styles["SelectedBackgroundBrush"];
          selectedBrushColor = ((SolidColorBrush)LineItemInformation.SharedResources.Styles["SelectedBackgroundBrush"]).Color;
        }

        System.Drawing.Color backGroundColor = LineItemInformation.LineStyle.BackColor;

        // Arguments go in the order (to1, from1), so the line's colour (or white) sits at the top
        // and the drag colour at the bottom.
        if (m_bIsDragOver) {
          Color dragColor = new Color();
          if (LineItemInformation.SharedResources.Styles["CustomDragDataOverLineBrush"] != null) {
            dragColor = ((SolidColorBrush)LineItemInformation.SharedResources.Styles["CustomDragDataOverLineBrush"]).Color;
          }
          else {
            dragColor = ((SolidColorBrush)LineItemInformation.SharedResources.Styles["DragDataOverLineBrush"]).Color;
          }

          if (backGroundColor == System.Drawing.Color.White) {
            Color from1 = dragColor;
            Color to1 = GetColorFromLegacyColor(System.Drawing.Color.White);
            Background = CreateBackgroundGradiantBrush(to1, from1, 1);
          }
          else {
            Color from1 = dragColor;
            Color to1 = GetColorFromLegacyColor(backGroundColor);
            Background = CreateBackgroundGradiantBrush(to1, from1, 1);
          }
        }
        else if (m_bIsUserHighlight) {
          // Highlighted and selected: the selected colour at the top fading into the line's
          // colour, or into white for a white line.
          if (m_bIsUserSelected) {
            if (backGroundColor == System.Drawing.Color.White) {
              Color from1 = selectedBrushColor;
              Color to1 = GetColorFromLegacyColor(System.Drawing.Color.White);
              Background = CreateBackgroundGradiantBrush(from1, to1, 1);
            }
            else {
              Color from1 = selectedBrushColor;
              Color to1 = GetColorFromLegacyColor(backGroundColor);
              Background = CreateBackgroundGradiantBrush(from1, to1, 1);
            }
          }
          else {
            // Highlighted only: a white line takes the styled highlight gradient as is; any other
            // colour fades from itself at the top to white at the bottom.
            if (backGroundColor == System.Drawing.Color.White) {
              Background = highlight;
            }
            else {
              Color from1 = GetColorFromLegacyColor(backGroundColor);
              Color to1 = GetColorFromLegacyColor(System.Drawing.Color.White);
              Background = CreateBackgroundGradiantBrush(from1, to1, 1);
            }
          }
        }
        else if (m_bIsUserSelected) {
          if (backGroundColor == System.Drawing.Color.White) {
            Background = selectedBrush;
          }
          else {
            Color from1 = GetColorFromLegacyColor(backGroundColor);
            Color to1 = selectedBrushColor;
            Background = CreateBackgroundGradiantBrush(from1, to1, 1);
          }
        }
        else {
          // Neither dragged over, highlighted nor selected: flat line colour at full opacity.
          Background = CreateBackgroundBrush(GetColorFromLegacyColor(LineItemInformation.LineStyle.BackColor), 1);
        }
      }
    }

    /// <summary>
    /// Points are in relative units, so (0,0) to (0,1) runs from the top edge to the bottom edge
    /// whatever the cell's size.
    /// </summary>
    private LinearGradientBrush CreateBackgroundGradiantBrush(Color ColorFrom, 
        Color ColorTo, double Opacity) {
      
      LinearGradientBrush brush = new LinearGradientBrush(ColorFrom, 
          ColorTo, new Point(0, 0), new Point(0.0, 1.0));
      brush.Opacity = Opacity;
      return brush;
    }

    #region Old Way
    /// <summary>
    /// Builds the price grid's columns from the header's VisiblePriceColumns with the same pattern
    /// as SetupColumns, adds two rows (three when promotional pricing is on or all three price rows
    /// are visible), then places the grid over the main grid's price columns. RenderDataFull calls
    /// it only while m_oPriceRowGrid is null, so in practice the grid is new each time.
    /// </summary>
    private void SetupPriceGrid() {
      bool bCreatedGrid = false;

      // On reuse only the columns are rebuilt; the row definitions are left as they are and rows
      // are added again below.
      if (m_oPriceRowGrid != null) {
        m_oPriceRowGrid.ColumnDefinitions.Clear();
      }
      else {
        m_oPriceRowGrid = new Grid();
        bCreatedGrid = true;
      }

      foreach (WPFLineItemDisplayColumn oColumn in LineItemInformation.SharedResources.HeaderControl.ColumnList.VisiblePriceColumns.Values) {
        ColumnDefinition col1 = new ColumnDefinition();
        // The name is "col" plus the enum name, for example "colQuantity", with "splitter"
        // appended for the splitter column.
        col1.Name = "col" + oColumn.LineItemDisplayColumn.ToString();
        m_oPriceRowGrid.ColumnDefinitions.Add(col1);
        StyleHelper.ApplyColumnDefStyle(LineItemInformation.SharedResources.Styles, col1, oColumn.LineItemDisplayColumn,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);

        // A Reserved column keeps its slot at zero width so every later column still lines up with
        // its header index.
        if (oColumn.LineItemDisplayColumn == LineItemDisplayColumns.Reserved) {
          col1.Width = new GridLength(0);
        }
        else {
          // One-way binding to the header column's Width, so resizing a header column resizes this
          // cell column at once.
          Binding b;
          b = new Binding();
          b.Source = oColumn.Column;
          b.Path = new PropertyPath("Width");
          b.Mode = BindingMode.OneWay;
          col1.SetBinding(ColumnDefinition.WidthProperty, b);

          // A header column with a splitter takes two grid columns, so the splitter gets its own
          // column bound to the splitter's width to keep later indices aligned.
          if (oColumn.SplitterColumn != null) {
            col1 = new ColumnDefinition();
            col1.Name = "col" + oColumn.LineItemDisplayColumn.ToString() + "splitter";
            m_oPriceRowGrid.ColumnDefinitions.Add(col1);
            StyleHelper.ApplyColumnDefStyle(LineItemInformation.SharedResources.Styles, col1, LineItemDisplayColumns.SplitterColumns,
                  LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            b = new Binding();
            b.Source = oColumn.SplitterColumn;
            b.Path = new PropertyPath("Width");
            b.Mode = BindingMode.OneWay;
            col1.SetBinding(ColumnDefinition.WidthProperty, b);

          }
        }
      }//end for

      // Counts the rows added here; it becomes the price grid's row span inside the main grid.
      int iTotalRows = 2;
      RowDefinition row = new RowDefinition();
      StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.PriceRowNumbers.PriceOne,
            LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
      m_oPriceRowGrid.RowDefinitions.Add(row);

      row = new RowDefinition();
      StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.PriceRowNumbers.PriceTwo,
            LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
      m_oPriceRowGrid.RowDefinitions.Add(row);

      // Show the additional customer price rows if promo pricing
      if ((LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing)
         || (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Customer) &&
                  LineItemInformation.PriceRowIsVisible(LineItemPriceType.Dealer) &&
                  LineItemInformation.PriceRowIsVisible(LineItemPriceType.Manufacturer))) {
        // The third price row exists under the same condition that makes
        // GetGridDisplayRowSpanForColumn return 3 for the tall cells, so both stay in step.
        row = new RowDefinition();
        StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.PriceRowNumbers.PriceThree,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        m_oPriceRowGrid.RowDefinitions.Add(row);

        iTotalRows++;
      }

      // Column span of the price grid inside the main grid. Starting at 6, a visible
      // CustomerListPrice adds 2 for its column and splitter, and one is then taken off: with the
      // list price visible the span is 7, without it 5.
      int iColumnSpan = 6;
      if (GetGridVisibleForColumn(LineItemDisplayColumns.CustomerListPrice)) {
        iColumnSpan += 2;
      }
      iColumnSpan--;

      // With no PriceName column (index below 0) the grid starts at the customer calculated price
      // column instead and spans one column less; with the list price visible that is 6.
      int column = GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName, LineItemDisplayGridTypes.Main);
      if (column < 0) {
        iColumnSpan--;
        column = GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayGridTypes.Main);
      }

      Grid.SetColumnSpan(m_oPriceRowGrid, iColumnSpan);
      Grid.SetColumn(m_oPriceRowGrid, column);
      Grid.SetRow(m_oPriceRowGrid, 0);
      Grid.SetRowSpan(m_oPriceRowGrid, iTotalRows);

      // An existing grid is already a child of LineItemGrid, so only a new one is added.
      if (bCreatedGrid) {
        LineItemGrid.Children.Add(m_oPriceRowGrid);
      }
    }
    #endregion

    /// <summary>
    /// Rebuilds LineItemGrid's column definitions from the header's visible columns, one per column
    /// plus one per splitter, each width bound to its header column. Cells are later placed by the
    /// header's display indices, so these definitions must be complete before any cell is added;
    /// ClearData leaves them in place.
    /// </summary>
    private void SetupColumns() {
      LineItemGrid.ColumnDefinitions.Clear();

      #region New Method With Dynamic
      foreach (WPFLineItemDisplayColumn oColumn in LineItemInformation.SharedResources.HeaderControl.ColumnList.Visible.Values) {
        ColumnDefinition col1 = new ColumnDefinition();
        col1.Name = "col" + oColumn.LineItemDisplayColumn.ToString();
        LineItemGrid.ColumnDefinitions.Add(col1);
        StyleHelper.ApplyColumnDefStyle(LineItemInformation.SharedResources.Styles, col1, oColumn.LineItemDisplayColumn,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);

        if (oColumn.LineItemDisplayColumn == LineItemDisplayColumns.Reserved) {
          col1.Width = new GridLength(0);
        }
        else {
          Binding b;
          b = new Binding();
          b.Source = oColumn.Column;
          b.Path = new PropertyPath("Width");
          b.Mode = BindingMode.OneWay;
          col1.SetBinding(ColumnDefinition.WidthProperty, b);

          if (oColumn.SplitterColumn != null) {
            col1 = new ColumnDefinition();
            col1.Name = "col" + oColumn.LineItemDisplayColumn.ToString() + "splitter";
            LineItemGrid.ColumnDefinitions.Add(col1);
            StyleHelper.ApplyColumnDefStyle(LineItemInformation.SharedResources.Styles, col1, LineItemDisplayColumns.SplitterColumns,
                  LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            b = new Binding();
            b.Source = oColumn.SplitterColumn;
            b.Path = new PropertyPath("Width");
            b.Mode = BindingMode.OneWay;
            col1.SetBinding(ColumnDefinition.WidthProperty, b);
          }
        }
      }//end for
      #endregion
    }

    /// <summary>
    /// Clears all the child controls from the screen
    /// </summary>
    private void ClearData() {
      // The custom control is asked to clear itself and then dropped, so the next full render
      // creates a fresh one.
      if (m_oCustomLineItemControl != null) {
        m_oCustomLineItemControl.ClearData();
        m_oCustomLineItemControl = null;
      }

      // The price grid is detached and nulled, which makes RenderDataFull call SetupPriceGrid
      // again on the next render.
      if (m_oPriceRowGrid != null) {
        LineItemGrid.Children.Remove(m_oPriceRowGrid);
        m_oPriceRowGrid.RowDefinitions.Clear();
        m_oPriceRowGrid.Children.Clear();
        m_oPriceRowGrid = null;
      }
      // Removes every cell including the hidden focus box; the column definitions stay because
      // SetupColumns owns them.
      LineItemGrid.RowDefinitions.Clear();
      LineItemGrid.Children.Clear();
    }

    /// <summary>
    /// This is the main worker. It makes all the items display on the screen.
    /// </summary>
    /// <remarks></remarks>
    /// <param name="clearExistingControls"></param>
    private void RenderData(bool clearExistingControls) {
      // With clearExistingControls true the grid is emptied and every cell built anew; with false
      // each Add method finds the existing Border for its cell through FindOrCreateBorder and only
      // rewrites the content. An error status takes precedence over the view, and a view other
      // than Full or Lite draws nothing.
      Loading = true;
      if (clearExistingControls) {
        ClearData();
      }

      if (LineItemInformation.DisplayStatus == LineItemDisplayStatus.Error) {
        RenderDataErrorLine(clearExistingControls);
      }
      else {
        switch (LineItemInformation.SharedResources.Settings.LineItemControlView) {
          case LineItemControlViews.Full:
            RenderDataFull(clearExistingControls);
            break;
          case LineItemControlViews.Lite:
            RenderDataLite(clearExistingControls);
            break;
          default:
            break;
        }
      }

      // Should fix problems with the dragging jumping into the line items by the mouse cursor
      // Should have the first found textbox loose the focus, and that stops the insertion cursor 
      //       from jumping over the mouse pointer sometimes.
      if (clearExistingControls) {
        // The focus box is only recreated after a clear, because only then was the previous one
        // removed with the other children.
        m_oDummyTextBoxForFocus = new TextBox();
        m_oDummyTextBoxForFocus.Visibility = Visibility.Hidden;
        m_oDummyTextBoxForFocus.Focusable = false;
        LineItemGrid.Children.Add(m_oDummyTextBoxForFocus);
      }

      Loading = false;
    }

    /// <summary>
    /// Draws a line whose data could not be shown: the line number in the top row, and below it a
    /// message that starts at column 1 and spans as many columns as GetVisibleColumnCount reports,
    /// tagged with the PrivateNotes column type.
    /// </summary>
    private void RenderDataErrorLine(bool clearExistingControls) {
      int iRow = 0;

      // Rows are added on a rebuild or when the grid has none yet, so an in-place refresh does not
      // stack extra rows.
      if (clearExistingControls || (LineItemGrid.RowDefinitions.Count <= 0)) {
        RowDefinition row = new RowDefinition();
        StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.One,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        LineItemGrid.RowDefinitions.Add(row);

        row = new RowDefinition();
        StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Two,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        LineItemGrid.RowDefinitions.Add(row);
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.LineNumber)) {
        AddTextBlock(LineItemInformation.LineNumber, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LineNumber),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LineNumber),
                LineItemDisplayColumns.LineNumber, clearExistingControls, LineItemDisplayGridTypes.Main, false);
      }
      AddTextBlock(LineItemControlResources.Strings.ThisLineItemdoesnothaveavalidentryPleasedeletethelineandrecreate, 
          iRow + 1, 1, 1, GetVisibleColumnCount(), LineItemDisplayColumns.PrivateNotes, 
          LineItemDisplayPriceTypes.None, clearExistingControls, LineItemDisplayGridTypes.Main, false);
    }

    /// <summary>
    /// Full mode will display all the icons, all the line items, and any child lines assigned to it.
    /// </summary>
    /// <param name="clearExistingControls"></param>
    /// <remarks></remarks>
    private void RenderDataFull(bool clearExistingControls) {
      // Lays out the full view. Rows 0 and 1 always exist; a third price row, a message row and a
      // custom-control row are added in that order when needed, and their indices are kept in
      // iPriceRowThree, iPKMessageRow and iCustomLineControl, where -1 means absent and makes the
      // matching Add method skip. For example with promotional pricing, a message and a custom
      // control the rows are 2, 3 and 4; without promotional pricing the message takes row 2 and
      // the custom control row 3.
      int priceRow = 1;
      int iRow = 0;
      int iPriceRowThree = -1;
      int iPKMessageRow = -1;
      int iCustomLineControl = -1;
      // Read before any row is added; after ClearData it is false, so every row-adding block runs
      // on a rebuild.
      bool bHasRows = LineItemGrid.RowDefinitions.Count > 0;
      bool bPromo = false;
      bool bIsCustomLine = false;

      // A line counts as custom when its master or the line itself has the A2KCustomLine source
      // type; such lines skip the expander, line number, quantity and lead time cells.
      if ((LineItemInformation.LineItemMaster != null) && (LineItemInformation.LineItemMaster.LineItemSourceType ==
                      LineItemSourceType.A2KCustomLine))
        bIsCustomLine = true;
      else if ((LineItemInformation.LineItem != null) && (LineItemInformation.LineItem.LineItemSourceType == LineItemSourceType.A2KCustomLine))
        bIsCustomLine = true;

      if (clearExistingControls || !bHasRows) {
        RowDefinition row = new RowDefinition();
        StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.One,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        LineItemGrid.RowDefinitions.Add(row);

        row = new RowDefinition();
        StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Two,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        LineItemGrid.RowDefinitions.Add(row);
      }

      // Show the additional customer price rows if promo pricing
      if ((LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing)
         || (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Customer) &&
                  LineItemInformation.PriceRowIsVisible(LineItemPriceType.Dealer) &&
                  LineItemInformation.PriceRowIsVisible(LineItemPriceType.Manufacturer))) {
        if (clearExistingControls || !bHasRows) {
          RowDefinition row = new RowDefinition();
          StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Three,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          LineItemGrid.RowDefinitions.Add(row);
        }
        // The third price row sits right after row 1, so it is row 2.
        iPriceRowThree = priceRow + 1;
        bPromo = true;
      }

      // Add promotions comments?
      if (LineItemInformation.LineItemControlMessage.Length > 0) {
        // The message row index is only assigned while rows are being created, so on an in-place
        // refresh iPKMessageRow stays -1 and AddPKMessage leaves the existing message cell as it
        // is.
        if (clearExistingControls || !bHasRows) {
          RowDefinition row = new RowDefinition();
          if (bPromo == true) {
            StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Four,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            iPKMessageRow = iPriceRowThree + 1;
          }
          else {
            StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Three,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            iPKMessageRow = priceRow + 1;
          }
          LineItemGrid.RowDefinitions.Add(row);
        }
      }

      // Add space for the custom line item control?
      if (LineItemInformation.LineItem != null && LineItemInformation.SharedResources.Settings.ValidSettingsForCustomWPFControl) {
        // The custom control row follows the last optional row before it; like the message row,
        // its index is only known when rows are being created.
        if (clearExistingControls || !bHasRows) {
          RowDefinition row = new RowDefinition();
          if (iPKMessageRow > -1) {
            StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Custom,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            iCustomLineControl = iPKMessageRow + 1;
          }
          else if (iPriceRowThree > -1) {
            StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Custom,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            iCustomLineControl = iPriceRowThree + 1;
          }
          else {
            StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.Custom,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
            iCustomLineControl = priceRow + 1;
          }
          LineItemGrid.RowDefinitions.Add(row);
        }
      }

      // AddExpanderButtonForChildren shows the toggle only on a master row with more than one line
      // item, and otherwise adds an empty placeholder Border.
      if (GetGridVisibleForColumn(LineItemDisplayColumns.Expander) && (bIsCustomLine == false)) {
        AddExpanderButtonForChildren(string.Empty, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Expander),
                LineItemInformation.GetButtonInformation(LineItemDisplayColumns.Expander, ButtonTypes.Expander),
                clearExistingControls, LineItemDisplayGridTypes.Main);
      }

      // Each field below follows the same rule: an editable field gets a text box through
      // AddEditBlock, any other a text block through AddTextBlock, both in the main grid at the
      // header's display index.
      if (GetGridVisibleForColumn(LineItemDisplayColumns.LineNumber) && (bIsCustomLine == false)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.LineNumber)) {
          AddEditBlock(LineItemInformation.LineNumber, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LineNumber),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LineNumber),
                  LineItemDisplayColumns.LineNumber, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.LineNumber, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LineNumber),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LineNumber), 1,
                  LineItemDisplayColumns.LineNumber, LineItemDisplayPriceTypes.None,
                  clearExistingControls, LineItemDisplayGridTypes.Main, LineItemInformation.LineNumberAlignment, false,
                  0, AdditionalDisplayRows.None);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Quantity) && (bIsCustomLine == false)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Quantity)) {
          AddEditBlock(LineItemInformation.Quantity.ToString(), iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Quantity),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Quantity),
                  LineItemDisplayColumns.Quantity, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.Quantity.ToString(), iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Quantity),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Quantity),
                  LineItemDisplayColumns.Quantity, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.LeadTime) && (bIsCustomLine == false)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.LeadTime)) {
          AddEditBlock(LineItemInformation.LeadTime, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LeadTime),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LeadTime),
                  LineItemDisplayColumns.LeadTime, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.LeadTime, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LeadTime),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LeadTime),
                  LineItemDisplayColumns.LeadTime, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.PKVersion)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.PKVersion)) {
          AddEditBlock(LineItemInformation.PKVersion, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.PKVersion),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PKVersion),
                  LineItemDisplayColumns.PKVersion, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.PKVersion, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.PKVersion),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PKVersion),
                  LineItemDisplayColumns.PKVersion, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Picture)) {
        CreateImageRecord(iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Picture),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Picture), clearExistingControls);
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Description)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Description)) {
          AddEditBlock(LineItemInformation.Description, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Description),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Description),
                  LineItemDisplayColumns.Description, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          // With this setting the short description is shown and the long description becomes its
          // tooltip.
          if (LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowLineItemLongDescriptionAsToolTip) {
            AddTextBlock(LineItemInformation.Description, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Description),
                   GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Description), 1,
                   LineItemDisplayColumns.Description, LineItemDisplayPriceTypes.None,
                   clearExistingControls, LineItemDisplayGridTypes.Main, WPFTextAlignment.FromStyle, false, LineItemInformation.LongDescription);
          }
          else {
            AddTextBlock(LineItemInformation.Description, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Description),
                   GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Description),
                   LineItemDisplayColumns.Description, clearExistingControls, LineItemDisplayGridTypes.Main, false);
          }
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Comment)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Comment)) {
          AddEditBlock(LineItemInformation.Comment, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Comment),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Comment),
                  LineItemDisplayColumns.Comment, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.Comment, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Comment),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Comment),
                  LineItemDisplayColumns.Comment, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Rejected)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Rejected)) {
         // The Rejected check box appears only on a master row or on a master with exactly one
         // visible child line; when the field is not editable the box is shown disabled.
         if(LineItemInformation.IsLineItemMaster||LineItemInformation.LineItemMaster.ChildLineVisibleCount==1)
          AddCheckBox(LineItemInformation.Rejected, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Rejected),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Rejected),
                  LineItemDisplayColumns.Rejected, LineItemDisplayPriceTypes.None, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
        else
         if(LineItemInformation.IsLineItemMaster||LineItemInformation.LineItemMaster.ChildLineVisibleCount==1)
          AddCheckBox(LineItemInformation.Rejected, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Rejected),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Rejected), 
                  LineItemDisplayColumns.Rejected, LineItemDisplayPriceTypes.None, clearExistingControls, LineItemDisplayGridTypes.Main, true);      

      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.SKU)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.SKU)){
          // The SKU cell follows the same master-or-single-visible-child rule as the Rejected
          // check box.
          if(LineItemInformation.IsLineItemMaster || LineItemInformation.LineItemMaster.ChildLineVisibleCount == 1)
            AddEditBlock(LineItemInformation.SKUIdentifier, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.SKU),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.SKU),
                LineItemDisplayColumns.SKU, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          if(LineItemInformation.IsLineItemMaster || LineItemInformation.LineItemMaster.ChildLineVisibleCount == 1)
            AddTextBlock(LineItemInformation.SKUIdentifier, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.SKU),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.SKU),
                LineItemDisplayColumns.SKU, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }
      // The price grid is built only when at least one price row is visible; the dealer and
      // manufacturer methods check visibility again before placing anything in it.
      if (m_oPriceRowGrid == null) {
        if (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Manufacturer)
           || LineItemInformation.PriceRowIsVisible(LineItemPriceType.Dealer)
           || LineItemInformation.PriceRowIsVisible(LineItemPriceType.Customer)) {
          SetupPriceGrid();
        }
      }

      // GetPriceRowLocation gives each price type its row inside the price grid; each Add method
      // below skips its work when its price row is not visible.
      int manRow = LineItemInformation.GetPriceRowLocation(LineItemPriceType.Manufacturer);
      AddManufacturerPrice(manRow, clearExistingControls);
      int dealerRow = LineItemInformation.GetPriceRowLocation(LineItemPriceType.Dealer);
      AddDealerPrice(dealerRow, clearExistingControls);

      int customerRow = LineItemInformation.GetPriceRowLocation(LineItemPriceType.Customer);
      AddCustomerPrice(customerRow, clearExistingControls, LineItemDisplayGridTypes.Price);

      // With publish versions shown, the icons are split into a brand entry and an IconDisplay
      // entry; iconRow is passed as the second value of each entry, 2 for the first entry and 3
      // for IconDisplay when a brand entry comes before it.
      if (((BaseProgrammingPointParams)LineItemInformation.SharedResources.Settings).AppObject.AppConfig.ShowPublishVersion) {
        List<LineItemDisplayIconInfo> lineItemIconInfoList = new List<LineItemDisplayIconInfo>();
        int iconRow = -1;
        if (LineItemInformation.SharedResources.HeaderControl.ColumnList.ContainsKey(LineItemDisplayColumns.BrandPicture) &&
            LineItemInformation.SharedResources.HeaderControl.ColumnList[LineItemDisplayColumns.BrandPicture].Visible) {
          iconRow = 2;
          lineItemIconInfoList.Add(new LineItemDisplayIconInfo(iRow, iconRow, LineItemDisplayColumns.BrandPicture));
          iconRow = 3;
        }
        else {
          iconRow = 2;
        }
        lineItemIconInfoList.Add(new LineItemDisplayIconInfo(priceRow, iconRow, LineItemDisplayColumns.IconDisplay));
        // Passing false means the borders are looked up rather than forced new, so an in-place
        // refresh reuses the existing icon cells.
        AddIcons(lineItemIconInfoList, false);
      }
      else {
        // The icon block starts at row 1, column 1, and spans the width from
        // GetColumnSpanForIcons.
        AddIcons(priceRow, 1, GetColumnSpanForIcons(), GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.IconDisplay), clearExistingControls, false);
      }

      // PK Message line
      AddPKMessage(iPKMessageRow, 1, GetVisibleColumnCount(), clearExistingControls);

      // Check for Custom Control
      if (LineItemInformation.LineItem != null &&
        LineItemInformation.SharedResources.Settings.ValidSettingsForCustomWPFControl) {
        // The custom control is created once and kept across in-place renders. On a rebuild its
        // optional expander and a CustomLineItem Border are placed in the custom row, starting at
        // column 2 when the expander is shown and at column 1 otherwise, and stretching to the
        // last grid column.
        Border oBorder = null;
        if (m_oCustomLineItemControl == null)
          m_oCustomLineItemControl = CreateCustomWPFLineItemControl();
        if (clearExistingControls || !bHasRows) {
          if (m_oCustomLineItemControl.ShowExpanderButton) {
            AddExpanderButtonForCustomControl(string.Empty, iCustomLineControl,
              GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomLineItemExpander),
              LineItemInformation.GetButtonInformation(LineItemDisplayColumns.CustomLineItemExpander, ButtonTypes.CustomControlExpander),
              clearExistingControls, LineItemDisplayGridTypes.Main);
          }

          // Add the Border
          bool bFoundExisting = false;
          oBorder = FindOrCreateBorder(LineItemDisplayColumns.CustomLineItem, LineItemDisplayPriceTypes.None,
              ButtonTypes.None, clearExistingControls, out bFoundExisting, LineItemDisplayGridTypes.Main);
          if (!bFoundExisting) {
            // Add the Control to the Border
            oBorder.Child = (UIElement)m_oCustomLineItemControl;

            // Adjust the border location
            int columnNum = GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomLineItem);
            // GetMaximumColumnSpanFrom makes the border reach the last column; with 12 grid
            // columns and a start at 2 the span is 10.
            Grid.SetColumn(oBorder, columnNum);
            Grid.SetColumnSpan(oBorder, GetMaximumColumnSpanFrom(columnNum));
            Grid.SetRow(oBorder, iCustomLineControl);

            // Add the border to the Grid
            LineItemGrid.Children.Add(oBorder);
          }
        }

        // Load the Control
        if (oBorder == null) {
          // On an in-place refresh the existing border is looked up; if none is found,
          // FindOrCreateBorder returns an unattached new Border, which is dropped so the control
          // receives null.
          bool bFoundExisting = false;
          oBorder = FindOrCreateBorder(LineItemDisplayColumns.CustomLineItem, LineItemDisplayPriceTypes.None,
              ButtonTypes.None, clearExistingControls, out bFoundExisting, LineItemDisplayGridTypes.Main);
          if (!bFoundExisting)
            oBorder = null;
        }
        // With an expander the toggle state decides whether the control is visible or collapsed;
        // without one it is always visible.
        if (m_oCustomLineItemControl != null) {
          if (m_oCustomLineItemControl.ShowExpanderButton) {
            m_oCustomLineItemControl.RenderDataFull(clearExistingControls, oBorder, 
              LineItemInformation.LineItem.CustomLineItemControlVisibility ? Visibility.Visible : Visibility.Collapsed);
          }
          else {
            m_oCustomLineItemControl.RenderDataFull(clearExistingControls, oBorder, Visibility.Visible);
          }
        }
      }
    }

    /// <summary>
    /// Loads the assembly named in the configuration and creates the named class in it, matching
    /// the class name without regard to case. An empty assembly name returns null; a class that
    /// cannot be found raises an ApplicationException, and one that does not implement
    /// ICustomLineItemControl fails at the cast.
    /// </summary>
    private ICustomLineItemControl CreateCustomWPFLineItemControl() {
      string sAssemblyName;
      string sReferencingAssemblyClass;
      ICustomLineItemControl oCustomControl = null;
      sAssemblyName = LineItemInformation.SharedResources.Settings.AppObject.AppConfig.WPFCustomLineItemControlAssembly;
      sReferencingAssemblyClass = LineItemInformation.SharedResources.Settings.AppObject.AppConfig.WPFCustomLineItemControlClass;
      if (sAssemblyName.Length > 0) {
        Assembly oAssembly;
        oAssembly = System.Reflection.Assembly.Load(sAssemblyName);
        if (oAssembly != null) {
          oCustomControl = (ICustomLineItemControl)
          oAssembly.CreateInstance(sReferencingAssemblyClass, true);
          if (oCustomControl == null)
            throw new System.ApplicationException("Could not create Custom Line Item Control object " +
              sAssemblyName + "." + sReferencingAssemblyClass);
        }
        oCustomControl.LineItemInformation = LineItemInformation;
      }
      return oCustomControl;
    }

    /// <summary>
    /// Looks up the cell's Border without forcing a new one and sets its row span.
    /// FindOrCreateBorder returns a new Border when none matches, so for a missing cell the span
    /// goes on a Border that is not in any grid.
    /// </summary>
    private void SetRowSpan(LineItemDisplayColumns type, LineItemDisplayPriceTypes priceType, ButtonTypes buttonType, 
        int span, LineItemDisplayGridTypes gridType) {
      bool bFoundExisting;
      Border border = FindOrCreateBorder(type, priceType, buttonType, false, out bFoundExisting, gridType);
      if (border != null)
        Grid.SetRowSpan(border, span);
    }

    /// <summary>
    /// Places the customer price cells. When promotional pricing is on and the line has promotions,
    /// it computes list and promotional totals from the displayed strings and may add a list-price
    /// row, a scaled-discount message and promotion text; otherwise it places the price-name label
    /// or button, the price, the list price and the extended price on one row. Every displayed
    /// price goes through the OverridePricingDisplay hook first.
    /// </summary>
    private void AddCustomerPrice(int row, bool clearExistingControls, LineItemDisplayGridTypes gridType) {
      if (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Customer)) {
        AppliedCustomerPromotionList oCustomerPromotions = null;

        if (LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing) {
          oCustomerPromotions = LineItemInformation.CustomerPromotions;
        }
        if (oCustomerPromotions != null) {
          // Get the Line Item total price to be used to understand the 
          string sSafetyCheckPriceValue = LineItemInformation.CustomerList;
          double iCustomerListPriceAmt;
          // Prices are parsed from their displayed currency text in the current culture; a failed
          // parse leaves 0.
          double.TryParse(sSafetyCheckPriceValue, System.Globalization.NumberStyles.Currency, System.Globalization.CultureInfo.CurrentCulture.NumberFormat, out iCustomerListPriceAmt);
          double iCustomerListPriceExt = LineItemInformation.Quantity * iCustomerListPriceAmt;
          double iAdjustmentAmt;
          double.TryParse(LineItemInformation.CustomerPrice, System.Globalization.NumberStyles.Currency, System.Globalization.CultureInfo.CurrentCulture.NumberFormat, out iAdjustmentAmt);
          iAdjustmentAmt *= LineItemInformation.Quantity;
          double iTotalAltPriceExt;
          double.TryParse(LineItemInformation.CustomerExtended, System.Globalization.NumberStyles.Currency, System.Globalization.CultureInfo.CurrentCulture.NumberFormat, out iTotalAltPriceExt);
          // The promotional amount is the displayed extended price minus price times quantity,
          // added to the list extension. Example: list $100.00, price $90.00, quantity 3, extended
          // $255.00 gives 300 list extension, 270 adjusted, a promotion of -15 and a list
          // extension of 285.
          double iPromoAmount = iTotalAltPriceExt - iAdjustmentAmt;
          iCustomerListPriceExt += iPromoAmount;

          // Account for multiple price rows
          int iCurrentRow = row;
          // Line item
          if (LineItemInformation.IsLineItem ||
               (LineItemInformation.IsLineItemMaster &&
                LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowCustomerListPriceOnLineItemMaster)) {
            // Only in the price grid, and only when the list price differs from the price, an
            // extra row shows the list price and its extension; the price then moves down one row,
            // so with row 0 the list is on row 0 and the price on row 1.
            if ((gridType == LineItemDisplayGridTypes.Price) &&
                LineItemInformation.CustomerList != LineItemInformation.CustomerPrice) {
              // CUSTOMER LIST
              PricingDisplayControlParameters oOverride = new PricingDisplayControlParameters(
                LineItemInformation.SharedResources.Settings.AppObject,
                LineItemInformation.SharedResources.Settings.Quote);
              oOverride.IntendedPriceToDisplay = LineItemInformation.CustomerList;
              oOverride.LineItem = null;
              oOverride.LineItemMaster = null;
              oOverride.PricingDisplayLocation = PricingDisplayLocations.LineItem;
              oOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerList;

              // The hook returns true when it has put its own text in OveriddenPriceToDisplay,
              // which is then shown instead of the intended price.
              bool bOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oOverride);

              AddTextBlock(
                 bOverride ? oOverride.OveriddenPriceToDisplay : LineItemInformation.CustomerList,
                 row,
                 GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerCalculatedPrice, gridType),
                 GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerCalculatedPrice),
                 1,
                 LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayPriceTypes.Customer,
                 clearExistingControls, gridType, WPFTextAlignment.FromStyle, false, row,
                  AdditionalDisplayRows.PromoCustomerListPrice);
              // CUSOMER LIST EXT
              oOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerListExt;
              // "c" formats with the current culture's currency format, so 285 shows as $285.00
              // under en-US.
              oOverride.IntendedPriceToDisplay = iCustomerListPriceExt.ToString("c");
              bOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oOverride);

              AddTextBlock(
                 bOverride ? oOverride.OveriddenPriceToDisplay : oOverride.IntendedPriceToDisplay,
                 row,
                 GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerListExtended, gridType),
                 GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerListExtended),
                 1,
                 LineItemDisplayColumns.CustomerListExtended, LineItemDisplayPriceTypes.Customer,
                 clearExistingControls, gridType, WPFTextAlignment.FromStyle, false, row,
                 AdditionalDisplayRows.PromoCustomerListPrice);

              iCurrentRow++;
            }
          }

          // CUSTOMER PRICE
          PricingDisplayControlParameters oCustomerPriceOverride = new PricingDisplayControlParameters(
                LineItemInformation.SharedResources.Settings.AppObject,
                LineItemInformation.SharedResources.Settings.Quote);
          // The customer price is placed on iCurrentRow, which is one below the list row when that
          // row was added.
          oCustomerPriceOverride.IntendedPriceToDisplay = LineItemInformation.CustomerPrice;
          oCustomerPriceOverride.LineItem = null;
          oCustomerPriceOverride.LineItemMaster = null;
          oCustomerPriceOverride.PricingDisplayLocation = PricingDisplayLocations.LineItem;
          oCustomerPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerPrice;

          bool bCustomerPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oCustomerPriceOverride);

          AddTextBlock(
             bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
             iCurrentRow,
             GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerCalculatedPrice, gridType),
             GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerCalculatedPrice),
             1,
             LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayPriceTypes.Customer,
             clearExistingControls, gridType, WPFTextAlignment.FromStyle, false, iCurrentRow,
              AdditionalDisplayRows.PromoCustomerPrice);

          // Scaled Quantity Discount
          if (gridType == LineItemDisplayGridTypes.Price) {
            // A scaled-discount message is added below the price when the list differs from the
            // price, a promotional text is configured, and the only promotion is tiered and
            // scaled.
            if (LineItemInformation.CustomerList != LineItemInformation.CustomerPrice &&
                !LineItemInformation.SharedResources.Settings.AppObject.AppConfig.AdditionalUnitPromotionalTextIsNullOrEmpty()) {
              if (oCustomerPromotions.Count == 1 &&
                oCustomerPromotions[0].IsTieredPromotion &&
                oCustomerPromotions[0].TieredDiscountType == CustomerPriceItem.TieredDiscountTypes.Scaled) {
                if (oCustomerPromotions[0].TieredDiscountValue != 0 || LineItemInformation.IsLineItemMaster) {
                  double adjustmentAmt;
                  double.TryParse(LineItemInformation.CustomerPrice, System.Globalization.NumberStyles.Currency, System.Globalization.CultureInfo.CurrentCulture.NumberFormat, out adjustmentAmt);
                  if (iCustomerListPriceAmt > 0) {
                    // The savings count is quantity times the unit discount divided by the list
                    // price, rounded by Convert.ToInt32 to the nearest integer with halves going
                    // to the even number. Example: quantity 25, list 100 and price 90 give 2.5,
                    // which becomes 2; quantity 3 gives 0.3, which becomes 0.
                    int savings = Convert.ToInt32(((LineItemInformation.Quantity * (iCustomerListPriceAmt - adjustmentAmt)) / iCustomerListPriceAmt));
                    string sqdmessage = LineItemInformation.SharedResources.Settings.AppObject.AppConfig.AdditionalUnitPromotionalText(savings);

                    AddTextBlock(
                        sqdmessage,
                        iCurrentRow + 1,
                        GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerCalculatedPrice, gridType),
                        GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerCalculatedPrice),
                        1,
                        LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayPriceTypes.Customer,
                        clearExistingControls, gridType, WPFTextAlignment.FromStyle, false, iCurrentRow + 1,
                        AdditionalDisplayRows.PromoCustomerPrice
                        );
                  }
                }
              }
            }
          }

          // CUSTOMER PRICE EXTENDED
          oCustomerPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerListExt;
          // The extended cell shows price times quantity from the computation above, 270 in the
          // earlier example, formatted as currency.
          oCustomerPriceOverride.IntendedPriceToDisplay = iAdjustmentAmt.ToString("c");
          bCustomerPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oCustomerPriceOverride);

          AddTextBlock(
             bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
             iCurrentRow,
             GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerListExtended, gridType),
             GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerListExtended),
             1,
             LineItemDisplayColumns.CustomerListExtended, LineItemDisplayPriceTypes.Customer,
             clearExistingControls, gridType, WPFTextAlignment.FromStyle, false, iCurrentRow,
              AdditionalDisplayRows.PromoCustomerPriceExtended);

          // PROMO TEXT
          if (oCustomerPromotions.Count > 0) {
            // The promotion text goes into the main grid at row 0 in the CustomerPromoText column,
            // spanning the tall-cell height; it stays empty unless TranslateCustomerPromotionText
            // returns true and supplies a description.
            int iSpan = GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerPromoText);
            CustomerPromotionsInfoParam eventForLine = new CustomerPromotionsInfoParam {
              CustomerListPriceExt = iCustomerListPriceExt,
              CalcListPrice = LineItemInformation.GetCalculatedPriceInformationForLineItem(LineItemPriceType.Customer, LineItemPriceCategory.Extended),
              CustomerPriceExt = LineItemInformation.CustomerExtended,
              Promotions = oCustomerPromotions,
              Quantity = Convert.ToDouble(LineItemInformation.Quantity)
            };

            string sDescription = string.Empty;
            if (LineItemInformation.SharedResources.Settings.ProgrammingPoints.TranslateCustomerPromotionText(
                        eventForLine)) {
              sDescription = eventForLine.PromotionDescription;
            }

            AddTextBlock(
                sDescription,
                0,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerPromoText),
                iSpan,
                1,
                LineItemDisplayColumns.CustomerPromoText, LineItemDisplayPriceTypes.None,
                clearExistingControls, LineItemDisplayGridTypes.Main, WPFTextAlignment.FromStyle, false);
          }

        }
        else {
          // CUSTOMER PRICE
          PricingDisplayControlParameters oCustomerPriceOverride = new PricingDisplayControlParameters(
                LineItemInformation.SharedResources.Settings.AppObject,
                LineItemInformation.SharedResources.Settings.Quote);
          // Standard branch, also taken when promotional pricing is on but the line has no
          // promotions.
          oCustomerPriceOverride.IntendedPriceToDisplay = LineItemInformation.CustomerPrice;
          oCustomerPriceOverride.LineItem = null;
          oCustomerPriceOverride.LineItemMaster = null;
          oCustomerPriceOverride.PricingDisplayLocation = PricingDisplayLocations.LineItem;
          oCustomerPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerPrice;

          bool bCustomerPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oCustomerPriceOverride);

          // The price-name cell is shown only outside promotional mode and when the pricing column
          // is not hidden; if the price form may be opened it is a button whose click runs
          // newButton_Click.
          if (!LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing &&
              !LineItemInformation.SharedResources.Settings.AppObject.AppConfig.HidePricingColumn) {
            if (LineItemInformation.EditPriceScreenAllowed(LineItemPriceType.Customer) == true) {
              AddButton(LineItemInformation.GetPriceButtonLabel(LineItemPriceType.Customer),
                  LineItemInformation.GetPriceButtonToolTip(LineItemPriceType.Customer),
                  row,
                  GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName, gridType),
                  LineItemInformation.GetButtonInformation(LineItemDisplayColumns.PriceName, ButtonTypes.CustomerCustomPriceForm),
                  clearExistingControls, gridType);
            }
            else {
              AddTextBlock(LineItemInformation.GetPriceButtonLabel(LineItemPriceType.Customer),
                      row,
                      GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName, gridType),
                      GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PriceName),
                      LineItemDisplayColumns.PriceName, LineItemDisplayPriceTypes.Customer,
                      clearExistingControls, gridType, false);
            }
          }

          // The same column tag and price type are used when the text box later commits, so
          // ProcessEditAction sees which price was edited.
          if (LineItemInformation.AllowEdit(LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayPriceTypes.Customer)) {
            AddEditBlock(
                bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
                row,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerCalculatedPrice, gridType),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerCalculatedPrice),
                LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayPriceTypes.Customer,
                clearExistingControls, gridType);
          }
          else {
            AddTextBlock(
                bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
                row,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerCalculatedPrice, gridType),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerCalculatedPrice),
                LineItemDisplayColumns.CustomerCalculatedPrice, LineItemDisplayPriceTypes.Customer,
                clearExistingControls, gridType, false);
          }

          // CUSTOMER LIST
          oCustomerPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerList;
          // One parameter object is reused: only the display type and intended price change before
          // the hook is asked again.
          oCustomerPriceOverride.IntendedPriceToDisplay = LineItemInformation.CustomerList;

          bCustomerPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oCustomerPriceOverride);

          // On a master row the list price can also appear through the
          // ShowCustomerListPriceOnLineItemMaster setting even when list prices are otherwise
          // hidden.
          if (LineItemInformation.ListPriceIsVisible() ||
                (LineItemInformation.IsLineItemMaster && ((BaseProgrammingPointParams)LineItemInformation.SharedResources.Settings).AppObject.AppConfig.ShowCustomerListPriceOnLineItemMaster)) {
            if (LineItemInformation.AllowEdit(LineItemDisplayColumns.CustomerListPrice, LineItemDisplayPriceTypes.Customer)) {
              AddEditBlock(
                  bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
                  row,
                  GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerListPrice, gridType),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerListPrice),
                  LineItemDisplayColumns.CustomerListPrice, LineItemDisplayPriceTypes.Customer,
                  clearExistingControls, gridType);
            }
            else {
              AddTextBlock(
                  bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
                  row,
                  GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerListPrice, gridType),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerListPrice),
                  LineItemDisplayColumns.CustomerListPrice, LineItemDisplayPriceTypes.Customer,
                  clearExistingControls, gridType, false);
            }
          }

          // CUSTOMER LIST EXT
          oCustomerPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemCustomerListExt;
          oCustomerPriceOverride.IntendedPriceToDisplay = LineItemInformation.CustomerExtended;

          bCustomerPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oCustomerPriceOverride);

          if (LineItemInformation.AllowEdit(LineItemDisplayColumns.CustomerListExtended, LineItemDisplayPriceTypes.Customer)) {
            AddEditBlock(
                    bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
                    row,
                    GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerListExtended, gridType),
                    GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerListExtended),
                    LineItemDisplayColumns.CustomerListExtended, LineItemDisplayPriceTypes.Customer,
                    clearExistingControls, gridType);
          }
          else {
            AddTextBlock(
                    bCustomerPriceOverride ? oCustomerPriceOverride.OveriddenPriceToDisplay : oCustomerPriceOverride.IntendedPriceToDisplay,
                    row,
                    GetGridDisplayIndexForColumn(LineItemDisplayColumns.CustomerListExtended, gridType),
                    GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.CustomerListExtended),
                    LineItemDisplayColumns.CustomerListExtended, LineItemDisplayPriceTypes.Customer,
                    clearExistingControls, gridType, false);
          }
        }
      }
    }

    /// <summary>
    /// Dealer prices are skipped in promotional mode and always go into the price grid: a name
    /// label or button, the price, the list price when list prices are visible, and the extension.
    /// Column indices come from the one-argument GetGridDisplayIndexForColumn, which resolves
    /// through the price-grid branch.
    /// </summary>
    private void AddDealerPrice(int row, bool clearExistingControls) {
      if (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Dealer) &&
          !LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing) {
        if (!LineItemInformation.SharedResources.Settings.AppObject.AppConfig.HidePricingColumn) {
          if (LineItemInformation.EditPriceScreenAllowed(LineItemPriceType.Dealer) == true) {
            AddButton(LineItemInformation.GetPriceButtonLabel(LineItemPriceType.Dealer),
                LineItemInformation.GetPriceButtonToolTip(LineItemPriceType.Dealer),
                row,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName), LineItemInformation.GetButtonInformation(LineItemDisplayColumns.PriceName, ButtonTypes.DealerCustomPriceForm),
                clearExistingControls, LineItemDisplayGridTypes.Price);
          }
          else {
            AddTextBlock(LineItemInformation.GetPriceButtonLabel(LineItemPriceType.Dealer),
                row,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PriceName),
                LineItemDisplayColumns.PriceName, LineItemDisplayPriceTypes.Dealer,
                clearExistingControls, LineItemDisplayGridTypes.Price, false);
          }
        }

        PricingDisplayControlParameters oDealerCalculatedPriceOverride = new PricingDisplayControlParameters(
          LineItemInformation.SharedResources.Settings.AppObject,
          LineItemInformation.SharedResources.Settings.Quote);
        oDealerCalculatedPriceOverride.IntendedPriceToDisplay = LineItemInformation.DealerPrice;
        oDealerCalculatedPriceOverride.LineItem = null;
        oDealerCalculatedPriceOverride.LineItemMaster = null;
        oDealerCalculatedPriceOverride.PricingDisplayLocation = PricingDisplayLocations.LineItem;
        oDealerCalculatedPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemDealerPrice;

        bool bDealerCalculatedPriceOverride =
          LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oDealerCalculatedPriceOverride);

        // Editable dealer price cells commit through ProcessEditAction under the
        // DealerCalculatedPrice column with the Dealer price type.
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.DealerCalculatedPrice, LineItemDisplayPriceTypes.Dealer)) {
          AddEditBlock(
              bDealerCalculatedPriceOverride ? oDealerCalculatedPriceOverride.OveriddenPriceToDisplay : oDealerCalculatedPriceOverride.IntendedPriceToDisplay,
              row,
              GetGridDisplayIndexForColumn(LineItemDisplayColumns.DealerCalculatedPrice),
              GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.DealerCalculatedPrice),
              LineItemDisplayColumns.DealerCalculatedPrice, LineItemDisplayPriceTypes.Dealer,
              clearExistingControls, LineItemDisplayGridTypes.Price);
        }
        else {
          AddTextBlock(
              bDealerCalculatedPriceOverride ? oDealerCalculatedPriceOverride.OveriddenPriceToDisplay : oDealerCalculatedPriceOverride.IntendedPriceToDisplay,
              row,
              GetGridDisplayIndexForColumn(LineItemDisplayColumns.DealerCalculatedPrice),
              GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.DealerCalculatedPrice),
              LineItemDisplayColumns.DealerCalculatedPrice, LineItemDisplayPriceTypes.Dealer,
              clearExistingControls, LineItemDisplayGridTypes.Price, false);
        }

        // DEALER LIST
        oDealerCalculatedPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemDealerList;
        oDealerCalculatedPriceOverride.IntendedPriceToDisplay = LineItemInformation.DealerList;

        bDealerCalculatedPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oDealerCalculatedPriceOverride);

        if (LineItemInformation.ListPriceIsVisible()) {
          if (LineItemInformation.AllowEdit(LineItemDisplayColumns.DealerListPrice, LineItemDisplayPriceTypes.Dealer)) {
            AddEditBlock(bDealerCalculatedPriceOverride ? oDealerCalculatedPriceOverride.OveriddenPriceToDisplay : oDealerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.DealerListPrice),
                    GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.DealerListPrice),
                    LineItemDisplayColumns.DealerListPrice, LineItemDisplayPriceTypes.Dealer,
                    clearExistingControls, LineItemDisplayGridTypes.Price);
          }
          else {
            AddTextBlock(bDealerCalculatedPriceOverride ? oDealerCalculatedPriceOverride.OveriddenPriceToDisplay : oDealerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.DealerListPrice),
                    GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.DealerListPrice),
                    LineItemDisplayColumns.DealerListPrice, LineItemDisplayPriceTypes.Dealer,
                    clearExistingControls, LineItemDisplayGridTypes.Price, false);
          }
        }

        // DEALER LIST EXT
        oDealerCalculatedPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemDealerListExt;
        oDealerCalculatedPriceOverride.IntendedPriceToDisplay = LineItemInformation.DealerExtended;

        bDealerCalculatedPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oDealerCalculatedPriceOverride);

        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.DealerListExtended, LineItemDisplayPriceTypes.Dealer)) {
          AddEditBlock(bDealerCalculatedPriceOverride ? oDealerCalculatedPriceOverride.OveriddenPriceToDisplay : oDealerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.DealerListExtended),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.DealerListExtended),
                  LineItemDisplayColumns.DealerListExtended, LineItemDisplayPriceTypes.Dealer,
                  clearExistingControls, LineItemDisplayGridTypes.Price);
        }
        else {
          AddTextBlock(bDealerCalculatedPriceOverride ? oDealerCalculatedPriceOverride.OveriddenPriceToDisplay : oDealerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.DealerListExtended),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.DealerListExtended),
                  LineItemDisplayColumns.DealerListExtended, LineItemDisplayPriceTypes.Dealer,
                  clearExistingControls, LineItemDisplayGridTypes.Price, false);
        }
      }
    }

    /// <summary>
    /// Manufacturer prices follow the dealer pattern, except that the price override hook runs
    /// before the name label or button is placed.
    /// </summary>
    private void AddManufacturerPrice(int row, bool clearExistingControls) {
      if (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Manufacturer) &&
          !LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing) {
        PricingDisplayControlParameters oManufacturerCalculatedPriceOverride = new PricingDisplayControlParameters(
          LineItemInformation.SharedResources.Settings.AppObject,
          LineItemInformation.SharedResources.Settings.Quote);
        oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay = LineItemInformation.ManufacturerPrice;
        oManufacturerCalculatedPriceOverride.LineItem = null;
        oManufacturerCalculatedPriceOverride.LineItemMaster = null;
        oManufacturerCalculatedPriceOverride.PricingDisplayLocation = PricingDisplayLocations.LineItem;
        oManufacturerCalculatedPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemManufacturerPrice;

        bool bManufacturerCalculatedPriceOverride =
          LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oManufacturerCalculatedPriceOverride);

        if (!LineItemInformation.SharedResources.Settings.AppObject.AppConfig.HidePricingColumn) {
          if (LineItemInformation.EditPriceScreenAllowed(LineItemPriceType.Manufacturer) == true) {
            AddButton(LineItemInformation.GetPriceButtonLabel(LineItemPriceType.Manufacturer),
                LineItemInformation.GetPriceButtonToolTip(LineItemPriceType.Manufacturer),
                row,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName), LineItemInformation.GetButtonInformation(LineItemDisplayColumns.PriceName, ButtonTypes.ManufacturerCustomPriceForm),
                clearExistingControls, LineItemDisplayGridTypes.Price);
          }
          else {
            AddTextBlock(LineItemInformation.GetPriceButtonLabel(LineItemPriceType.Manufacturer),
                row,
                GetGridDisplayIndexForColumn(LineItemDisplayColumns.PriceName),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PriceName),
                LineItemDisplayColumns.PriceName, LineItemDisplayPriceTypes.Manufacturer,
                clearExistingControls, LineItemDisplayGridTypes.Price, false);
          }
        }

        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.ManufacturerCalculatedPrice, LineItemDisplayPriceTypes.Manufacturer)) {
          AddEditBlock(bManufacturerCalculatedPriceOverride ? oManufacturerCalculatedPriceOverride.OveriddenPriceToDisplay : oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay, row,
                  GetGridDisplayIndexForColumn(LineItemDisplayColumns.ManufacturerCalculatedPrice),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.ManufacturerCalculatedPrice),
                  LineItemDisplayColumns.ManufacturerCalculatedPrice, LineItemDisplayPriceTypes.Manufacturer,
                  clearExistingControls, LineItemDisplayGridTypes.Price);
        }
        else {
          AddTextBlock(bManufacturerCalculatedPriceOverride ? oManufacturerCalculatedPriceOverride.OveriddenPriceToDisplay : oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay, row,
                  GetGridDisplayIndexForColumn(LineItemDisplayColumns.ManufacturerCalculatedPrice),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.ManufacturerCalculatedPrice),
                  LineItemDisplayColumns.ManufacturerCalculatedPrice, LineItemDisplayPriceTypes.Manufacturer,
                  clearExistingControls, LineItemDisplayGridTypes.Price, false);
        }

        // MFG LIST
        oManufacturerCalculatedPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemManufacturerList;
        oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay = LineItemInformation.ManufacturerList;

        bManufacturerCalculatedPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oManufacturerCalculatedPriceOverride);

        if (LineItemInformation.ListPriceIsVisible()) {
          if (LineItemInformation.AllowEdit(LineItemDisplayColumns.ManufacturerListPrice, LineItemDisplayPriceTypes.Manufacturer)) {
            AddEditBlock(bManufacturerCalculatedPriceOverride ? oManufacturerCalculatedPriceOverride.OveriddenPriceToDisplay : oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.ManufacturerListPrice),
                    GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.ManufacturerListPrice),
                    LineItemDisplayColumns.ManufacturerListPrice, LineItemDisplayPriceTypes.Manufacturer,
                    clearExistingControls, LineItemDisplayGridTypes.Price);
          }
          else {
            AddTextBlock(bManufacturerCalculatedPriceOverride ? oManufacturerCalculatedPriceOverride.OveriddenPriceToDisplay : oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.ManufacturerListPrice),
                    GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.ManufacturerListPrice),
                    LineItemDisplayColumns.ManufacturerListPrice, LineItemDisplayPriceTypes.Manufacturer,
                    clearExistingControls, LineItemDisplayGridTypes.Price, false);
          }
        }

        // MFG LIST EXT
        oManufacturerCalculatedPriceOverride.PricingDisplayType = PricingDisplayTypes.LineItemManufacturerListExt;
        oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay = LineItemInformation.ManufacturerExtended;

        bManufacturerCalculatedPriceOverride = LineItemInformation.SharedResources.Settings.ProgrammingPoints.OverridePricingDisplay(oManufacturerCalculatedPriceOverride);

        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.ManufacturerListExtended, LineItemDisplayPriceTypes.Manufacturer)) {
          AddEditBlock(bManufacturerCalculatedPriceOverride ? oManufacturerCalculatedPriceOverride.OveriddenPriceToDisplay : oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.ManufacturerListExtended),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.ManufacturerListExtended),
                  LineItemDisplayColumns.ManufacturerListExtended, LineItemDisplayPriceTypes.Manufacturer,
                  clearExistingControls, LineItemDisplayGridTypes.Price);
        }
        else {
          AddTextBlock(bManufacturerCalculatedPriceOverride ? oManufacturerCalculatedPriceOverride.OveriddenPriceToDisplay : oManufacturerCalculatedPriceOverride.IntendedPriceToDisplay, row, GetGridDisplayIndexForColumn(LineItemDisplayColumns.ManufacturerListExtended),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.ManufacturerListExtended),
                  LineItemDisplayColumns.ManufacturerListExtended, LineItemDisplayPriceTypes.Manufacturer,
                  clearExistingControls, LineItemDisplayGridTypes.Price, false);
        }
      }
    }

    /// <summary>
    /// The lite view is a single row: every visible field sits in row 0, the customer prices go
    /// into the main grid, and a single icon image and the message each get their own column.
    /// </summary>
    private void RenderDataLite(bool clearExistingControls) {
      int iRow = 0;

      // Only one row is needed, and it is added on a rebuild or when the grid is still empty.
      if (clearExistingControls || (LineItemGrid.RowDefinitions.Count <= 0)) {
        RowDefinition row = new RowDefinition();
        StyleHelper.ApplyRowDefStyle(LineItemInformation.SharedResources.Styles, row, StyleHelper.RowNumbers.One,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        LineItemGrid.RowDefinitions.Add(row);
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Expander)) {
        AddExpanderButtonForChildren(string.Empty, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Expander),
                LineItemInformation.GetButtonInformation(LineItemDisplayColumns.Expander, ButtonTypes.Expander),
                clearExistingControls, LineItemDisplayGridTypes.Main);
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.LineNumber)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.LineNumber)) {
          AddEditBlock(LineItemInformation.LineNumber, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LineNumber),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LineNumber),
                  LineItemDisplayColumns.LineNumber, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.LineNumber, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LineNumber),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LineNumber), 1,
                  LineItemDisplayColumns.LineNumber, LineItemDisplayPriceTypes.None,
                  clearExistingControls, LineItemDisplayGridTypes.Main, LineItemInformation.LineNumberAlignment, false,
                  0, AdditionalDisplayRows.None);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Quantity)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Quantity)) {
          AddEditBlock(LineItemInformation.Quantity.ToString(), iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Quantity),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Quantity),
                  LineItemDisplayColumns.Quantity, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.Quantity.ToString(), iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Quantity),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Quantity),
                  LineItemDisplayColumns.Quantity, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.LeadTime)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.LeadTime)) {
          AddEditBlock(LineItemInformation.LeadTime, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LeadTime),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LeadTime),
                  LineItemDisplayColumns.LeadTime, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.LeadTime, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LeadTime),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.LeadTime),
                  LineItemDisplayColumns.LeadTime, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.PKVersion)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.PKVersion)) {
          AddEditBlock(LineItemInformation.PKVersion, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.PKVersion),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PKVersion),
                  LineItemDisplayColumns.PKVersion, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.PKVersion, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.PKVersion),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.PKVersion),
                  LineItemDisplayColumns.PKVersion, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Picture)) {
        CreateImageRecord(iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Picture),
                GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Picture), clearExistingControls);
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Description)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Description)) {
          AddEditBlock(LineItemInformation.Description, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Description),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Description),
                  LineItemDisplayColumns.Description, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          if (LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowLineItemLongDescriptionAsToolTip) {
            AddTextBlock(LineItemInformation.Description, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Description),
                   GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Description), 1,
                   LineItemDisplayColumns.Description, LineItemDisplayPriceTypes.None,
                   clearExistingControls, LineItemDisplayGridTypes.Main, WPFTextAlignment.FromStyle, false, LineItemInformation.LongDescription);
          }
          else {
            // Unlike the full view, the lite description removes line breaks so the text fits its
            // single row.
            AddTextBlock(LineItemInformation.Description, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Description),
                   GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Description),
                   LineItemDisplayColumns.Description, clearExistingControls, LineItemDisplayGridTypes.Main, true);
          }
        }
      }

      if (GetGridVisibleForColumn(LineItemDisplayColumns.Comment)) {
        if (LineItemInformation.AllowEdit(LineItemDisplayColumns.Comment)) {
          AddEditBlock(LineItemInformation.Comment, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Comment),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Comment),
                  LineItemDisplayColumns.Comment, clearExistingControls, LineItemDisplayGridTypes.Main);
        }
        else {
          AddTextBlock(LineItemInformation.Comment, iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.Comment),
                  GetGridDisplayRowSpanForColumn(LineItemDisplayColumns.Comment),
                  LineItemDisplayColumns.Comment, clearExistingControls, LineItemDisplayGridTypes.Main, false);
        }
      }
      // Called with the Main grid type, so the customer cells use the main grid's display indices
      // and the list-price row and discount message, which need the price grid, never appear here.
      AddCustomerPrice(iRow, clearExistingControls, LineItemDisplayGridTypes.Main);


      // The icon image is only added when the line has icons.
      if (GetGridVisibleForColumn(LineItemDisplayColumns.IconDisplayImage) && (LineItemInformation.IconList.Count > 0)) {
        AddIconDisplayImage(iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.IconDisplayImage), 1, clearExistingControls);
      }
      if (GetGridVisibleForColumn(LineItemDisplayColumns.LineItemMessage) && (LineItemInformation.LineItemControlMessage.Length > 0)) {
        AddPKMessage(iRow, GetGridDisplayIndexForColumn(LineItemDisplayColumns.LineItemMessage), 1, clearExistingControls);
      }

    }

    /// <summary>
    /// Counts one per visible header column plus one per splitter, matching how SetupColumns adds
    /// columns; with five visible columns of which two have splitters the result is 7.
    /// </summary>
    private int GetVisibleColumnCount() {
      int iCount = 0;

      foreach (WPFLineItemDisplayColumn oColumn in LineItemInformation.SharedResources.HeaderControl.ColumnList.Visible.Values) {
        iCount++;
        if (oColumn.SplitterColumn != null) {
          iCount++;
        }
      }

      return iCount;
    }

    /// <summary>
    /// Finds or builds the Border, ScrollViewer and WrapPanel stack for an icon cell. Outside a
    /// popup each call looks up the cell's own Border and clears its panel; in a popup a Border
    /// already passed in is kept and its panel is not cleared, so several icon lists end up in one
    /// panel. Returns whether an existing Border was reused.
    /// </summary>
    private bool GetBorder(ref Border border, ref WrapPanel panel, ref ScrollViewer viewer,
                           LineItemDisplayColumns columnType, bool forPopup, bool createBorder) {
      bool found = false;

      // For a popup with no Border yet, createBorder is true and FindOrCreateBorder skips the
      // search, so the popup always gets a new Border.
      if ((border == null) || !forPopup)
        border = FindOrCreateBorder(columnType, LineItemDisplayPriceTypes.None,
            ButtonTypes.None, createBorder, out found, LineItemDisplayGridTypes.Main);
      else
        found = true;

      if (found) {
        viewer = (ScrollViewer)border.Child;
      }
      else {
        viewer = new ScrollViewer();
        StyleHelper.ApplyScrollViewerStyle(LineItemInformation.SharedResources.Styles, viewer, columnType,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        border.Child = viewer;
      }
      // A reused Border is expected to hold a ScrollViewer whose content is a WrapPanel, as built
      // in the else branches here.
      if (found) {
        panel = (WrapPanel)viewer.Content;
        if (!forPopup)
          panel.Children.Clear();
      }
      else if ((panel == null) || !forPopup) {
        panel = new WrapPanel();
        StyleHelper.ApplyWrapPanelStyle(LineItemInformation.SharedResources.Styles, panel, columnType,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        viewer.Content = panel;
      }
      return found;
    }

    /// <summary>
    /// Adds each listed icon group to its cell: brand icons when ShowBrandsIcon is on, the other
    /// icons when extra or remake icons are shown. In a popup all groups share one Border and
    /// panel, which is returned; in a row each group has its own Border, and brand icons can get
    /// publish-version labels in a second Border one row below.
    /// </summary>
    private Border AddIcons(List<LineItemDisplayIconInfo> lineItemIconInfoList, bool forPopup) {
      Border oBorder = null;
      WrapPanel oPanel = null;

      foreach (LineItemDisplayIconInfo lineItemIconInfo in lineItemIconInfoList) {
        bool found = false;
        ScrollViewer scrollViewer = null;
        int phRow = -1;
        int phColumn = -1;

        Collection<Image> columnImageCollection = new Collection<Image>();
        Collection<Control> brandPricePhCollection = new Collection<Control>();

        switch (lineItemIconInfo.LineItemColumn) {
          case LineItemDisplayColumns.BrandPicture:
            if (LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowBrandsIcon) {
              columnImageCollection = LineItemInformation.BrandIconList;
            }
            break;
          case LineItemDisplayColumns.IconDisplay:
            if (LineItemInformation.SharedResources.Settings.ShowExtraIcons || LineItemInformation.SharedResources.Settings.ShowRemakeIcon) {
              columnImageCollection = LineItemInformation.IconList;
            }
            break;
        }
        // The last argument forces a new Border only for the popup; a row render reuses the
        // existing cell.
        found = GetBorder(ref oBorder, ref oPanel, ref scrollViewer, lineItemIconInfo.LineItemColumn, forPopup, forPopup);

        // NaN is WPF's Auto size, so the panel sizes to its icons.
        oPanel.Height = double.NaN;
        oPanel.Width = double.NaN;
        foreach (Image img in columnImageCollection) {
          oPanel.Children.Add(img);
          // The click handler is attached each time an image is added to a panel.
          img.MouseLeftButtonDown += new MouseButtonEventHandler(Icon_MouseLeftButtonDown);
          if ((LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowPublishVersion) && (forPopup == false) &&
              (lineItemIconInfo.LineItemColumn == LineItemDisplayColumns.BrandPicture)) {
            // Publish-version labels need the shared view option; each brand image's
            // IconInformation Tag gives the brand and version, and a label is made only for a
            // publish version above 0.
            if (WPFLineItemContainer.LineItemViewOption != null) {
              phRow = lineItemIconInfo.Row + 1;
              phColumn = lineItemIconInfo.Column;
              int brandID;
              int pkVersion;
              int publishVersion = -1;
              this.GetBrandAndPKVersionFromImage(img, out brandID, out pkVersion);
              publishVersion =
                  LineItemInformation.SharedResources.Settings.AppObject.DataAccess.GetPublishVersion(brandID, pkVersion);
              if (publishVersion > 0) {
                Label phPublishVersionBrands = new Label();
                StyleHelper.ApplyLabelStyle(LineItemInformation.SharedResources.Styles, phPublishVersionBrands,
                    LineItemDisplayColumns.Description, WPFLineItemContainer.LineItemViewOption.LineItemControlView,
                    StyleHelper.StyleLocations.Row);
                phPublishVersionBrands.Content = LineItemControlResources.Strings.Version + publishVersion.ToString();
                brandPricePhCollection.Add(phPublishVersionBrands);
              }
            }
          }
        }
        // Only a new Border is positioned and added, and only for a row render with a real row.
        if (!found && !forPopup && (lineItemIconInfo.Row > -1)) {
          Grid.SetRow(oBorder, lineItemIconInfo.Row);
          Grid.SetColumn(oBorder, lineItemIconInfo.Column);
          Grid.SetColumnSpan(oBorder, GetColumnSpanForIcons());
          Grid.SetRowSpan(oBorder, GetGridDisplayRowSpanForColumn(lineItemIconInfo.LineItemColumn));
          LineItemGrid.Children.Add(oBorder);
        }

        // The labels get a second, always new Border that ignores hit testing so clicks pass
        // through to the cells below. It is placed only when a label position was set, which needs
        // at least one brand image processed with publish versions on and the view option
        // available.
        if (!forPopup && (lineItemIconInfo.LineItemColumn == LineItemDisplayColumns.BrandPicture) &&
            (LineItemInformation.BrandIconList.Count > 0)) {
          found = GetBorder(ref oBorder, ref oPanel, ref scrollViewer, lineItemIconInfo.LineItemColumn, forPopup, true);
          if (!found) {
            oBorder.IsHitTestVisible = false;
          }
          oPanel.Height = double.NaN;
          oPanel.Width = double.NaN;
          foreach (Control phPrice in brandPricePhCollection) {
            oPanel.Children.Add(phPrice);
          }
          if (!found && !forPopup && (phRow > 0) && (phColumn > 0)) {
            Grid.SetRow(oBorder, phRow);
            Grid.SetColumn(oBorder, phColumn);
            Grid.SetColumnSpan(oBorder, GetColumnSpanForIcons());
            Grid.SetRowSpan(oBorder, GetGridDisplayRowSpanForColumn(lineItemIconInfo.LineItemColumn));
            LineItemGrid.Children.Add(oBorder);
          }
        }
      }// end foreach
      return oBorder;
    }

    /// <summary>
    /// Returns -1 for both values when the image's Tag is not an IconInformation.
    /// </summary>
    private void GetBrandAndPKVersionFromImage(Image lineItemImage, out int brandID, out int pkVersion) {
      brandID = -1;
      pkVersion = -1;
      IconInformation iconInfo = lineItemImage.Tag as IconInformation;
      if (iconInfo != null) {
        brandID = iconInfo.IconBrandID;
        pkVersion = iconInfo.IconPKVersion;
      }
    }// end method

    /// <summary>
    /// Places all icons in one IconDisplay cell, or builds the cell for a popup when forPopUp is
    /// true and row is -1. When ShowBrandsIcon is on, the brand icons come first and the other
    /// icons follow if extra or remake icons are shown; otherwise only the other icons appear.
    /// </summary>
    private Border AddIcons(int row, int column, int columnSpan, int rowSpan, bool createOnly, bool forPopUp) {
      Border border = null;

      // A popup call passes -1 for row and column, so forPopUp alone lets it through.
      if ((row > -1 && column > -1) || forPopUp) {
        bool found = false;
        border = FindOrCreateBorder(LineItemDisplayColumns.IconDisplay, LineItemDisplayPriceTypes.None, ButtonTypes.None,
            createOnly, out found, LineItemDisplayGridTypes.Main);

        ScrollViewer scrollViewer;
        if (found) {
          scrollViewer = (ScrollViewer)border.Child;
        }
        else {
          scrollViewer = new ScrollViewer();
          // The brand-icon scroll viewer style is used when brand icons are on and the line has
          // some.
          if (LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowBrandsIcon &&
            LineItemInformation.BrandIconList.Count > 0) {
            StyleHelper.ApplyScrollViewerStyle(LineItemInformation.SharedResources.Styles, scrollViewer, IconTypes.BrandsIcon,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          }
          else {
            StyleHelper.ApplyScrollViewerStyle(LineItemInformation.SharedResources.Styles, scrollViewer, LineItemDisplayColumns.IconDisplay,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          }
          border.Child = scrollViewer;
        }

        WrapPanel wPanel;
        if (found) {
          wPanel = (WrapPanel)scrollViewer.Content;
          wPanel.Children.Clear();
        }
        else {
          wPanel = new WrapPanel();
          StyleHelper.ApplyWrapPanelStyle(LineItemInformation.SharedResources.Styles, wPanel, LineItemDisplayColumns.IconDisplay,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          scrollViewer.Content = wPanel;
        }

        wPanel.Height = double.NaN;
        wPanel.Width = double.NaN;

        // Determine where the icons are to be picked from BrandIconList or IconList
        Collection<Image> imageCollection = null;
        if (LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowBrandsIcon) {
          imageCollection = LineItemInformation.BrandIconList;
          if (LineItemInformation.SharedResources.Settings.ShowExtraIcons || LineItemInformation.SharedResources.Settings.ShowRemakeIcon) {
            foreach (Image img in LineItemInformation.IconList) {
              imageCollection.Add(img);
            }
          }
        }
        else {
          if (LineItemInformation.SharedResources.Settings.ShowExtraIcons || LineItemInformation.SharedResources.Settings.ShowRemakeIcon) {
            imageCollection = LineItemInformation.IconList;
          }
        }
        if (imageCollection != null) {
          foreach (Image img in imageCollection) {
            wPanel.Children.Add(img);
            img.MouseLeftButtonDown += new MouseButtonEventHandler(Icon_MouseLeftButtonDown);
          }
        }

        // For a popup the row is -1, so the Border stays out of the grid and is returned as the
        // popup's child.
        if (!found && row > -1) {
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          Grid.SetColumnSpan(border, columnSpan);
          Grid.SetRowSpan(border, rowSpan);
          LineItemGrid.Children.Add(border);
        }
      }
      return border;
    }

    /// <summary>
    /// Shows LineItemControlMessage as text and tooltip; a row of -1 skips everything.
    /// </summary>
    private void AddPKMessage(int row, int column, int columnSpan, bool createOnly) {
      if (row > -1) {
        bool found = false;
        Border border = FindOrCreateBorder(LineItemDisplayColumns.LineItemMessage, LineItemDisplayPriceTypes.None,
            ButtonTypes.None, createOnly, out found, LineItemDisplayGridTypes.Main);

        WPFTextBlock oTextBlock = new WPFTextBlock();
        if (found) {
          oTextBlock = (WPFTextBlock)border.Child;
        }
        else {
          oTextBlock = new WPFTextBlock();
          StyleHelper.ApplyTextBlockStyle(LineItemInformation.SharedResources.Styles, oTextBlock, LineItemDisplayColumns.LineItemMessage,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          // A brush with opacity 0 is invisible but not null, so the cell still receives mouse
          // events over its empty areas.
          oTextBlock.Background = CreateBackgroundBrush(0);
          border.Child = oTextBlock;
        }

        oTextBlock.Text = LineItemInformation.LineItemControlMessage;
        oTextBlock.ToolTip = 
            LineItemInformation.LineItemControlMessage;

        if (!found) {
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          Grid.SetColumnSpan(border, columnSpan);
          LineItemGrid.Children.Add(border);
        }
      }
    }

    /// <summary>
    /// Row span of the tall cells. In the full view the picture, description, comment and promotion
    /// text span 3 rows when a third price row exists and 2 otherwise, and 1 in the lite view; the
    /// icon cell spans 2 or 1 under the same test. AddTextBlock and AddEditBlock accept only spans
    /// of 1 to 4 and throw for any other.
    /// </summary>
    private int GetGridDisplayRowSpanForColumn(LineItemDisplayColumns type) {
      switch (type) {
        case LineItemDisplayColumns.Picture:
        case LineItemDisplayColumns.Description:
        case LineItemDisplayColumns.Comment:
        case LineItemDisplayColumns.CustomerPromoText:
          if (LineItemInformation.SharedResources.Settings.LineItemControlView == LineItemControlViews.Full) {
            if (LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing ||
                (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Customer) &&
                 LineItemInformation.PriceRowIsVisible(LineItemPriceType.Dealer) &&
                 LineItemInformation.PriceRowIsVisible(LineItemPriceType.Manufacturer))) {
              return 3;
            }
            return 2;
          }
          return 1;
        case LineItemDisplayColumns.IconDisplay:
          if ((LineItemInformation.SharedResources.Settings.LineItemControlView == LineItemControlViews.Full) &&
              (LineItemInformation.SharedResources.Settings.ShowPromotionalCustomerPricing ||
                (LineItemInformation.PriceRowIsVisible(LineItemPriceType.Customer) &&
                 LineItemInformation.PriceRowIsVisible(LineItemPriceType.Dealer) &&
                 LineItemInformation.PriceRowIsVisible(LineItemPriceType.Manufacturer)))) {
            return 2;
          }
          return 1;
        case LineItemDisplayColumns.CustomLineItem:
          return 11;
      }
      return 1;
    }

    /// <summary>
    /// Span of the icon cell: 4, plus 1 for a visible expander, 2 each for visible lead time and PK
    /// version columns, less 1. With the expander and lead time visible and PK version hidden the
    /// span is 6.
    /// </summary>
    private int GetColumnSpanForIcons() {
      int iSpan = 4;
      if (GetGridVisibleForColumn(LineItemDisplayColumns.Expander)) {
        iSpan++;
      }
      if (GetGridVisibleForColumn(LineItemDisplayColumns.LeadTime)) {
        iSpan += 2;
      }
      if (GetGridVisibleForColumn(LineItemDisplayColumns.PKVersion)) {
        iSpan += 2;
      }
      iSpan--;
      return iSpan;
    }

    /// <summary>
    /// For the price grid the price name and customer price columns use their own price-grid index
    /// and every other column its main display index. For the main grid the custom control sits at
    /// column 2 when its expander is shown and at 1 otherwise, which reads m_oCustomLineItemControl
    /// and so needs it created first.
    /// </summary>
    private int GetGridDisplayIndexForColumn(LineItemDisplayColumns type, LineItemDisplayGridTypes gridType) {
      if (gridType == LineItemDisplayGridTypes.Price) {

        switch (type) {
          case LineItemDisplayColumns.PriceName:
          case LineItemDisplayColumns.CustomerCalculatedPrice:
          case LineItemDisplayColumns.CustomerListPrice:
          case LineItemDisplayColumns.CustomerListExtended:
            return LineItemInformation.SharedResources.HeaderControl.ColumnList.GetColumn(type).DisplayIndexForPriceGrid;
        }
        return LineItemInformation.SharedResources.HeaderControl.ColumnList.GetColumn(type).DisplayIndex;
      }

      if (type == LineItemDisplayColumns.CustomLineItem) {
        if (m_oCustomLineItemControl.ShowExpanderButton) {
          return 2;
        }
        return 1;
      }

      if (type == LineItemDisplayColumns.CustomLineItemExpander){
          return 1; 
      }
           
      return LineItemInformation.SharedResources.HeaderControl.ColumnList.GetColumn(type).DisplayIndex;
    }

    #region "Create Backgrounds"
    /// <summary>
    /// A brush of the line's own colour at the given opacity; cells use 0 so they are transparent
    /// but still hit-testable.
    /// </summary>
    private Brush CreateBackgroundBrush(double Opacity) {
      return CreateBackgroundBrush(GetColorFromLegacyColor(LineItemInformation.LineStyle.BackColor), Opacity);
    }

    private SolidColorBrush CreateBackgroundBrush(System.Windows.Media.Color color, double Opacity) {
      SolidColorBrush foreGround = new SolidColorBrush(color);
      foreGround.Opacity = Opacity;
      return foreGround;
    }
    #endregion


    /// <summary>
    /// Same special cases as the two-argument version; every other column is resolved through the
    /// price-grid branch.
    /// </summary>
    private int GetGridDisplayIndexForColumn(LineItemDisplayColumns type) {
      if (type == LineItemDisplayColumns.CustomLineItem) {
        if (m_oCustomLineItemControl.ShowExpanderButton) {
          return 2;
        }
        else {
          return 1;
        }
      }
      else if (type == LineItemDisplayColumns.CustomLineItemExpander) {
        return 1;
      }
      else {
        return GetGridDisplayIndexForColumn(type, LineItemDisplayGridTypes.Price);
      }
    }

    /// <summary>
    /// Number of columns from the start column to the end of the grid.
    /// </summary>
    private int GetMaximumColumnSpanFrom(int startingColumn) {
      return LineItemGrid.ColumnDefinitions.Count - startingColumn;
    }

    /// <summary>
    /// Reads the header's visibility for the column, so a cell is drawn only when its header column
    /// is shown.
    /// </summary>
    private bool GetGridVisibleForColumn(LineItemDisplayColumns type) {
      return LineItemInformation.SharedResources.HeaderControl.ColumnList.GetColumn(type).Visible;
    }

    /// <summary>
    /// Shows the toggle for the custom control, checked when the line's custom control is visible.
    /// Handlers are attached and the Border placed only when the toggle is new, so repeated renders
    /// do not stack handlers. Needs LineItemInformation.LineItem, which RenderDataFull checks
    /// before calling.
    /// </summary>
    private void AddExpanderButtonForCustomControl(string name, int row, int column, CellInformationButtons type,
        bool createOnly, LineItemDisplayGridTypes gridType) {
      if (row > -1 && column > -1) {
        bool found = false;
        bool create = false;
        Border border = FindOrCreateBorder(type.ColumnType, LineItemDisplayPriceTypes.None,
            type.ButtonType, createOnly, out found, gridType);

        ToggleButton toggleButton;
        if (found && border.Child is ToggleButton) {
          toggleButton = (ToggleButton)border.Child;
        }
        else {
          toggleButton = new ToggleButton();
          StyleHelper.ApplyToggleButtonStyle(LineItemInformation.SharedResources.Styles, toggleButton, type.ColumnType,
                LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          border.Child = toggleButton;
          create = true;
        }

        toggleButton.Content = name;
        toggleButton.IsChecked = LineItemInformation.LineItem.CustomLineItemControlVisibility;

        if (create) {
          toggleButton.Tag = type;
          toggleButton.Click += new RoutedEventHandler(CustomLineControlToggleButton_Click);
          // Drag and drop is switched off while the mouse is over the toggle, so a click on it
          // does not start dragging the line.
          toggleButton.MouseEnter += new MouseEventHandler(CustomLineControlToggleButton_MouseEnter);
          toggleButton.MouseLeave += new MouseEventHandler(CustomLineControlToggleButton_MouseLeave);

          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          switch (gridType) {
            case LineItemDisplayGridTypes.Main:
              LineItemGrid.Children.Add(border);
              break;
            case LineItemDisplayGridTypes.Price:
              m_oPriceRowGrid.Children.Add(border);
              break;
          }
        }
      }
    }

    private void AddExpanderButtonForChildren(string name, int row, int column, CellInformationButtons type,
        bool createOnly, LineItemDisplayGridTypes gridType) {
      if (row > -1 && column > -1) {
        bool found = false;
        bool create = false;
        Border border = FindOrCreateBorder(type.ColumnType, LineItemDisplayPriceTypes.None,
            type.ButtonType, createOnly, out found, gridType);


        // The toggle is drawn only on a master row (no LineItem) whose master has more than one
        // line item; its checked state and tooltip follow whether any child line is visible.
        if ((LineItemInformation.LineItemMaster.LineItemCount() > 1) && (LineItemInformation.LineItem == null)) {
          ToggleButton toggleButton;
          if (found && border.Child is ToggleButton) {
            toggleButton = (ToggleButton)border.Child;
          }
          else {
            toggleButton = new ToggleButton();

            StyleHelper.ApplyToggleButtonStyle(LineItemInformation.SharedResources.Styles, toggleButton, type.ColumnType,
                  LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);

            border.Child = toggleButton;
            create = true;
          }

          toggleButton.Content = name;
          toggleButton.IsChecked = (LineItemInformation.LineItemMaster.ChildLineVisibleCount > 0) ? true : false;
          if (LineItemInformation.LineItemMaster.ChildLineVisibleCount > 0)
            toggleButton.ToolTip = LineItemControlResources.Strings.HideChildLines;
          else
            toggleButton.ToolTip = LineItemControlResources.Strings.ShowChildLines;

          if (create) {
            toggleButton.Tag = type;
            toggleButton.Click += new RoutedEventHandler(ChildLinesToggleButton_Click);

            Grid.SetRow(border, row);
            Grid.SetColumn(border, column);
            switch (gridType) {
              case LineItemDisplayGridTypes.Main:
                LineItemGrid.Children.Add(border);
                break;
              case LineItemDisplayGridTypes.Price:
                m_oPriceRowGrid.Children.Add(border);
                break;
            }
            // Runs once when the toggle is created, so the data applies the child-line visibility
            // as the control first draws it.
            LineItemInformation.ChangeChildLineVisibilty();
          }
        }
        else if (!found) {
          // Other rows get an empty Border in the expander column when it is new.
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          switch (gridType) {
            case LineItemDisplayGridTypes.Main:
              LineItemGrid.Children.Add(border);
              break;
            case LineItemDisplayGridTypes.Price:
              m_oPriceRowGrid.Children.Add(border);
              break;
          }
        }
      }
    }

    /// <summary>
    /// Places a button whose Tag carries the CellInformationButtons for newButton_Click; the label
    /// and tooltip are refreshed on every render, but the handler and placement only on creation.
    /// </summary>
    private void AddButton(string name, string toolTip, int row, int column, CellInformationButtons type, bool createOnly,
        LineItemDisplayGridTypes gridType) {
      if (row > -1 && column > -1) {
        bool found = false;
        bool create = false;
        Border border = FindOrCreateBorder(type.ColumnType, LineItemDisplayPriceTypes.None,
            type.ButtonType, createOnly, out found, gridType);

        Button button;
        if (found && border.Child is Button) {
          button = (Button)border.Child;
        }
        else {
          button = new Button();
          StyleHelper.ApplyButtonStyle(LineItemInformation.SharedResources.Styles, button, type.ColumnType,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          border.Child = button;
          create = true;
        }

        button.Content = name;
        button.ToolTip = toolTip;

        if (create) {
          button.Tag = type;
          button.Click += new RoutedEventHandler(newButton_Click);

          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          switch (gridType) {
            case LineItemDisplayGridTypes.Main:
              LineItemGrid.Children.Add(border);
              break;
            case LineItemDisplayGridTypes.Price:
              m_oPriceRowGrid.Children.Add(border);
              break;
          }
        }
      }
    }

    /// <summary>
    /// With exactly one icon that image itself is shown; otherwise a new image shows
    /// IconDisplayImage with an empty ToolTip, which is needed for ToolTipOpening to fire and open
    /// the icon popup.
    /// </summary>
    private void AddIconDisplayImage(int row, int column, int rowSpan, bool createNewBorder) {
      if (row > -1 && column > -1) {
        bool found = false;

        Border border = FindOrCreateBorder(LineItemDisplayColumns.IconDisplayImage, LineItemDisplayPriceTypes.None,
            ButtonTypes.None, createNewBorder, out found, LineItemDisplayGridTypes.Main);

        Image img;
        bool create = false;
        if (LineItemInformation.IconList.Count == 1)
          img = LineItemInformation.IconList[0];
        else
          img = null;

        if (img == null) {
          img = new Image();
          create = true;
        }

        StyleHelper.ApplyImageStyle(LineItemInformation.SharedResources.Styles, img, LineItemDisplayColumns.IconDisplayImage,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);

        // Assigning the child replaces whatever image the cell held before.
        border.Child = img;
        if (create) {
          img.Source = LineItemInformation.IconDisplayImage;
          img.ToolTip = new ToolTip();
          img.ToolTipOpening += new ToolTipEventHandler(imgIcon_ToolTipOpening);
        }

        if (!found) {
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          Grid.SetRowSpan(border, rowSpan);
          LineItemGrid.Children.Add(border);
        }
      }
    }

    /// <summary>
    /// Builds a new image for the picture cell on each call. The zoom tooltip and cursor are
    /// attached only for a non-blank image when the line has prime containers or line images are
    /// saved.
    /// </summary>
    private void CreateImageRecord(int row, int column, int rowSpan, bool createNewBorder) {
      bool found = false;

      Border border = FindOrCreateBorder(LineItemDisplayColumns.Picture, LineItemDisplayPriceTypes.None,
          ButtonTypes.None, createNewBorder, out found, LineItemDisplayGridTypes.Main);

      BitmapImage bitmapImage = null;
      bitmapImage = LineItemInformation.DisplayImage;

      if (bitmapImage != null) {
        Image img = new Image();
        border.Child = img;
        img.Source = bitmapImage;

        StyleHelper.ApplyImageStyle(LineItemInformation.SharedResources.Styles, img, LineItemDisplayColumns.Picture,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);

        if (!LineItemInformation.HasBlankImage) {
          if (LineItemInformation.HasPrimeContainters || LineItemInformation.SharedResources.Settings.AppObject.AppConfig.SaveLineItemImage) {
            img.ToolTip = new ToolTip();
            // The tooltip stays open for the configured number of milliseconds.
            ToolTipService.SetShowDuration(img, LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowToolTipCaptionInMilliSeconds);
            img.ToolTipOpening += new ToolTipEventHandler(imgDrawing_ToolTipOpening);
            img.MouseEnter += new MouseEventHandler(imgDrawing_MouseEnter);
            img.MouseLeave += new MouseEventHandler(imgDrawing_MouseLeave);
          }
        }
      }

      if (!found) {
        Grid.SetRow(border, row);
        Grid.SetColumn(border, column);
        Grid.SetRowSpan(border, rowSpan);
        LineItemGrid.Children.Add(border);
      }
    }

    private void AddEditBlock(string text, int row, int column, int rowSpan, LineItemDisplayColumns type, bool createNewBorder, LineItemDisplayGridTypes gridType) {
      AddEditBlock(text, row, column, rowSpan, type, LineItemDisplayPriceTypes.None, createNewBorder, gridType);
    }

    /// <summary>
    /// Places an editable WPFTextBox, reusing the one already in the cell when present. The height
    /// is bound to the picture column width in the full view when the box asks for that, otherwise
    /// capped by its row-span height, and any span outside 1 to 4 throws. Handlers are attached
    /// only to a new box, and the Border is placed only when new.
    /// </summary>
    private void AddEditBlock(string text, int row, int column, int rowSpan, LineItemDisplayColumns type, LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType) {
      if (row > -1 && column > -1) {
        bool create = false;
        bool found = false;
        Border border = FindOrCreateBorder(type, priceType, ButtonTypes.None, createNewBorder, out found, gridType);

        WPFTextBox txt;

        // A new Border has no child yet, so this test also covers the case where no Border was
        // found.
        if (border.Child is WPFTextBox) {
          txt = (WPFTextBox)border.Child;
        }
        else {
          txt = new WPFTextBox();
          StyleHelper.ApplyEditBlockStyle(LineItemInformation.SharedResources.Styles, txt, type,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);

          if (LineItemInformation.SharedResources.Styles != null)
            txt.Background = (Brush)LineItemInformation.SharedResources.Styles["SelectedItemColor"];
          border.Child = txt;
          create = true;
        }

        // if set the bind maxheight to the image width in appconfig.XML file, and we are in full view
        // clear the normal maxheight and bind up to the image width column
        if (txt.BindMaxHeightToImageHeight && (LineItemInformation.SharedResources.Settings.LineItemControlView ==
                         LineItemControlViews.Full)) {
          // The picture column's Width is a GridLength, so a converter turns it into the double
          // MaxHeight needs.
          Binding b = new Binding();
          b.Source = LineItemInformation.SharedResources.HeaderControl.ColumnList.GetColumn(LineItemDisplayColumns.Picture).Column;
          b.Path = new PropertyPath("Width");
          b.Mode = BindingMode.OneWay;
          b.Converter = new GridLengthToDoubleConvertor();
          b.ConverterParameter = new PropertyPath("Width");
          txt.SetBinding(Control.MaxHeightProperty, b);
        }
        else {
          switch (rowSpan) {
            case 1:
              // A height of 0 or less means none was set, and MaxHeight is left as it was.
              if (txt.OneRowHeight > 0) {
                txt.MaxHeight = txt.OneRowHeight;
              }
              break;
            case 2:
              if (txt.TwoRowHeight > 0) {
                txt.MaxHeight = txt.TwoRowHeight;
              }
              break;
            case 3:
              if (txt.ThreeRowHeight > 0) {
                txt.MaxHeight = txt.ThreeRowHeight;
              }
              break;
            case 4:
              if (txt.FourRowHeight > 0) {
                txt.MaxHeight = txt.FourRowHeight;
              }
              break;
            default:
              throw new Exception("ERROR - unhandled rowspan (" + rowSpan.ToString() + ")!");
          }
        }

        txt.Text = text;
        // The Tag carries the cell's CellInformation; ProcessEditAction, CancelTxtEditing and
        // txt_KeyDown read it to know which field and price type was edited.
        txt.Tag = border.Tag;

        if (create) {
          txt.GotFocus += new RoutedEventHandler(txt_GotFocus);
          txt.LostFocus += new RoutedEventHandler(txt_LostFocus);
          txt.KeyDown += new KeyEventHandler(txt_KeyDown);
          txt.MouseEnter += new MouseEventHandler(txt_MouseEnter);
          txt.MouseLeave += new MouseEventHandler(txt_MouseLeave);
          txt.PreviewDragOver +=new DragEventHandler(txt_PreviewDragOver);
        }

        if (type == LineItemDisplayColumns.Comment) {
          // Comment input is capped at the configured length.
          txt.MaxLength = LineItemInformation.SharedResources.Settings.MaxCommentLength;
        }

        // Empty text leaves the previous tooltip in place.
        if ((text != null) && (text.Length > 0))
          txt.ToolTip = text;

        if (!found) {
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          Grid.SetRowSpan(border, rowSpan);
          switch (gridType) {
            case LineItemDisplayGridTypes.Main:
              LineItemGrid.Children.Add(border);
              break;
            case LineItemDisplayGridTypes.Price:
              m_oPriceRowGrid.Children.Add(border);
              break;
          }
        }
        // increased tool tip display time for fields 
        ToolTipService.SetShowDuration(txt, LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowToolTipCaptionInMilliSeconds);

      }
    }

    /// <summary>
    /// Places a check box, reusing one already in the cell. Checking and unchecking both send a
    /// Rejected edit, and assigning IsChecked to a reused box raises Checked or Unchecked when the
    /// value changes, so a render with a new value also reaches those handlers.
    /// </summary>
    private void AddCheckBox(bool check, int row, int column, int rowSpan, LineItemDisplayColumns type,
        LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType, 
        bool readOnly) {
      if (row > -1 && column > -1) {
        bool found = false;
        bool create = false;
        Border border = FindOrCreateBorder(type, priceType, ButtonTypes.None, createNewBorder, out found, gridType);
        CheckBox thisCheckBox = new CheckBox();
        if (border.Child is CheckBox) {
          thisCheckBox = (CheckBox)border.Child;
        }
        else {
          thisCheckBox = new CheckBox();
          StyleHelper.ApplyCheckboxStyle(LineItemInformation.SharedResources.Styles, thisCheckBox, type,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          border.Child = thisCheckBox;
          create = true;
        }
        thisCheckBox.IsChecked = check;
        thisCheckBox.Tag = border.Tag;

        // A read-only box is shown disabled rather than hidden.
        thisCheckBox.IsEnabled = !readOnly;

        if (create) {
          thisCheckBox.GotFocus += new RoutedEventHandler(cb_GotFocus);
          thisCheckBox.Checked += new RoutedEventHandler(cb_Checked);
          thisCheckBox.Unchecked += new RoutedEventHandler(cb_Unchecked);
        }
        if (!found) {
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          Grid.SetRowSpan(border, rowSpan);
          switch (gridType) {
            case LineItemDisplayGridTypes.Main:
              LineItemGrid.Children.Add(border);
              break;
            case LineItemDisplayGridTypes.Price:
              m_oPriceRowGrid.Children.Add(border);
              break;
          }
        }
      }
    }

    /// <summary>
    /// Grid row 0 means the first Border matching column and price type is used, whatever its row.
    /// </summary>
    private Border FindOrCreateBorder(LineItemDisplayColumns type, LineItemDisplayPriceTypes priceType, ButtonTypes buttonType, bool createOnly, out bool foundExisting, LineItemDisplayGridTypes gridType) {
      return this.FindOrCreateBorder(type, priceType, buttonType, createOnly, out foundExisting, gridType, 0);
    }

    /// <summary>
    /// Finds the Border for a cell in the main or price grid, or makes a new one. Unless createOnly
    /// is set, it scans the grid's Border children for a Tag with the same column type, also
    /// matching price type and, when gridRowNumber is above 0, the row for price cells, and button
    /// type for buttons. A new Border gets a style, a transparent background and a Tag, but the
    /// caller must add it to the grid.
    /// </summary>
    private Border FindOrCreateBorder(LineItemDisplayColumns type, LineItemDisplayPriceTypes priceType, ButtonTypes buttonType, bool createOnly, out bool foundExisting, 
        LineItemDisplayGridTypes gridType, int gridRowNumber) {
      Border border = null;
      bool create = false;
      foundExisting = false;
      Grid thisGrid = null;
      switch (gridType) {
        case LineItemDisplayGridTypes.Main:
          thisGrid = this.LineItemGrid;
          break;
        case LineItemDisplayGridTypes.Price:
          thisGrid = this.m_oPriceRowGrid;
          break;
      }

      if (!createOnly) {
        foreach (UIElement child in thisGrid.Children) {
          if (child is Border) {
            Border temp = (Border)child;
            // Every Border in these grids gets its Tag from this method, so the cast to
            // CellInformation holds for them.
            if ((temp.Tag != null) && (((CellInformation)temp.Tag).ColumnType == type)) {
              if (temp.Tag is CellInformationPrices) {
                if (((CellInformationPrices)temp.Tag).PriceType != priceType)
                  continue;
                // there could be multiple additional rows, look for the right one
                if (gridRowNumber > 0) {
                  if (((CellInformationPrices)temp.Tag).GridRowNumber != gridRowNumber)
                    continue;
                  border = temp;
                  break;
                }
                border = temp;
                break;
              }
              else if (temp.Tag is CellInformationButtons) {
                if (((CellInformationButtons)temp.Tag).ButtonType != buttonType)
                  continue;
                border = temp;
                break;
              }
              border = temp;
              break;
            }
          }
        }
      }

      // No match or createOnly: a new Border, reported to the caller through foundExisting false.
      if (border == null) {
        border = new Border();
        StyleHelper.ApplyBorderStyle(LineItemInformation.SharedResources.Styles, border, type,
            LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
        border.Background = CreateBackgroundBrush(0);
        create = true;
      }
      else
        foundExisting = true;


      // The Tag records the master ID and, for a line row, the line ID; a master row uses
      // Guid.Empty instead. Button cells take their Tag from GetButtonInformation.
      if (create && LineItemInformation.LineItem != null) {
        if (buttonType != ButtonTypes.None)
          border.Tag = LineItemInformation.GetButtonInformation(type, buttonType);
        else if (priceType != LineItemDisplayPriceTypes.None)
          border.Tag = new CellInformationPrices(type, priceType, LineItemInformation.LineItemMaster.LineItemMasterID, LineItemInformation.LineItem.LineItemID, gridRowNumber);
        else
          border.Tag = new CellInformation(type, LineItemInformation.LineItemMaster.LineItemMasterID, LineItemInformation.LineItem.LineItemID);
      }
      else if (create) {
        if (buttonType != ButtonTypes.None)
          border.Tag = LineItemInformation.GetButtonInformation(type, buttonType);
        else if (priceType != LineItemDisplayPriceTypes.None)
          border.Tag = new CellInformationPrices(type, priceType, LineItemInformation.LineItemMaster.LineItemMasterID, System.Guid.Empty, gridRowNumber);
        else
          border.Tag = new CellInformation(type, LineItemInformation.LineItemMaster.LineItemMasterID, System.Guid.Empty);
      }
      return border;
    }

    /// <summary>
    /// Copies alpha, red, green and blue one to one from the GDI+ colour to the WPF colour.
    /// </summary>
    private Color GetColorFromLegacyColor(System.Drawing.Color color) {
      return Color.FromArgb(color.A, color.R, color.G, color.B);
    }

    /// <summary>
    /// Escape puts the stored value back into the box for comment, price, line number and quantity
    /// cells; the price cell's price type chooses dealer or customer, and any other column keeps
    /// its text.
    /// </summary>
    private void CancelTxtEditing(object sender) {
      TextBox txt = (TextBox)sender;
      CellInformation oCellInformation = (CellInformation)((TextBox)sender).Tag;
      switch (oCellInformation.ColumnType) {
        case LineItemDisplayColumns.Comment:
          txt.Text = LineItemInformation.Comment;
          txt.ToolTip = txt.Text;
          break;
        case LineItemDisplayColumns.DealerCalculatedPrice:
          switch (((CellInformationPrices)oCellInformation).PriceType) {
            case LineItemDisplayPriceTypes.Dealer:
              txt.Text = LineItemInformation.DealerPrice;
              txt.ToolTip = txt.Text;
              break;
            case LineItemDisplayPriceTypes.Customer:
              txt.Text = LineItemInformation.CustomerPrice;
              txt.ToolTip = txt.Text;
              break;
          }
          break;
        case LineItemDisplayColumns.LineNumber:
          txt.Text = LineItemInformation.LineNumber;
          txt.ToolTip = txt.Text;
          break;
        case LineItemDisplayColumns.Quantity:
          // cancel should revert to the original value
          txt.Text = LineItemInformation.Quantity.ToString();
          txt.ToolTip = txt.Text;
          break;
      }
    }

    /// <summary>
    /// Creates a text box.
    /// </summary>
    /// <param name="text">Information to display in box.</param>
    /// <param name="row">Grid row to place the text box.</param>
    /// <param name="column">Grid column to place the text box.</param>
    /// <param name="rowSpan">How many rows the text box should span.</param>
    /// <param name="type">Type of the Line Item display column this </param>
    /// <param name="createNewBorder">Should the existing text box found at this row and column be 
    /// destroyed, or should the existing text box have new text placed in it?</param>
    /// <param name="gridType">Which grid this will be placed in</param>
    /// <remarks>The maximum number of rows to span will be determined by the number of rows 
    /// between the current row value and the maximum rows on the display grid.</remarks>
    private void AddTextBlock(string text, int row, int column, int rowSpan, LineItemDisplayColumns type,
        bool createNewBorder, LineItemDisplayGridTypes gridType, bool removeLineFeeds) {
      // The overloads below add defaults one by one: no price type, a column span of 1, alignment
      // from the style, a lead-time tooltip, row 0 and no extra style, all ending in the last
      // AddTextBlock.
      AddTextBlock(text, row, column, rowSpan, type, LineItemDisplayPriceTypes.None, createNewBorder, gridType, removeLineFeeds);
    }

    private void AddTextBlock(string text, int row, int column, int rowSpan, LineItemDisplayColumns type, LineItemDisplayPriceTypes priceType,
        bool createNewBorder, LineItemDisplayGridTypes gridType, bool removeLineFeeds) {
      AddTextBlock(text, row, column, rowSpan, 1, type, priceType, createNewBorder, gridType, removeLineFeeds);
    }

    private Border AddTextBlock(string text, int row, int column, int rowSpan, int columnSpan, LineItemDisplayColumns type,
        LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType, bool removeLineFeeds) {
      return AddTextBlock(text, row, column, rowSpan, columnSpan, type, priceType, createNewBorder, gridType, WPFTextAlignment.FromStyle, removeLineFeeds);
    }

    private Border AddTextBlock(string text, int row, int column, int rowSpan, int columnSpan, LineItemDisplayColumns type,
        LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType,
        WPFTextAlignment alignment, bool removeLineFeeds) {

      int value;
      // A numeric lead time gets a day-count tooltip: "3 days" above 1, "1 day" for 1, and the
      // singular also for 0 or negative values.
      if (type==LineItemDisplayColumns.LeadTime && int.TryParse(text, out value)) {
        string toolTip = (value > 1) ? string.Format("{0} days", value) : string.Format("{0} day", value);

        return AddTextBlock(text, row, column, rowSpan, columnSpan, type, priceType, createNewBorder, gridType,
          alignment, removeLineFeeds, toolTip);
      } else {
        // default toolTip is the same as text
        return AddTextBlock(text, row, column, rowSpan, columnSpan, type, priceType, createNewBorder, gridType,
          alignment, removeLineFeeds, text);
      }
    }

    private Border AddTextBlock(string text, int row, int column, int rowSpan, int columnSpan, LineItemDisplayColumns type,
        LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType,
        WPFTextAlignment alignment, bool removeLineFeeds, string toolTip) {
      return AddTextBlock(text, row, column, rowSpan, columnSpan, type, priceType, createNewBorder, gridType, alignment, 
          removeLineFeeds, toolTip, 0, AdditionalDisplayRows.None);
    }

    private Border AddTextBlock(string text, int row, int column, int rowSpan, int columnSpan, LineItemDisplayColumns type, 
        LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType, WPFTextAlignment alignment, 
        bool removeLineFeeds, int gridRowNumber, AdditionalDisplayRows nonColumnStyleType) {
      // This overload uses the text as tooltip, so it does not add the lead-time day count.
      return AddTextBlock(text, row, column, rowSpan, columnSpan, type, priceType, createNewBorder, gridType, alignment,
          removeLineFeeds, text, gridRowNumber, nonColumnStyleType);
    }

    /// <summary>
    /// Places a read-only WPFTextBlock and returns its Border, or null when row or column is -1. A
    /// new block is styled by the column type, or by nonColumnStyleType when that is set, gets a
    /// transparent background except for promotion text, and may have its alignment forced. The
    /// height follows the same rules as AddEditBlock, and the Border is positioned only when new.
    /// </summary>
    private Border AddTextBlock(string text, int row, int column, int rowSpan, int columnSpan, LineItemDisplayColumns type, 
        LineItemDisplayPriceTypes priceType, bool createNewBorder, LineItemDisplayGridTypes gridType, WPFTextAlignment alignment, 
        bool removeLineFeeds, string toolTip, int gridRowNumber, AdditionalDisplayRows nonColumnStyleType) {
      if (row > -1 && column > -1) {
        bool foundExisting = false; bool create = false;
        Border border = FindOrCreateBorder(type, priceType, ButtonTypes.None, createNewBorder, out foundExisting, gridType,
            gridRowNumber);

        WPFTextBlock textBlock;
        // A found Border holding something else gets a new, unstyled block, because style is only
        // applied on the new-Border path.
        if (foundExisting) {
          if (border.Child is WPFTextBlock) {
            textBlock = (WPFTextBlock)border.Child;
          }
          else {
            textBlock = new WPFTextBlock();
            create = true;
          }
        }
        else {
          textBlock = new WPFTextBlock();
          object linkingObject = type;
          if (nonColumnStyleType != AdditionalDisplayRows.None)
            linkingObject = nonColumnStyleType;
          StyleHelper.ApplyTextBlockStyle(LineItemInformation.SharedResources.Styles, textBlock, linkingObject,
              LineItemInformation.SharedResources.Settings.LineItemControlView, StyleHelper.StyleLocations.Row);
          if (type != LineItemDisplayColumns.CustomerPromoText) {
            textBlock.Background = CreateBackgroundBrush(0);
          }
          create = true;

          if (alignment != WPFTextAlignment.FromStyle) {
            // The alignment values are cast straight to TextAlignment, so they must keep the same
            // numbers; the block stretches so the alignment has room to take effect.
            textBlock.TextAlignment = (TextAlignment)alignment;
            textBlock.HorizontalAlignment = HorizontalAlignment.Stretch;
          }
        }

        if (create) {
          border.Child = textBlock;
        }
        textBlock.Tag = border.Tag;

        // if set the bind maxheight to the image width in appconfig.XML file, and we are in full view
        // clear the normal maxheight and bind up to the image width column
        if (textBlock.BindMaxHeightToImageHeight &&
            (LineItemInformation.SharedResources.Settings.LineItemControlView == LineItemControlViews.Full)) {
          Binding b = new Binding();
          b.Source = LineItemInformation.SharedResources.HeaderControl.ColumnList.GetColumn(LineItemDisplayColumns.Picture).Column;
          b.Path = new PropertyPath("Width");
          b.Mode = BindingMode.OneWay;
          b.Converter = new GridLengthToDoubleConvertor();
          b.ConverterParameter = new PropertyPath("Width");
          textBlock.SetBinding(Control.MaxHeightProperty, b);
        }
        else {
          switch (rowSpan) {
            case 1:
              if (textBlock.OneRowHeight > 0) {
                textBlock.MaxHeight = textBlock.OneRowHeight;
              }
              break;
            case 2:
              if (textBlock.TwoRowHeight > 0) {
                textBlock.MaxHeight = textBlock.TwoRowHeight;
              }
              break;
            case 3:
              if (textBlock.ThreeRowHeight > 0) {
                textBlock.MaxHeight = textBlock.ThreeRowHeight;
              }
              break;
            case 4:
              if (textBlock.FourRowHeight > 0) {
                textBlock.MaxHeight = textBlock.FourRowHeight;
              }
              break;
            default:
              throw new Exception("ERROR - unhandled rowspan (" + rowSpan.ToString() + ")!");
          }
        }
        // Only Environment.NewLine sequences are replaced by a space; a lone line feed of another
        // form stays.
        if (removeLineFeeds == true)
          textBlock.Text = text.Replace(Environment.NewLine, " ");
        else
          textBlock.Text = text;
        if (!string.IsNullOrEmpty(toolTip))
          textBlock.ToolTip = toolTip;
        else
          textBlock.ToolTip = text;

        // there may be tooltip text and cause NAN converting to double issue. 
        TextBlock oTextForTipWrap = new TextBlock();
        // The tooltip text is moved into a wrapping TextBlock, so long tooltips break into lines;
        // the tooltip is rebuilt on every render.
        oTextForTipWrap.TextWrapping = TextWrapping.Wrap;
        oTextForTipWrap.Text = textBlock.ToolTip.ToString();
        ToolTip toolTipWrapped = new ToolTip();
        toolTipWrapped.Content = oTextForTipWrap;
        textBlock.ToolTip = toolTipWrapped;

        if (!foundExisting) {
          Grid.SetRow(border, row);
          Grid.SetColumn(border, column);
          Grid.SetRowSpan(border, rowSpan);
          Grid.SetColumnSpan(border, columnSpan);
          switch (gridType) {
            case LineItemDisplayGridTypes.Main:
              LineItemGrid.Children.Add(border);
              break;
            case LineItemDisplayGridTypes.Price:
              m_oPriceRowGrid.Children.Add(border);
              break;
          }
        }

        // increased tool tip display time for fields 
        ToolTipService.SetShowDuration(textBlock, LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ShowToolTipCaptionInMilliSeconds);
        return border;
      }
      return null;
    }

    #endregion

    #region Private Properties
    /// <summary>
    /// True only while ActivateIconClick runs for a clicked icon.
    /// </summary>
    private bool ProcessingIcon { get; set; }

    /// <summary>
    /// All access goes through m_oIconPopupLocker; Monitor locks can be re-entered by the same
    /// thread, so the handlers that already hold the lock can use this property.
    /// </summary>
    private Popup IconPopup {
      get {
        lock (m_oIconPopupLocker) {
          return m_oIconPopup;
        }
      }
      set {
        lock (m_oIconPopupLocker) {
          m_oIconPopup = value;
        }
      }
    }
    #endregion

    #region Event handlers
    /// <summary>
    /// Uses OriginalSource, so the text box that actually raised the event is selected even when
    /// the event reached this control through a parent.
    /// </summary>
    private static void SelectAllText(object sender, RoutedEventArgs e) {
      WPFTextBox tb = e.OriginalSource as WPFTextBox;
      if (tb != null)
        tb.SelectAll();
    }

    /// <summary>
    /// Only a left double-click with the right button up that is not over one of the standard
    /// excluded control types is passed to the data.
    /// </summary>
    private void WPFLineItemDisplayControl_PreviewMouseDoubleClick(object sender, MouseButtonEventArgs e) {
      if ((LineItemInformation != null) &&
          (e.LeftButton == MouseButtonState.Pressed) && (e.RightButton == MouseButtonState.Released) &&
          !(WPFHelper.IsMouseOverStandardExcludedTypes((System.Windows.Media.Visual)sender))) {
        LineItemInformation.ActivateMouseDoubleClick();
      }
    }

    private void WPFLineItemDisplayControl_PreviewMouseRightButtonDown(object sender, MouseButtonEventArgs e) {
      LineItemInformation.ActivateMouseRightClick();
    }

    /// <summary>
    /// Subscribed in OnApplyTemplate; the data object passes whether the row should be rebuilt or
    /// updated in place.
    /// </summary>
    private void LineItemInformation_RefreshLine(bool clearExistingControls) {
      RenderData(clearExistingControls);
    }

    /// <summary>
    /// The clicked image's Tag must be an IconInformation.
    /// </summary>
    void Icon_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
      Image img = (Image)sender;
      ProcessingIcon = true;
      LineItemInformation.ActivateIconClick((IconInformation)img.Tag);
      ProcessingIcon = false;
    }

    /// <summary>
    /// The Tag was set to the button's CellInformationButtons when AddButton created it.
    /// </summary>
    void newButton_Click(object sender, RoutedEventArgs e) {
      Button btn = (Button)sender;
      LineItemInformation.ActivateButtonClick((CellInformationButtons)btn.Tag);
    }

    /// <summary>
    /// Flips the line's custom-control visibility and re-renders in place, so RenderDataFull passes
    /// the new visibility to the custom control.
    /// </summary>
    void CustomLineControlToggleButton_Click(object sender, RoutedEventArgs e) {
      if (LineItemInformation.LineItem.CustomLineItemControlVisibility)
        LineItemInformation.LineItem.CustomLineItemControlVisibility = false;
      else
        LineItemInformation.LineItem.CustomLineItemControlVisibility = true;
      RenderData(false);
    }// end method

    void CustomLineControlToggleButton_MouseLeave(object sender, MouseEventArgs e) {
      LineItemInformation.EnableDragAndDrop();
    }

    void CustomLineControlToggleButton_MouseEnter(object sender, MouseEventArgs e) {
      LineItemInformation.DisableDragAndDrop();
    }

    /// <summary>
    /// Any visible child line means the click hides them all; otherwise all are shown, then the
    /// data is told to apply the change.
    /// </summary>
    void ChildLinesToggleButton_Click(object sender, RoutedEventArgs e) {
      ToggleButton btn = (ToggleButton)sender;
      if (LineItemInformation.LineItemMaster != null) {
        if (LineItemInformation.LineItemMaster.ChildLineVisibleCount > 0) {
          LineItemInformation.LineItemMaster.SetChildLineItemVisible(false);
        }
        else {
          LineItemInformation.LineItemMaster.SetChildLineItemVisible(true);
        }
      }
      LineItemInformation.ChangeChildLineVisibilty();
    }
   
    void imgDrawing_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e) {
      this.Cursor =  Cursors.Arrow;
    }

    /// <summary>
    /// Loads the cursor file written by OnApplyTemplate; if that fails it builds the cursor from
    /// the embedded bytes, and if that also fails the cursor stays as it is.
    /// </summary>
    void imgDrawing_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e) {
      try {
        this.Cursor = new System.Windows.Input.Cursor(
          System.IO.Path.Combine(
              LineItemInformation.SharedResources.Settings.AppObject.AppPath,
              WPFLineItemDisplayControl.ZoomCursorFilename));
      }
      catch (Exception) {
        try {
          using(System.IO.MemoryStream oMemoryStream = new System.IO.MemoryStream(
            ZoomCursorResource)) {
            this.Cursor = new System.Windows.Input.Cursor(oMemoryStream);
          }
        }
        catch(Exception) { 
        }
      }
    }

    void imgDrawing_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
      // A single click opens the image viewer as a modal dialog over the line's prime containers.
      if (e.ClickCount == 1) {
        ViewImage oView = new ViewImage(LineItemInformation.SharedResources.Settings.AppObject.AppConfig.ApplicationIconActual, LineItemInformation.PrimeContainters);
        oView.ShowDialog();
      }
    }

    /// <summary>
    /// A blank image cancels the tooltip by marking the event handled; otherwise the empty tooltip
    /// is replaced by an image preview drawn in software.
    /// </summary>
    private void imgDrawing_ToolTipOpening(object sender, ToolTipEventArgs e) {
      ViewImageAsToolTip viewAsToolTip = new ViewImageAsToolTip();
      // Force rendering in software.
      viewAsToolTip.ForceSoftwareMode = true;
      BitmapImage image = LineItemInformation.DisplayImageForToolTip;
      if (LineItemInformation.HasBlankImage == true) {
        e.Handled = true;
        return;
      }
      viewAsToolTip.Initialize(image);
      ((Image)sender).ToolTip = viewAsToolTip;
    }

    /// <summary>
    /// Closes the popup only when the mouse is also off the line, then detaches this handler and
    /// forgets the popup.
    /// </summary>
    void m_oIconPopup_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e) {
      lock (m_oIconPopupLocker) {
        if ((IconPopup != null) && !m_bIsUserMouseOver) {
          IconPopup.IsOpen = false;
          IconPopup.MouseLeave -= new System.Windows.Input.MouseEventHandler(m_oIconPopup_MouseLeave);
          IconPopup = null;
        }
      }
    }

    /// <summary>
    /// Builds a new popup holding all of the line's icons, placed at the hovered image, and opens
    /// it. Marking the event handled stops the image's own empty tooltip from showing.
    /// </summary>
    void imgIcon_ToolTipOpening(object sender, ToolTipEventArgs e) {
      lock (m_oIconPopupLocker) {
        IconPopup = new Popup();
        StyleHelper.ApplyPopUpStyle(LineItemInformation.SharedResources.Styles, IconPopup,
          LineItemDisplayColumns.IconDisplay,
                LineItemInformation.SharedResources.Settings.LineItemControlView,
                StyleHelper.StyleLocations.Row);

        if (((BaseProgrammingPointParams)LineItemInformation.SharedResources.Settings).AppObject.AppConfig.ShowPublishVersion) {
          List<LineItemDisplayIconInfo> lineItemIconInfoList = new List<LineItemDisplayIconInfo>();
          lineItemIconInfoList.Add(new LineItemDisplayIconInfo(-1, -1, LineItemDisplayColumns.BrandPicture));
          lineItemIconInfoList.Add(new LineItemDisplayIconInfo(-1, -1, LineItemDisplayColumns.IconDisplay));
          IconPopup.Child = this.AddIcons(lineItemIconInfoList, true);
        }
        else {
          {
            IconPopup.Child = AddIcons(-1, -1, -1, -1, true, true);
          }
        }
        IconPopup.PlacementTarget = (UIElement)sender;
        IconPopup.MouseLeave += new System.Windows.Input.MouseEventHandler(m_oIconPopup_MouseLeave);
        IconPopup.IsOpen = true;
        e.Handled = true;
      }
    }

    /// <summary>
    /// Handling the event stops the text box's own text drag behaviour; the drag is reported to the
    /// data as a drag over the line, with a Move effect when the line accepts drops.
    /// </summary>
    void txt_PreviewDragOver(object sender, DragEventArgs e) {
      if (LineItemInformation.AllowDrop) {
          e.Effects = DragDropEffects.Move;
        }
      e.Handled = true;
      LineItemInformation.ControlDragEnter(sender, e);
    }

    /// <summary>
    /// Drag and drop is off while the mouse is over a text box so that selecting text does not
    /// start dragging the line, and is turned back on when it leaves.
    /// </summary>
    void txt_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e) {
      LineItemInformation.EnableDragAndDrop();
    }

    void txt_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e) {
      LineItemInformation.DisableDragAndDrop();
    }

    /// <summary>
    /// Escape restores the stored value. Line number and quantity boxes filter keys: digits, Back,
    /// Tab, Delete and modifier keys pass, a decimal point or minus passes only when the rules
    /// below allow it, Enter commits, and any other key shows an error and is swallowed. Other
    /// columns only commit on Enter.
    /// </summary>
    void txt_KeyDown(object sender, KeyEventArgs e) {
      string user = "";

      if (e.Key == Key.Escape) {
        CancelTxtEditing(sender);
        e.Handled = true;
      }
      else {
        TextBox txt = (TextBox)sender;
        CellInformation oCellInformation = (CellInformation)((TextBox)sender).Tag;

        string sErrorMessage = "";

        switch (oCellInformation.ColumnType) {
          case LineItemDisplayColumns.LineNumber:
          case LineItemDisplayColumns.Quantity:
            sErrorMessage = LineItemControlResources.Strings.ThisFieldOnlyAllowsDigits;
            // Enter and Tab skip the decimal check so a value can still be committed.
            if (e.Key != Key.Enter && e.Key != Key.Tab) {
              int index = txt.Text.IndexOf(".", 0);
              /* Only 3 decimal allowed if Line Item */
              if (LineItemInformation.LineItem != null && LineItemInformation.LineItem.QuantityCanHaveDecimal == true) {
                // With decimals allowed on the line, a key typed after the point once three
                // decimals exist is refused; for "2.125" with the caret at the end, typing 4 shows
                // the three-decimal message.
                if ((index != -1) && (txt.CaretIndex > index) && (txt.Text.Split('.')[1].Length == 3)) {
                  TormeVex.ZALDETIABox.Show(LineItemControlResources.Strings.ThisFieldOnlyAllows3DecimalDigits, LineItemControlResources.Strings.InvalidData, System.Windows.Forms.MessageBoxButtons.OK);
                  e.Handled = true;
                  return;
                }
              }
              else if ((index != -1)) {
                // Without decimals allowed on the line, any text already holding a point refuses
                // every key except Enter and Tab.
                TormeVex.ZALDETIABox.Show(LineItemControlResources.Strings.ThisFieldOnlyAllowsDigits, LineItemControlResources.Strings.InvalidData, System.Windows.Forms.MessageBoxButtons.OK);
                e.Handled = true;
                return;
              }
            }

            // Swallowing the key in the default case keeps the character out of the box.
            switch (e.Key) {
              // delete/backspace/arrows, modifier keys and all digits
              case Key.Back:
              case Key.Tab:
              case Key.Delete:
              case Key.D0:
              case Key.D1:
              case Key.D2:
              case Key.D3:
              case Key.D4:
              case Key.D5:
              case Key.D6:
              case Key.D7:
              case Key.D8:
              case Key.D9:
              case Key.NumPad0:
              case Key.NumPad1:
              case Key.NumPad2:
              case Key.NumPad3:
              case Key.NumPad4:
              case Key.NumPad5:
              case Key.NumPad6:
              case Key.NumPad7:
              case Key.NumPad8:
              case Key.NumPad9:
              case Key.NumLock:
              case Key.LeftShift:
              case Key.RightShift:
              case Key.LeftCtrl:
              case Key.RightCtrl:
              case Key.LeftAlt:
              case Key.RightAlt:
              case Key.System:
                break;

              // delete/backspace/arrows and will test for 3 decimal on save
              case Key.Decimal:
              case Key.OemPeriod:
                // Quantity accepts a point when the line allows decimals or, failing that, the
                // master does, and only if the text has no point yet; a second point shows the
                // three-decimal message. A line number never accepts one.
                bool bAllowsDecimal = false;
                //negatives, zero and positive numbers are allowed
                if (oCellInformation.ColumnType == LineItemDisplayColumns.Quantity) {
                  /* Decimals are allowed for Qty if Line Item and QuantityCanHaveDecimal is set */
                  if (LineItemInformation.LineItem != null && LineItemInformation.LineItem.QuantityCanHaveDecimal)
                    bAllowsDecimal = true;
                  /* Or if decimals are allowed on the LineItemMaster */
                  else
                    bAllowsDecimal = LineItemInformation.LineItemMaster.QuantityCanHaveDecimal;
                }
                //Decimal not allowed for Line Number
                else if (oCellInformation.ColumnType == LineItemDisplayColumns.LineNumber) {
                  goto default;
                }
                //Delayed Process for Decimal Check
                if (bAllowsDecimal) {
                  //Check for existing decimal first
                  if (txt.Text.IndexOf(".", 0) == -1) {
                    //Decimal not exist, now we can allow adding decimal
                    break;
                  }
                  sErrorMessage = LineItemControlResources.Strings.ThisFieldOnlyAllows3DecimalDigits;
                }
                //Fall-through Error if not allowable decimal
                goto default;

              case Key.OemMinus:
                // With installation lines on, a minus outside the line number is accepted when the
                // master has an installation line or negative quantities are allowed. Otherwise it
                // is accepted outside the line number only when negative quantities are allowed.
                if (LineItemInformation.SharedResources.Settings.AppObject.AppConfig.InstallationLinesEnabled &&
                    oCellInformation.ColumnType != LineItemDisplayColumns.LineNumber) {
                  bool bHasInstallationLine = false;
                  foreach (object oLine in LineItemInformation.LineItemMaster.LineItems) {
                    if (((clsLineItem)oLine).Installable == Installable.InstallationLine) {
                      bHasInstallationLine = true;
                      break;
                    }
                  }
                  if (bHasInstallationLine || LineItemInformation.SharedResources.Settings.AppObject.AppConfig.AllowNegativeLIQuantity) {
                    break;
                  }
                  sErrorMessage = LineItemControlResources.Strings.ThisFieldOnlyAllowsPositiveDigits;
                  goto default;
                }
                if (oCellInformation.ColumnType != LineItemDisplayColumns.LineNumber &&
                    LineItemInformation.SharedResources.Settings.AppObject.AppConfig.AllowNegativeLIQuantity) {
                  break;
                }
                TormeVex.ZALDETIABox.Show(LineItemControlResources.Strings.ThisFieldOnlyAllowsPositiveDigits, LineItemControlResources.Strings.InvalidData, System.Windows.Forms.MessageBoxButtons.OK);
                e.Handled = true;
                return;

              case Key.Enter:
                user = ((TextBox)sender).Text;
                // Leading zeros are removed from a line number before committing, keeping at least
                // one character: "007" becomes "7", "00" becomes "0" and "0" stays.
                if (user.Length > 1 && user[0] == '0' && oCellInformation.ColumnType == LineItemDisplayColumns.LineNumber) {
                  for (; user.Length > 1 && user[0] == '0'; user = user.Substring(1)) {
                    ;
                  }
                  ((TextBox)sender).Text = user;
                }
                // LostFocus commits again later; for comment and SKU that second call does nothing
                // when the text already matches the stored value.
                ProcessEditAction((TextBox)sender);

                break;
              default:
                TormeVex.ZALDETIABox.Show(sErrorMessage, LineItemControlResources.Strings.InvalidData, System.Windows.Forms.MessageBoxButtons.OK);
                e.Handled = true;

                break;
            }

            break;
          default:
            if (e.Key == Key.Enter) {
              ProcessEditAction((TextBox)sender);
            }
            break;
        }
      }
    }

    /// <summary>
    /// Marks the line selected and an edit as in progress; ProcessEditAction clears the edit flag
    /// again.
    /// </summary>
    void txt_GotFocus(object sender, RoutedEventArgs e) {
      LineItemInformation.LineItemSelected();
      LineItemInformation.SetLineItemControlDataEdit(true);
    }

    void txt_LostFocus(object sender, RoutedEventArgs e) {
      ProcessEditAction((TextBox)sender);
    }

    /// <summary>
    /// Commits a text box's value. The edit flag is cleared and the event-in-progress flag set;
    /// each column is validated with AllowEditedText, sent through LineItemEdited and refreshed,
    /// and a refused value puts the stored text back. At the end the event-in-progress flag is
    /// reset through the dispatcher.
    /// </summary>
    void ProcessEditAction(TextBox txt) {
      LineItemInformation.SetLineItemControlDataEdit(false);
      LineItemInformation.SetLineItemControlDataEventInProgress(true);

      CellInformation oCellInformation = (CellInformation)txt.Tag;
      switch (oCellInformation.ColumnType) {
        case LineItemDisplayColumns.Comment:
          // Comment and SKU edits are sent only when the text differs; afterwards the box shows
          // the stored value, so a refused or normalised edit is visible at once.
          if (LineItemInformation.Comment != txt.Text) {
            if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, LineItemDisplayPriceTypes.None, txt.Text)) {
              LineItemInformation.LineItemEdited(LineItemEditType.Comment, new LineItemEditedData(txt.Text));
            }
            if (txt.Text != LineItemInformation.Comment) {
              txt.Text = LineItemInformation.Comment;
            }
            txt.ToolTip = LineItemInformation.Comment;
            if (LineItemInformation.LineItemMaster != null) {
              LineItemInformation.RefreshAllInformation(false);
              LineItemInformation.RefreshThisParentLine(false);
            }
          }
          break;

        case LineItemDisplayColumns.LineNumber:
          if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, LineItemDisplayPriceTypes.None, txt.Text)) {
            LineItemInformation.LineItemEdited(LineItemEditType.LineNumber, new LineItemEditedData(txt.Text));
          }
          else {
            txt.Text = LineItemInformation.LineNumber;
            txt.ToolTip = txt.Text;
          }
          break;
        case LineItemDisplayColumns.DealerCalculatedPrice:
          CellInformationPrices oCellInformationPrices = (CellInformationPrices)oCellInformation;
          switch (oCellInformationPrices.PriceType) {
            case LineItemDisplayPriceTypes.Dealer:
              if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, oCellInformationPrices.PriceType, txt.Text)) {
                // Prices are parsed from currency text and rounded to two places before being
                // sent; "$12.346" becomes 12.35.
                LineItemInformation.LineItemEdited(LineItemEditType.DealerPrice, new LineItemEditedData(Math.Round(MyUtilities.CurrencyToDouble(txt.Text), 2)));
                if (LineItemInformation.LineItemMaster != null) {
                  LineItemInformation.RefreshAllInformation(false);
                  LineItemInformation.RefreshThisParentLine(false);
                }
              }
              else {
                txt.Text = LineItemInformation.DealerPrice;
              }
              break;
            case LineItemDisplayPriceTypes.Customer:
              if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, oCellInformationPrices.PriceType, txt.Text)) {
                LineItemInformation.LineItemEdited(LineItemEditType.CustomerPrice, new LineItemEditedData(Math.Round(MyUtilities.CurrencyToDouble(txt.Text), 2)));
                if (LineItemInformation.LineItemMaster != null) {
                  LineItemInformation.RefreshAllInformation(false);
                  LineItemInformation.RefreshThisParentLine(false);
                }
              }
              else {
                txt.Text = LineItemInformation.CustomerPrice;
              }
              break;
          }
          break;
        case LineItemDisplayColumns.Quantity:
          // A master row sends a master quantity and refreshes all child lines; a line row sends
          // its own quantity.
          if (LineItemInformation.LineItem == null) {
            if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, LineItemDisplayPriceTypes.None, txt.Text)) {
              LineItemInformation.LineItemEdited(LineItemEditType.MasterQuantity, new LineItemEditedData(txt.Text));
              if (LineItemInformation.LineItemMaster != null) {
                LineItemInformation.RefreshAllInformation(false);
                LineItemInformation.RefreshAllChildLines(false);
              }
            }
            else {
              txt.Text = LineItemInformation.Quantity.ToString();
            }
          }
          else {
            if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, LineItemDisplayPriceTypes.None, txt.Text)) {
              LineItemInformation.LineItemEdited(LineItemEditType.Quantity, new LineItemEditedData(txt.Text));
              if (LineItemInformation.LineItemMaster != null) {
                LineItemInformation.RefreshAllInformation(false);
              }
            }
            else {
              txt.Text = LineItemInformation.Quantity.ToString();
            }
          }
          break;
        case LineItemDisplayColumns.SKU:
          if (LineItemInformation.SKUIdentifier != txt.Text) {
            if (LineItemInformation.AllowEditedText(oCellInformation.ColumnType, LineItemDisplayPriceTypes.None, txt.Text)) {
              LineItemInformation.LineItemEdited(LineItemEditType.SKUIdentifier, new LineItemEditedData(txt.Text));
            }
            if (txt.Text != LineItemInformation.SKUIdentifier) {
              txt.Text = LineItemInformation.SKUIdentifier;
            }
            txt.ToolTip = LineItemInformation.SKUIdentifier;
            if (LineItemInformation.LineItemMaster != null) {
              LineItemInformation.RefreshAllInformation(false);
              LineItemInformation.RefreshThisParentLine(false);
            }
          }
          break;
      }
      // The flag is cleared later by a call queued on the dispatcher, after the refreshes started
      // above have run. The RefreshLineEventHandler type only serves as a delegate taking one
      // bool.
      RefreshLineEventHandler d = new RefreshLineEventHandler
          (LineItemInformation.SetLineItemControlDataEventInProgress);
      Dispatcher.BeginInvoke(d, false);
    }

    /// <summary>
    /// Focus on the check box marks the line selected and an edit in progress, like a text box.
    /// </summary>
    void cb_GotFocus(object sender, RoutedEventArgs e) {
      LineItemInformation.LineItemSelected();
      LineItemInformation.SetLineItemControlDataEdit(true);
    }

    /// <summary>
    /// Checked and Unchecked both send the box's current IsChecked value as the Rejected edit.
    /// </summary>
    void cb_Checked(object sender, RoutedEventArgs e) {
      LineItemInformation.LineItemSelected();
      CheckBox cb = (CheckBox)sender;
      LineItemInformation.LineItemEdited(LineItemEditType.Rejected, new LineItemEditedData(cb.IsChecked));
    }

    void cb_Unchecked(object sender, RoutedEventArgs e) {
      LineItemInformation.LineItemSelected();
      CheckBox cb = (CheckBox)sender;
      LineItemInformation.LineItemEdited(LineItemEditType.Rejected, new LineItemEditedData(cb.IsChecked));
    }
    #endregion
  }
}
