/*
 * Holds one suggestion and its list of changes, and converts both to and from XML.
 * GetSerialization writes a SuggestionWhole root with one child per scalar property and a
 * SuggestionChanges container, into which each change writes its own SuggestionBaseChange element.
 * LoadSerialization walks the root's child elements by name and assigns the matching properties.
 * Path properties go through setters that build a BitmapImage at once. The change list is rebuilt
 * by reading each child's Type attribute to choose between SuggestionSeriesChange and
 * SuggestionAnswerChange. The string overloads only wrap the XmlWriter and XmlNode overloads.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

namespace TorraTo.LineItemContainerBottomModule
{
    /// <summary>
    /// One suggestion: its display images, brand, A/B test codes and the list of changes,
    /// round-tripped through XML by GetSerialization and LoadSerialization.
    /// </summary>
    public class SuggestionWhole
    {
        /// <summary>
        /// Backing field for BackgroundPath; it stays null, and so does BackgroundImage, until the
        /// setter runs.
        /// </summary>
        private string m_sBackgroundPath = null;
        public string BackgroundPath
        {
            get { return m_sBackgroundPath; }
            // Setting a path loads the bitmap at once, so the value must be an absolute URI; null
            // or a relative path makes the Uri constructor throw and the image is not replaced,
            // though the path field is already set.
            set
            {
                m_sBackgroundPath = value;
                // The image properties have private setters and are assigned only here and in the
                // other path setters, so path and image change together.
                BackgroundImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(value));
            }
        }
        /// <summary>
        /// Follows the same pattern as BackgroundPath: the field is stored first, then the image is
        /// built from an absolute URI.
        /// </summary>
        private string m_sBannerExpandedPath = null;
        public string BannerExpandedPath
        {
            get { return m_sBannerExpandedPath; }
            set
            {
                // The field is assigned before the Uri is built, so a failing Uri leaves the new
                // path paired with the old image.
                m_sBannerExpandedPath = value;
                BannerExpandedImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(value));
            }
        }
        private string m_sBannerCollapsedPath = null;
        public string BannerCollapsedPath
        {
            get { return m_sBannerCollapsedPath; }
            set
            {
                m_sBannerCollapsedPath = value;
                BannerCollapsedImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(value));
            }
        }
        private string m_sCreateAlternateButtonPath = null;
        public string CreateAlternateButtonPath
        {
            get { return m_sCreateAlternateButtonPath; }
            set
            {
                m_sCreateAlternateButtonPath = value;
                CreateAlternateButtonImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(value));
            }
        }

        /// <summary>
        /// Read by LoadSerialization but never written by GetSerialization.
        /// </summary>
        private string m_sCreateAlternateMouseOverButtonPath = null;
        public string CreateAlternateMouseOverButtonPath
        {
            get { return m_sCreateAlternateMouseOverButtonPath; }
            set
            {
                m_sCreateAlternateMouseOverButtonPath = value;
                // Like the other setters, this throws for null or relative paths after the field
                // has already changed.
                CreateAlternateMouseOverButtonImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(value));
            }
        }

        /// <summary>
        /// Each image is null until its path property has been set.
        /// </summary>
        public System.Windows.Media.Imaging.BitmapImage BackgroundImage { get; private set; }
        public System.Windows.Media.Imaging.BitmapImage BannerExpandedImage { get; private set; }
        public System.Windows.Media.Imaging.BitmapImage BannerCollapsedImage { get; private set; }
        public System.Windows.Media.Imaging.BitmapImage CreateAlternateButtonImage { get; private set; }
        public System.Windows.Media.Imaging.BitmapImage CreateAlternateMouseOverButtonImage { get; private set; }
        /// <summary>
        /// RaiseCreateAlternateAnswer puts this into the alternate's comment and quotation name.
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Written with ToString and read back with Int32.TryParse. Both RaiseCreateAlternate
        /// methods use it to pick which brand's lines are changed.
        /// </summary>
        public int BrandID { get; set; }
        public string ABTestCode { get; set; }
        public string ABTestActionCode { get; set; }
        /// <summary>
        /// Written as "True" or "False" by bool.ToString. Boolean.TryParse accepts these in any
        /// case, so the value survives a round trip.
        /// </summary>
        public bool AllLinesMustHaveActionCode { get; set; }
        /// <summary>
        /// May hold both change subclasses in any order. RaiseCreateAlternateSeries reads only
        /// index 0, while RaiseCreateAlternateAnswer needs every entry to be an answer change.
        /// </summary>
        public List<SuggestionBaseChange> SuggestionChanges { get; set; }

        /// <summary>
        /// Returns the XML as a string; the writer is flushed and closed before ToString so
        /// buffered output is included.
        /// </summary>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            var stream = XmlWriter.Create(sb);
            // The writer overload emits exactly one root element, so the buffer holds a single
            // well-formed document.
            GetSerialization(stream);
            stream.Flush();
            stream.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Element order here is not needed by LoadSerialization, which matches by name.
        /// CreateAlternateMouseOverButtonPath is read back but not written, so it does not survive
        /// a round trip.
        /// </summary>
        public void GetSerialization(XmlWriter xmlWriter)
        {
            // LoadSerialization never checks this root name; it only reads the root's children.
            xmlWriter.WriteStartElement("SuggestionWhole");
            xmlWriter.WriteStartElement("Name");
            xmlWriter.WriteString(Name);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("BrandID");
            xmlWriter.WriteString(BrandID.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("BackgroundPath");
            // WriteString escapes characters such as & and <, so paths containing them come back
            // unchanged through InnerText.
            xmlWriter.WriteString(BackgroundPath);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("BannerExpandedPath");
            xmlWriter.WriteString(BannerExpandedPath);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("BannerCollapsedPath");
            xmlWriter.WriteString(BannerCollapsedPath);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("CreateAlternateButtonPath");
            xmlWriter.WriteString(CreateAlternateButtonPath);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("ABTestCode");
            xmlWriter.WriteString(ABTestCode);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("ABTestActionCode");
            xmlWriter.WriteString(ABTestActionCode);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("AllLinesMustHaveActionCode");
            // Produces "True" or "False", which Boolean.TryParse reads back.
            xmlWriter.WriteString(AllLinesMustHaveActionCode.ToString());
            xmlWriter.WriteEndElement();
            // Container element; each change appends its own SuggestionBaseChange child here.
            xmlWriter.WriteStartElement("SuggestionChanges");
            // SuggestionChanges must not be null here or the foreach throws.
            foreach (SuggestionBaseChange suggestionBase in SuggestionChanges)
            {
                // Virtual dispatch picks the subclass writer, and that writer adds the Type
                // attribute the loader uses to rebuild the right class.
                suggestionBase.GetSerialization(xmlWriter);
            }
            xmlWriter.WriteEndElement();
            // Closes the SuggestionWhole root opened at the start.
            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// LoadXml throws XmlException on malformed text before any property is touched, so a parse
        /// failure leaves the object unchanged.
        /// </summary>
        public void LoadSerialization(string serialization)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(serialization);
            // DocumentElement is the root, whatever its name; only its direct children are read.
            LoadSerialization(xmlDoc.DocumentElement);
        }

        /// <summary>
        /// Unknown elements are ignored and missing ones leave the current values unchanged.
        /// </summary>
        public void LoadSerialization(System.Xml.XmlNode rootNode)
        {
            // Only direct children are visited; the SuggestionChanges case walks its own children
            // separately.
            foreach (System.Xml.XmlNode innerNode in rootNode.ChildNodes)
            {
                // Text, whitespace and comment nodes between elements are skipped here.
                if (innerNode.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Names are matched exactly and case-sensitively, so "brandid" is ignored.
                    switch (innerNode.Name)
                    {
                        case "Name":
                            {
                                // InnerText joins all descendant text, so an empty element gives
                                // "", not null.
                                Name = innerNode.InnerText;
                            }
                            break;
                        case "BrandID":
                            {
                                // A BrandID that does not parse as an integer is skipped and the
                                // previous value kept.
                                int val = 0;
                                // For example, "12" sets BrandID to 12, while "abc" or an empty
                                // element leaves the old value.
                                if (Int32.TryParse(innerNode.InnerText, out val))
                                {
                                    BrandID = val;
                                }
                            }
                            break;
                        case "BackgroundPath":
                            {
                                // Going through the property setters loads each image while
                                // reading, so a bad path fails the whole load partway through.
                                BackgroundPath = innerNode.InnerText;
                            }
                            break;
                        case "BannerExpandedPath":
                            {
                                // Same as BackgroundPath: the setter builds the image immediately,
                                // so an empty or relative value throws here.
                                BannerExpandedPath = innerNode.InnerText;
                            }
                            break;
                        case "BannerCollapsedPath":
                            {
                                BannerCollapsedPath = innerNode.InnerText;
                            }
                            break;
                        case "CreateAlternateButtonPath":
                            {
                                CreateAlternateButtonPath = innerNode.InnerText;
                            }
                            break;
                        case "CreateAlternateMouseOverButtonPath":
                            {
                                // Accepted when present, although GetSerialization never writes
                                // this element.
                                CreateAlternateMouseOverButtonPath = innerNode.InnerText;
                            }
                            break;
                        case "ABTestCode":
                            {
                                ABTestCode = innerNode.InnerText;
                            }
                            break;
                        case "ABTestActionCode":
                            {
                                ABTestActionCode = innerNode.InnerText;
                            }
                            break;
                        case "AllLinesMustHaveActionCode":
                            {
                                bool val = false;
                                // "true" and "False" parse; "1" or "yes" fail and leave the
                                // previous value.
                                if (Boolean.TryParse(innerNode.InnerText, out val))
                                {
                                    AllLinesMustHaveActionCode = val;
                                }
                            }
                            break;
                        case "SuggestionChanges":
                            {
                                // The list is replaced, not appended to, so a second
                                // SuggestionChanges element discards the first.
                                SuggestionChanges = new List<SuggestionBaseChange>();
                                foreach (System.Xml.XmlNode changeNode in innerNode.ChildNodes)
                                {
                                    // Every child must carry a Type attribute; a child with none,
                                    // including whitespace or comment nodes, throws
                                    // NullReferenceException. Unknown Type values are skipped.
                                    if (changeNode.Attributes["Type"].Value == "SuggestionSeriesChange")
                                    {
                                        // A fresh instance is filled from the child element, so no
                                        // values carry over from earlier changes.
                                        SuggestionBaseChange item = new SuggestionSeriesChange();
                                        item.LoadSerialization(changeNode);
                                        // Items are added in document order, so the first
                                        // SuggestionBaseChange in the XML becomes
                                        // SuggestionChanges[0].
                                        SuggestionChanges.Add(item);
                                    }
                                    else if (changeNode.Attributes["Type"].Value == "SuggestionAnswerChange")
                                    {
                                        // Same construction as the series case, for the answer
                                        // subclass.
                                        SuggestionBaseChange item = new SuggestionAnswerChange();
                                        item.LoadSerialization(changeNode);
                                        SuggestionChanges.Add(item);
                                    }
                                }
                            }
                            break;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Base for one change in a suggestion; each subclass writes a SuggestionBaseChange element
    /// whose Type attribute picks the subclass when loading.
    /// </summary>
    public abstract class SuggestionBaseChange
    {
        /// <summary>
        /// Same StringBuilder wrapper as SuggestionWhole; the result holds one SuggestionBaseChange
        /// element.
        /// </summary>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            var stream = XmlWriter.Create(sb);
            GetSerialization(stream);
            stream.Flush();
            stream.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Implementations write the whole element, including the Type attribute the
        /// SuggestionWhole loader dispatches on.
        /// </summary>
        public abstract void GetSerialization(XmlWriter xmlWriter);

        /// <summary>
        /// Hook for fields common to all changes; it writes nothing, so nothing appears ahead of
        /// the subclass elements.
        /// </summary>
        public void GetBaseSerializationNodes(XmlWriter xmlWriter)
        {

        }

        /// <summary>
        /// The Type attribute is not checked here; the root is passed to whichever subclass this
        /// instance is, so the caller must pick the matching class first.
        /// </summary>
        public void LoadSerialization(string serialization)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(serialization);
            LoadSerialization(xmlDoc.DocumentElement);
        }

        /// <summary>
        /// Receives the SuggestionBaseChange element itself and reads its child elements;
        /// implementations here ignore the Type attribute.
        /// </summary>
        public abstract void LoadSerialization(System.Xml.XmlNode rootNode);
    }

    /// <summary>
    /// A change of series. RaiseCreateAlternateSeries uses SeriesTo as the new series and in the
    /// alternate's comment and name.
    /// </summary>
    public class SuggestionSeriesChange : SuggestionBaseChange
    {
        public string ABTestAction { get; set; }
        public string SeriesFrom { get; set; }
        public string SeriesTo { get; set; }


        public override void GetSerialization(XmlWriter xmlWriter)
        {
            // Both subclasses share this element name, so only the Type attribute tells them apart
            // when loading.
            xmlWriter.WriteStartElement("SuggestionBaseChange");
            // Must equal, character for character, the literal the SuggestionWhole loader compares
            // against, or the change is skipped on load.
            xmlWriter.WriteAttributeString("Type", "SuggestionSeriesChange");

            GetBaseSerializationNodes(xmlWriter);
            xmlWriter.WriteStartElement("ABTestAction");
            xmlWriter.WriteString(ABTestAction);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("SeriesFrom");
            xmlWriter.WriteString(SeriesFrom);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("SeriesTo");
            xmlWriter.WriteString(SeriesTo);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Unknown children are ignored, and a missing child leaves its property as it was.
        /// </summary>
        public override void LoadSerialization(System.Xml.XmlNode rootNode)
        {
            foreach (System.Xml.XmlNode innerNode in rootNode.ChildNodes)
            {
                if (innerNode.NodeType == System.Xml.XmlNodeType.Element)
                {
                    switch (innerNode.Name)
                    {
                        case "ABTestAction":
                            ABTestAction = innerNode.InnerText;
                            break;
                        case "SeriesFrom":
                            SeriesFrom = innerNode.InnerText;
                            break;
                        case "SeriesTo":
                            SeriesTo = innerNode.InnerText;
                            break;
                    }
                }
            }
        }
    }

    /// <summary>
    /// A change of one answer. RaiseCreateAlternateAnswer turns QuestionName into the global change
    /// name, AnswerFromName into its single match value and AnswerToName into the replacement.
    /// </summary>
    public class SuggestionAnswerChange : SuggestionBaseChange
    {
        public string ABTestAction { get; set; }
        public string QuestionName { get; set; }
        public string AnswerFromName { get; set; }
        public string AnswerToName { get; set; }


        public override void GetSerialization(XmlWriter xmlWriter)
        {
            xmlWriter.WriteStartElement("SuggestionBaseChange");
            // Must match the "SuggestionAnswerChange" literal in the SuggestionWhole loader
            // exactly.
            xmlWriter.WriteAttributeString("Type", "SuggestionAnswerChange");
            GetBaseSerializationNodes(xmlWriter);
            xmlWriter.WriteStartElement("ABTestAction");
            xmlWriter.WriteString(ABTestAction);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("QuestionName");
            xmlWriter.WriteString(QuestionName);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("AnswerFromName");
            xmlWriter.WriteString(AnswerFromName);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("AnswerToName");
            xmlWriter.WriteString(AnswerToName);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Mirrors the series loader: matches by element name, ignores unknown elements and keeps
        /// the old values for missing ones.
        /// </summary>
        public override void LoadSerialization(System.Xml.XmlNode rootNode)
        {
            foreach (System.Xml.XmlNode innerNode in rootNode.ChildNodes)
            {
                if (innerNode.NodeType == System.Xml.XmlNodeType.Element)
                {
                    switch (innerNode.Name)
                    {
                        case "ABTestAction":
                            ABTestAction = innerNode.InnerText;
                            break;
                        case "QuestionName":
                            QuestionName = innerNode.InnerText;
                            break;
                        case "AnswerFromName":
                            AnswerFromName = innerNode.InnerText;
                            break;
                        case "AnswerToName":
                            AnswerToName = innerNode.InnerText;
                            break;
                    }
                }
            }
        }
    }
}
