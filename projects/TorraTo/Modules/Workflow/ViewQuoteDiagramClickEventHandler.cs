/*
 * Declares a handler delegate with the usual sender and EventArgs signature.
 */
using ZALDETIA.CustomUIFramework.Events;
using System;

namespace TorraTo.Modules.Workflow
{
	public delegate void ViewQuoteDiagramClickEventHandler(object seder, EventArgs e);
}
