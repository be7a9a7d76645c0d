using System.Xml.Serialization;


namespace WeltaRia {
  /// <summary>
  /// Pairs an entry door slab definition with its glass answer.
  /// </summary>
  public class EntryDoorSlabGlassOffsetCase {
    /// <summary>
    /// Gets or sets Entry Door panel slab definition
    /// </summary>
    public EntryDoorSlabDefinition SlabDefinition { get; set; }

    /// <summary>
    /// Gets or sets the corresponding glass Answer for the glass
    /// </summary>
    public Answer GlassAnswer { get; set; }

    /// <summary>
    /// Initializes a new instance of the <see cref="EntryDoorSlabGlassOffsetCase"/> class.
    /// </summary>
    public EntryDoorSlabGlassOffsetCase() : this(new EntryDoorSlabDefinition(), new Answer()) { }

    /// <summary>
    /// Initializes a new instance of the <see cref="EntryDoorSlabGlassOffsetCase"/> class.
    /// </summary>
    /// <param name="Definition"></param>
    /// <param name="Answer"></param>
    public EntryDoorSlabGlassOffsetCase(EntryDoorSlabDefinition Definition, Answer Answer) {
      // Arguments are stored as given. Null is not rejected here.
      GlassAnswer = Answer;
      SlabDefinition = Definition;
    }

    /// <summary>
    /// Creates a deep copy of this instance.
    /// </summary>
    /// <returns></returns>
    public EntryDoorSlabGlassOffsetCase Clone() {
      // Both parts are cloned so the copy shares no slab or answer with this instance. The
      // defaults built by the parameterless constructor are replaced at once. A null part makes
      // this throw.
      return new EntryDoorSlabGlassOffsetCase() { GlassAnswer = (Answer)this.GlassAnswer.Clone(), SlabDefinition = this.SlabDefinition.Clone() };
    }
  }
}
