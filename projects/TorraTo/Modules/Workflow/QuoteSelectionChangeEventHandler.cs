/*
 * Declares a handler delegate that receives a quote's Guid identifier.
 */
using ZALDETIA.CustomUIFramework.Events;
using System;

namespace TorraTo.Modules.Workflow
{
	public delegate void QuoteSelectionChangeEventHandler(Guid quoteID);
}
