namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Style key of the icon cell when it shows the brand icons.</summary>
  public enum IconTypes {
    BrandsIcon
  }
}
