using System;
using System.Drawing;

namespace TormeVex
{
	/// <summary>A signature given on a quote's document: who signed, when, and the signature drawn.</summary>
	public partial class SignedDocumentSignature
	{
		public string Name { get; set; }
		public DateTime SignatureDate { get; set; }
		public Image Image { get; set; }
	}
}
