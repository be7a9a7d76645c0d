/*
 * Represents a container together with its total on-hand quantity and turns it, plus an optional
 * list of its contents, into XML. GetSerialization writes the container's own fields, then merges
 * work-order items by code prefix and buffers parts, assemblies and child containers in separate
 * writers so each kind comes out as one block. Clone produces a ContainerWithQuantity copy of the
 * base container fields.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Collections;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// A light weight Container class used for holding minimal amounts of 
    /// information about Containers
    /// </summary>
    /// <remarks>
    /// A light weight Container class that also carries the total quantity
    /// on hand of the container.
    /// </remarks>
    public class ContainerWithQuantity : Container
    {
        /// <summary>
        /// Written out as the NumberOfItems element by GetSerialization.
        /// </summary>
        public double TotalQtyOnHandOfContainer { get; set; }

        /// <summary>
        /// IsActive starts false and the name properties as empty text, so their elements serialize
        /// as empty until set.
        /// </summary>
        public ContainerWithQuantity()
        {
            IsActive = false;
            BranchName = string.Empty;
            ContainerTypeName = string.Empty;
        }

        public override object Clone()
        {
            ContainerWithQuantity oClone = new ContainerWithQuantity();
            oClone.ContainerID = this.ContainerID;
            oClone.LocationID = this.LocationID;
            oClone.ContainerCode = this.ContainerCode;
            oClone.Description = this.Description;
            oClone.IsActive = this.IsActive;
            oClone.BranchName = this.BranchName;
            oClone.DateCreated = this.DateCreated;
            oClone.ParentContainerID = this.ParentContainerID;
            oClone.ContainerTypeName = this.ContainerTypeName;
            oClone.ParentContainerCode = this.ParentContainerCode;
            oClone.Internal = this.Internal;
            return oClone;
        }

        /// <summary>
        /// Returns the XML as a string; with bIncludeHeader the fields are wrapped in a Container
        /// element, otherwise they are sibling elements for embedding in a caller's document.
        /// ContainerItems is written only when items is non-null, and item XML is inserted with
        /// WriteRaw, so each item's GetSerialization must already be well-formed. Output order is
        /// merged work orders, then parts, then assemblies, then child containers, whatever the
        /// input order; items of any other type are left out.
        /// </summary>
        public string GetSerialization(List<ItemContainer> items, bool bIncludeHeader)
        {
            StringWriter sw = new StringWriter();
            XmlTextWriter xw = new XmlTextWriter(sw);
            xw.Formatting = Formatting.Indented;

            StringWriter swItems = new StringWriter();
            XmlTextWriter xwItems = new XmlTextWriter(swItems);
            xwItems.Formatting = Formatting.Indented;

            StringWriter swAssembly = new StringWriter();
            XmlTextWriter xwAssembly = new XmlTextWriter(swAssembly);
            xwAssembly.Formatting = Formatting.Indented;

            StringWriter swContainer = new StringWriter();
            XmlTextWriter xwContainer = new XmlTextWriter(swContainer);
            xwContainer.Formatting = Formatting.Indented;



            if (bIncludeHeader)
            {
                xw.WriteStartElement("Container");
            }

            xw.WriteStartElement("ID");
            xw.WriteString(this.ContainerID.ToString());
            xw.WriteEndElement();

            xw.WriteStartElement("Code");
            xw.WriteString(this.ContainerCode);
            xw.WriteEndElement();

            xw.WriteStartElement("Branch");
            xw.WriteString(this.BranchName);
            xw.WriteEndElement();

            xw.WriteStartElement("Description");
            xw.WriteString(this.Description);
            xw.WriteEndElement();

            xw.WriteStartElement("Type");
            xw.WriteString(this.ContainerTypeName);
            xw.WriteEndElement();

            xw.WriteStartElement("ParentContainer");
            xw.WriteString(this.ParentContainerCode);
            xw.WriteEndElement();

            xw.WriteStartElement("IsActive");
            xw.WriteString(this.IsActive.ToString());
            xw.WriteEndElement();

            xw.WriteStartElement("DateCreated");
                // An unset date (DateTime.MinValue) leaves DateCreated empty.
                if (this.DateCreated != DateTime.MinValue)
                {
                    xw.WriteString(this.DateCreated.ToShortDateString());
                }
            
            xw.WriteEndElement();


            xw.WriteStartElement("NumberOfItems");
            xw.WriteString(TotalQtyOnHandOfContainer.ToString());
            xw.WriteEndElement();



            if (items != null)
            {
                xw.WriteStartElement("ContainerItems");

                // Keyed by work-order code prefix, each entry accumulating WOQuantity across all
                // items with that prefix.
                Hashtable htWorkOrders = new Hashtable();

                foreach (ItemContainer oItem in items)
                {
                    if (oItem.ItemType == ItemTypeInventoryTransfer.WorkOrder)
                    {
                        // The key is the code text before the first space, so every work-order
                        // code must contain a space; without one IndexOf returns -1 and Substring
                        // throws. Example: "WO100 A" (quantity 2) and "WO100 B" (quantity 3) merge
                        // into one entry with Code "WO100" and WOQuantity 5.
                        string sLast = oItem.Code.Substring(0, oItem.Code.IndexOf(" "));

                        if (htWorkOrders.ContainsKey(sLast))
                        {
                            ((ItemContainer)htWorkOrders[sLast]).WOQuantity = ((ItemContainer)htWorkOrders[sLast]).WOQuantity + oItem.WOQuantity;
                        }
                        else
                        {
                            // The first item of a prefix is cloned and renamed to the key, and
                            // later items add their WOQuantity to this entry.
                            ItemContainer oClone = (ItemContainer)oItem.Clone();
                            oClone.Code = sLast;
                            htWorkOrders.Add(sLast, oClone);
                        }
                    }
                    else if (oItem.ItemType == ItemTypeInventoryTransfer.Assembly)
                    {
                        xwAssembly.WriteRaw(oItem.GetSerialization());

                    }
                    else if (oItem.ItemType == ItemTypeInventoryTransfer.Part)
                    {
                        xwItems.WriteRaw(oItem.GetSerialization());
                    }
                    else if (oItem.ItemType == ItemTypeInventoryTransfer.Container)
                    {
                        // A container item is serialized only when its ContainerObject is set.
                        if (oItem.ContainerObject != null)
                        {
                            xwContainer.WriteRaw(oItem.GetSerialization());
                        }
                    }
                }

                // Hashtable enumeration order is unspecified, so merged work orders may appear in
                // any order.
                foreach (ItemContainer oWO in htWorkOrders.Values)
                {
                    
                    xw.WriteRaw(oWO.GetSerialization());

                }
                xw.WriteRaw(swItems.ToString());
                xw.WriteRaw(swAssembly.ToString());
                xw.WriteRaw(swContainer.ToString());


                xw.WriteEndElement();
            }

            if (bIncludeHeader)
            {
                xw.WriteEndElement();
            }

            xw.Flush();
            xw.Close();

            return sw.ToString();
        }

    }
}
