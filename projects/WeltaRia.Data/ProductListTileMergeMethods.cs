namespace WeltaRia.Data 
{
	/// <summary>
	/// An enumeration of the ways product list tiles can be merged
	/// </summary>
	public enum ProductListTileMergeMethods : byte
	{
		/// <summary>
		/// No merging happens; it's up to the client side UI to use or disregard tiles that share a common ProductListTiles.ProductID value.
		/// </summary>
		None = 0,
		/// <summary>
		/// We only group based on the tile's BackendName
		/// </summary>
		BackendName = 1,
	}
}
