namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The new value of a line item edit: text, a rounded price or a check box state.</summary>
  public class LineItemEditedData {
    public LineItemEditedData(object value) {
      NewData = value;
    }

    public object NewData { get; private set; }
  }
}
