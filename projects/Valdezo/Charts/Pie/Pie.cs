/*
 * Builds and draws a pie made of slice objects held in a lazily created collection, together with
 * a copy of the data values they came from. ManipulateData rebuilds every slice from those values:
 * each gets a share of the maximum angle, consecutive start angles, a label and a fill color, and
 * all share the center and radius taken from the bound. Other methods then move slices out from or
 * back to the center, rotate them, rescale their sweeps from the stored values, or restyle them.
 * PaintPie first works out each slice's status from its distance to the center, then draws the
 * slices still at the center before the exploded ones.
 */
using System;
using System.Drawing;

namespace Valdezo.Charts.Pie
{
 public class Pie : IDisposable
 {
  #region events
  public event EventHandler StyleChanged;
  public event EventHandler BeforeBoundChanged;
  public event EventHandler AfterBoundChanged;
  #endregion

  /// <summary>
  /// Created on first read of Pieces; methods read Pieces (for example in their loop test) before
  /// indexing the field directly, which makes sure it exists.
  /// </summary>
  private PiePieceCollection pieces;
  private RectangleF bound;
  /// <summary>
  /// SetMaximumAngle recomputes sweeps from this copy by position, so it expects Pieces to still
  /// hold one slice per value in the same order.
  /// </summary>
  private double[] values;
  /// <summary>
  /// GetMaximumPiece and GetMinimumPiece pass this to GetPercentageValue when comparing slices.
  /// </summary>
  private float maxangle;
  private float startangle;

  public Pie()
  {
   bound = RectangleF.Empty;
   startangle = 0f;
   maxangle = 360f;
  }
  public Pie(RectangleF bound)
   :this()
  {
   this.bound = bound;
  }

  public RectangleF Bound
  {
   get{return bound;}
   set
   {
    // Assigning an equal rectangle raises neither event.
    if (bound!=value)
    {
     OnBeforeBoundChanged(EventArgs.Empty);
     bound = value;
     // Center is the rectangle's midpoint and radius is half its shorter side; bound (0,0,200,100)
     // gives center (100,50) and radius 50.
     PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
     float radius=(Math.Min(bound.Width,bound.Height))/2.0f;
     for (int i = 0; i < Pieces.Count; i++)
     {
      // Every slice is put back at the center, so any explode offset is lost.
      pieces[i].Location = center;
      pieces[i].Radius=radius;
     }
      OnAfterBoundChanged(EventArgs.Empty);
    }
   }
  }
  public PiePieceCollection Pieces
  {
   get
   {
    if (pieces==null)
    {
     pieces = new PiePieceCollection();
     pieces.ItemChanged+= new EventHandler(PiePiece_ItemChanged);
    }
    return pieces;
   }
  }

  public void Dispose()
  {
   // Only drops references; nothing else is released.
   if (values != null)
    values = null;
   if (pieces != null)
    pieces = null;
  }
  public void ManipulateData(string[] labels, double[] values)
  {
   this.ManipulateData(labels, values, 0f, 360, LightEffect.None);
  }
  public void ManipulateData(string[] labels, double[] values, float startAngle, int maximumAngle, LightEffect effect)
  {
   this.ManipulateData(labels, values, startAngle, maximumAngle, effect, false);
  }
  public void ManipulateData(string[] labels, double[] values, float startAngle, int maximumAngle, LightEffect effect, bool view3D)
  {
   this.ManipulateData(labels,values,null,startAngle,maximumAngle,effect,view3D);
  }

  public void ManipulateData(string[] labels, double[] values, Color[] colors, float startAngle, int maximumAngle, LightEffect effect, bool view3D)
  {
   if (labels != null && labels.Length != values.Length) throw new System.ArgumentException("The labels and values much be same size");
   this.startangle = startAngle;
   this.maxangle = maximumAngle;
   this.values = new double[(uint)values.Length];
   values.CopyTo(this.values, 0);
   // Center and radius come from the current bound, so the bound should be set first; an empty
   // bound gives radius 0.
   PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
   int numberOfPoints = values.Length;
   float radius=(Math.Min(bound.Width,bound.Height))/2.0f;
   double tmpsum = 0;
   int i;
   for (i = 0; i < numberOfPoints; i++)
   {
    tmpsum += values[i];
   }
   // With no colors given, each slice gets a randomly chosen known color, which can repeat and can
   // differ between calls.
   Random rn = new Random();
   string[] colornames = Enum.GetNames(typeof(KnownColor));
   // Old slices are discarded before the new ones are built.
   this.Pieces.Clear();
   float sweepingAngle = 0f;
   for (int n = 0; n < numberOfPoints; n++)
   {
    // Each slice gets its share of maximumAngle. Values 1 and 3 with 360 give 90 and 270. A total
    // of zero gives empty sweeps.
    sweepingAngle = tmpsum == 0 ? 0f : (float)(values[n]/tmpsum)*maximumAngle;
    PiePiece p = null;
    if(view3D)
     p = new PiePieceV3D(center,radius,startAngle,sweepingAngle);
    else
     p = new PiePiece(center,radius,startAngle,sweepingAngle);
    if (labels != null && n < numberOfPoints)
     p.Text = labels[n];
    // Start angles accumulate: starting at 0 with sweeps 90 and 270, the slices start at 0 and 90.
    startAngle += sweepingAngle;
    p.LightEffect = effect;
    if(colors == null)
     p.FillColor = Color.FromKnownColor((KnownColor)Enum.Parse(typeof(KnownColor),colornames[rn.Next(0,colornames.Length)]));
    else
     p.FillColor = colors[n % colors.Length];
    this.Pieces.Add(p);
   }
  } // function

  public void AlignCenter()
  {
   PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
   for (int i = 0; i < Pieces.Count; i++)
   {
    pieces[i].Location = center;
    pieces[i].Status = PiePieceStatus.Center;
   }
  }
  public void ExplodeAllSlice()
  {
   // The default offset is 10 percent of half the width, truncated; width 200 gives 10.
   this.ExplodeAllSlice((int)(this.Bound.Width/2*0.1f));
  }
  public void Explode(int index, float radius)
  {
   PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
   if (index < 0 || index >= Pieces.Count)
    throw new System.ArgumentOutOfRangeException("index", index, "Index is outside the range of pieces.");
   pieces[index].Location = center; // rebind old point
   // The radius is truncated to an int before GetPoint is asked for the offset location.
   pieces[index].Location = pieces[index].GetPoint((int)radius); // focus new point
  }

  public void Explode(PiePiece piece, float radius)
  {
   PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
   if (!Pieces.Contains(piece))
    throw new System.ArgumentException("Cannot found piece in this pie","piece");
   piece.Location = center; // rebind old point
   piece.Location = piece.GetPoint((int)radius); // focus new point
  }

  public void ExplodeAllSlice(int radius)
  {
   PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
   for (int i = 0; i < Pieces.Count; i++)
   {
    pieces[i].Location = center; // rebind old point
    pieces[i].Location = pieces[i].GetPoint(radius);
    pieces[i].Status = PiePieceStatus.Exploded;
   }
  }
  public void UpdatePieStatuses()
  {
   PointF center = new PointF((bound.Left+bound.Right)/2,(bound.Top+bound.Bottom)/2);
   // Near tests X and Y separately, so the tolerance is a square of 3 units each way around the
   // center.
   int Max_Error=3;
   for (int i = 0; i < Pieces.Count; i++)
   {
    // check pies exploded
    if (!Near(pieces[i].Location,center,Max_Error))
    {
     // Statuses are only set here, on exploded slices and on neighbors still at the center; a
     // slice at the center with no exploded neighbor keeps whatever status it had.
     pieces[i].Status = PiePieceStatus.Exploded;
     // The slice before slice 0 wraps to the last slice, and the slice after the last one wraps
     // to slice 0.
     if (i > 0)
     {
      if (Near(pieces[i-1].Location,center,Max_Error))
       pieces[i-1].Status = PiePieceStatus.NextExploded;
     }
     else if (i == 0)
     {
      if (Near(pieces[pieces.Count-1].Location,center,Max_Error))
       pieces[pieces.Count-1].Status = PiePieceStatus.NextExploded;
     }
     if ((i < pieces.Count-1))
     {
      // With four slices and slice 3 exploded, slice 2 becomes NextExploded and slice 0
      // PreviousExploded, provided both sit at the center.
      if (Near(pieces[i+1].Location,center,Max_Error))
       pieces[i+1].Status = PiePieceStatus.PreviousExploded;
     }
     else
     {
      if (Near(pieces[0].Location,center,Max_Error))
       pieces[0].Status = PiePieceStatus.PreviousExploded;
     }
    }
   }
  }
  private bool Near(PointF pt1, PointF pt2, int error)
  {
   // The bounds are inclusive: an offset of (3,-2) counts as near, (4,0) does not.
   if (Math.Abs(pt1.X-pt2.X) <= error &&
    Math.Abs(pt1.Y-pt2.Y) <= error)
    return true;
   else
    return false;
  }
  public bool IsView3D()
  {
   // Decided from the first slice's exact type only; ManipulateData builds every slice with the
   // same type.
   if ( pieces != null && pieces.Count > 0 )
    return pieces[0].GetType().Equals(typeof(PiePieceV3D));
   else
    return false;
  }
  public float GetRadius()
  {
   return Math.Min(bound.Width,bound.Height)/2;
  }
  public PiePiece GetMaximumPiece()
  {
   PiePiece p = null;
   for (int i = 0; i < this.Pieces.Count; i++)
   {
    // A strict comparison means ties keep the earlier slice; with no slices the result is null.
    if (i == 0) p = pieces[0];
    else if (p.GetPercentageValue(maxangle) < pieces[i].GetPercentageValue(maxangle))
     p = pieces[i];
   }
   return p;
  }

  public PiePiece GetMinimumPiece()
  {
   PiePiece p = null;
   for (int i = 0; i < this.Pieces.Count; i++)
   {
    if (i == 0) p = pieces[0];
    else if (p.GetPercentageValue(maxangle) > pieces[i].GetPercentageValue(maxangle))
     p = pieces[i];
   }
   return p;
  }

  public void ShiftStartAngleTo(float angle)
  {
   if (pieces == null)
    throw new System.ArgumentException("Cannot set start angle to the null pie","angle");
   // AlignCenter moves every slice back to the center and marks it Center before rotating.
   this.AlignCenter(); // prepare for shifting
   float tmpd = 0; // use for rotated difference
   startangle = angle;
   if (Pieces.Count > 0)
    tmpd = angle - pieces[0].StartAngle;
   for (int i = 0; i < this.Pieces.Count; i++)
   {
    pieces[i].StartAngle = pieces[i].StartAngle + tmpd;
   }
  }

  public void SetMaximumAngle(float angle)
  {
   if (values == null)
    throw new System.ArgumentException("Cannot set maximum angle to the null pie","angle");
   this.AlignCenter();
   this.maxangle = angle;
   double total = 0; // compute total
   int i;
   for (i = 0; i < values.Length; i++)
    total += values[i];
   // Sweeps restart at the stored start angle; values 1 and 3 with angle 180 give sweeps 45 and
   // 135, the second starting 45 after the first.
   float tmpsweep  = startangle;
   float sweep = 0; // set boundary for new angle
   for (i = 0; i < values.Length; i++)
   {
    // A total of zero gives every slice an empty sweep instead of dividing by zero.
    sweep = total == 0 ? 0f : (float)(values[i]/total) * angle;
    pieces[i].StartAngle = tmpsweep;
    pieces[i].SweepAngle = sweep;
    tmpsweep += sweep;
   }

  }
  public void SetBorder(int width, Color color)
  {
   for (int i = 0; i < Pieces.Count; i++)
   {
    pieces[i].BorderWidth = width;
    pieces[i].BorderColor = color;
   }
  }
  public void SetLightEffect(LightEffect effect)
  {
   for (int i = 0; i < Pieces.Count; i++)
    pieces[i].LightEffect = effect;
  }
  public void SetColors(Color[] colors)
  {
   for (int i = 0; i < Pieces.Count; i++)
   {
    // Colors cycle by slice position; an empty array makes the modulo throw DivideByZeroException.
    pieces[i].FillColor = colors[i%(colors.Length)];
   }
  }
  public void ResetHighLight()
  {
   for (int i = 0; i < Pieces.Count; i++)
    pieces[i].HighLightColor = Color.Transparent;
  }
  public void PaintPie(Graphics g)
  {
   // Statuses must be current before the two passes below test them.
   this.UpdatePieStatuses(); 
   for (int i = 0; i < this.Pieces.Count; i++)
   {
    if (pieces[i].Status != PiePieceStatus.Exploded)
     pieces[i].Draw(g);
   }
   for (int i = 0; i < this.Pieces.Count; i++)
   {
    // Exploded slices are drawn in the second pass so they paint over their neighbors.
    if (pieces[i].Status == PiePieceStatus.Exploded)
     pieces[i].Draw(g);
   }
  }
  private void PiePiece_ItemChanged(object sender, EventArgs e)
  {
  }
  protected virtual void OnStyleChanged(EventArgs e)
  {
   if (StyleChanged != null)
    StyleChanged(this,e);
  }
  protected virtual void OnBeforeBoundChanged(EventArgs e)
  {
   // Raised while the old bound is still in place; AfterBoundChanged follows once the slices have
   // been moved.
   if (BeforeBoundChanged!=null)
    BeforeBoundChanged(this,e);
  }
  protected virtual void OnAfterBoundChanged(EventArgs e)
  {
   if (AfterBoundChanged!=null)
    AfterBoundChanged(this,e);
  }
 }
}
