namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>The tag of an icon image: the brand and PK version it stands for.</summary>
  public class IconInformation {
    public int IconBrandID { get; set; }
    public int IconPKVersion { get; set; }
  }
}
