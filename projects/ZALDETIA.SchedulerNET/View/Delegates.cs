/*
 * Handler signatures for changes applied to a group of view tags, each passing the affected tags
 * plus any new value: a start date with shift ID, a date, a completion or load date, or a hold
 * flag. BatchItemsEventHandler takes view items instead, and the column click handler takes a
 * column number and sort order.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.View
{
  public delegate void ChangeDataEventHandler(List<IViewTag> viewItems);
  public delegate void BatchItemsEventHandler(List<ViewItem> viewItems);
  public delegate void ChangeStartEventHandler(List<IViewTag> viewItems, DateTime startDate, int shiftID);
  public delegate void ChangeDateEventHandler(List<IViewTag> viewItems, DateTime oDateTime);
  public delegate void ChangeCompletionEventHandler(List<IViewTag> viewItems, DateTime completionDate);
  public delegate void ChangeLoadDateEventHandler(List<IViewTag> viewItems, DateTime completionDate);
  public delegate void ChangeHoldEventHandler(List<IViewTag> viewItems, bool bHold);
  public delegate void ZALDETIAColumnClickEventHandler(int ColumnNumber, SortOrder Order);

  public delegate void ChangeWorkcenterStatusEventHandler(List<IViewTag> viewItems);

  public delegate void ChangeLocationEventHandler(List<IViewTag> viewItems);
}
