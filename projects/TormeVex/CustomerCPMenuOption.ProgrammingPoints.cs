using System;

namespace TormeVex
{
    /// <summary>An entry a customer's programming points add to the client's customer menu: its caption and its click handler.</summary>
    public class CustomerCPMenuOption
    {
        public string Name { get; set; }
        public EventHandler ClickEvent { get; set; }
    }
}
