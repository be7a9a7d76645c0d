/*
 * Describes one database entry that a version change affects, identified by a kind (InfoType) plus
 * whichever IDs that kind uses: a template type and ID, an integer ID, a question and answer GUID
 * pair, or an answer GUID alone. The typed constructors accept only the kinds that fit their
 * arguments. GetSerialization, GetHashCode and Equals all branch on the same grouping of kinds, so
 * a new kind has to be added to each of those switches. ProcessSerialization reads an Info element
 * back: in the web-service context it appends a new instance to the parent's flat list, otherwise
 * it uses the parsed instance to find an existing entry and copies the human-readable output
 * strings onto it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;

namespace WeltaRia.WebCommon
{
    public class BrandedParadigmPlusDatabaseInfo
    {
        /// <summary>
        /// Selects which of the ID fields below are meaningful; the others keep their defaults and
        /// are ignored by Equals and GetHashCode.
        /// </summary>
        public BrandedParadigmPlusDatabaseInfoType InfoType;
        /// <summary>
        /// Only set and compared for the Template kind.
        /// </summary>
        public Int32 TemplateType;
        /// <summary>
        /// Holds the template ID for Template and the integer answer ID for MullAnswers.
        /// </summary>
        public Int32 IntID;
        public Guid QuestionID;
        public Guid AnswerID;
        /// <summary>
        /// Stays null until the first AddRow call, so anything reading it must allow for null.
        /// </summary>
        public List<DataRow> AffectedDataRows;

        // These are output-only variables, for human readability
        public String QuestionGroupOutput;
        public String QuestionOutput;
        public String AnswerOutput;

        /// <summary>
        /// Leaves every field at its default; ProcessSerialization uses this and then fills fields
        /// from attributes.
        /// </summary>
        public BrandedParadigmPlusDatabaseInfo()
        {
        }

        public BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType Type, Guid AnswerID)
        {
            // Accepts only the three kinds keyed by an answer GUID alone; any other kind throws
            // rather than producing an entry whose IDs mean nothing.
            switch(Type)
            {
                case BrandedParadigmPlusDatabaseInfoType.MullValues:
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionDisplayName:
                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionDisplayName:
                    this.InfoType = Type;
                    this.AnswerID = AnswerID;
                    break;

                default:
                    throw (new Exception("Invalid type: " + Type.ToString()));
            }
        }

        public BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType Type, Int32 MullAnswerID)
        {
            // MullAnswers is the only kind keyed by a single integer.
            switch(Type)
            {
                case BrandedParadigmPlusDatabaseInfoType.MullAnswers:
                    this.InfoType = BrandedParadigmPlusDatabaseInfoType.MullAnswers;
                    this.IntID = MullAnswerID;
                    break;

                default:
                    throw (new Exception("Invalid type: " + Type.ToString()));
            }
        }

        public BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType Type, Int32 TemplateType, Int32 TemplateID)
        {
            // Template is the only kind keyed by a template type plus an integer ID.
            switch (Type)
            {
                case BrandedParadigmPlusDatabaseInfoType.Template:
                    this.InfoType = BrandedParadigmPlusDatabaseInfoType.Template;
                    this.TemplateType = TemplateType;
                    this.IntID = TemplateID;
                    break;

                default:
                    throw (new Exception("Invalid type: " + Type.ToString()));
            }
        }

        public BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType Type, Guid QuestionID, Guid AnswerID)
        {
            // These five kinds are keyed by a question GUID plus an answer GUID; the answer may be
            // Guid.Empty, which GetSerialization then omits.
            switch(Type)
            {
                case BrandedParadigmPlusDatabaseInfoType.GrilleAppQnA:
                case BrandedParadigmPlusDatabaseInfoType.WindowQnA:
                case BrandedParadigmPlusDatabaseInfoType.WrappingQnA:
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionBackendNames:
                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionBackendNames:
                    this.InfoType = Type;
                    this.QuestionID = QuestionID;
                    this.AnswerID = AnswerID;
                    break;

                default:
                    throw (new Exception("Invalid type: " + Type.ToString()));
            }
        }

        public void AddRow(DataRow NewRow)
        {
            // Creates the list lazily on first use.
            if (this.AffectedDataRows == null)
            {
                this.AffectedDataRows = new List<DataRow>();
            }
            // Rows are appended as given, with no check for a row already in the list.
            this.AffectedDataRows.Add(NewRow);
        }

        public static void ProcessSerialization(XmlNode Node, BrandParadigmPlusVersionDatabaseInfo ParentData)
        {
            BrandedParadigmPlusDatabaseInfo bppdi = new BrandedParadigmPlusDatabaseInfo();

            string strQuestionGroupOutput = String.Empty;
            string strQuestionOutput = String.Empty;
            string strAnswerOutput = String.Empty;

            // Attributes not named below are ignored, and a missing one leaves its field at the
            // default. Int32.Parse, Convert.ToInt32 and the Guid constructor throw on malformed
            // text, which aborts the whole load.
            foreach (XmlAttribute xaAttribute in Node.Attributes)
            {
                String sAttributeText = xaAttribute.Value;

                switch (xaAttribute.Name)
                {
                    case "Type":
                        // The kind travels as its integer value, matching the Type attribute
                        // written by GetSerialization; casting an integer to an enum never throws,
                        // even for a number with no named member.
                        bppdi.InfoType = (BrandedParadigmPlusDatabaseInfoType)Convert.ToInt32(sAttributeText);
                        break;

                    case "TemplateType":
                        bppdi.TemplateType = Int32.Parse(sAttributeText);
                        break;

                    case "IntID":
                        bppdi.IntID = Int32.Parse(sAttributeText);
                        break;

                    case "QuestionID":
                        bppdi.QuestionID = new Guid(sAttributeText);
                        break;

                    case "AnswerID":
                        bppdi.AnswerID = new Guid(sAttributeText);
                        break;

                    // QG, Q and A are kept in locals rather than on bppdi because the
                    // non-web-service branch applies them to a different object.
                    case "QG":
                        strQuestionGroupOutput = sAttributeText;
                        break;

                    case "Q":
                        strQuestionOutput = sAttributeText;
                        break;

                    case "A":
                        strAnswerOutput = sAttributeText;
                        break;
                }
            }

            // In the web-service context the parsed entry is appended without its output strings.
            if (ParentData.Context == BrandParadigmPlusVersionDatabaseInfoContext.WebService)
            {
                ParentData.DatabaseInfosFlat.Add(bppdi);
            }
            else
            {
                // The parsed instance serves only as the index into DatabaseInfos; the output
                // strings are set on the entry returned there, not on bppdi, which is then
                // discarded.
                BrandedParadigmPlusDatabaseInfo server_bppdi = ParentData.DatabaseInfos[bppdi];

                server_bppdi.QuestionGroupOutput = strQuestionGroupOutput;
                server_bppdi.QuestionOutput = strQuestionOutput;
                server_bppdi.AnswerOutput = strAnswerOutput;
            }
           
            return;
        }

        public void GetSerialization(XmlWriter XmlWriter, Boolean ForOutput)
        {
            XmlWriter.WriteStartElement("Info");
            // Type is written first as an integer so ProcessSerialization can cast it back.
            XmlWriter.WriteAttributeString("Type", Convert.ToInt32(InfoType).ToString());

            // haveQuestion and haveAnswer gate the Q and A labels so a label is written only next
            // to the ID it describes. Because haveAnswer starts true, Template and MullAnswers
            // entries still write A whenever AnswerOutput is set, but never Q.
            Boolean haveQuestion = false;
            Boolean haveAnswer = true;

            switch (this.InfoType)
            {
                case BrandedParadigmPlusDatabaseInfoType.Template:
                    {
                        XmlWriter.WriteAttributeString("TemplateType", this.TemplateType.ToString());
                        XmlWriter.WriteAttributeString("IntID", this.IntID.ToString());
                        break;
                    }

                case BrandedParadigmPlusDatabaseInfoType.GrilleAppQnA:
                case BrandedParadigmPlusDatabaseInfoType.WindowQnA:
                case BrandedParadigmPlusDatabaseInfoType.WrappingQnA:
                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionBackendNames:
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionBackendNames:
                    {
                        XmlWriter.WriteAttributeString("QuestionID", this.QuestionID.ToString());
                        // An empty answer GUID is omitted and A is then suppressed too; for
                        // example a WindowQnA entry with AnswerID Guid.Empty and both labels set
                        // writes QuestionID and Q, but neither AnswerID nor A.
                        haveAnswer = (this.AnswerID != Guid.Empty);
                        if (haveAnswer)
                        {
                            XmlWriter.WriteAttributeString("AnswerID", this.AnswerID.ToString());
                        }

                        haveQuestion = true;
                        break;
                    }

                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionDisplayName:
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionDisplayName:
                case BrandedParadigmPlusDatabaseInfoType.MullValues:
                    {
                        // Written even when AnswerID is Guid.Empty, unlike the question and answer
                        // kinds.
                        XmlWriter.WriteAttributeString("AnswerID", this.AnswerID.ToString());
                        break;
                    }

                case BrandedParadigmPlusDatabaseInfoType.MullAnswers:
                    {
                        XmlWriter.WriteAttributeString("IntID", this.IntID.ToString());
                        break;
                    }
            }

            // Labels are added only when ForOutput is set; otherwise the element carries just the
            // identifying attributes.
            if (ForOutput)
            {
                if (!String.IsNullOrEmpty(this.QuestionGroupOutput))
                {
                    // QG is limited to WindowQnA and WrappingQnA, so other kinds drop a
                    // question-group label even when one is set.
                    if (this.InfoType == BrandedParadigmPlusDatabaseInfoType.WindowQnA ||
                        this.InfoType == BrandedParadigmPlusDatabaseInfoType.WrappingQnA)
                    {
                        XmlWriter.WriteAttributeString("QG", this.QuestionGroupOutput);
                    }
                }
                if (!String.IsNullOrEmpty(this.QuestionOutput) && haveQuestion)
                {
                    XmlWriter.WriteAttributeString("Q", this.QuestionOutput);
                }
                if (!String.IsNullOrEmpty(this.AnswerOutput) && haveAnswer)
                {
                    XmlWriter.WriteAttributeString("A", this.AnswerOutput);
                }
            }

            XmlWriter.WriteEndElement();
        }

        public override Int32 GetHashCode()
        {
            // Builds a comma-joined key from the kind's integer value and the same fields Equals
            // compares, then hashes that string; for example a MullAnswers entry with IntID 42
            // hashes its type number followed by ",42". A kind not listed below hashes the empty
            // string.
            String s = String.Empty;

            switch (this.InfoType)
            {
                case BrandedParadigmPlusDatabaseInfoType.Template:
                    {
                        // IntID comes before TemplateType here; the order only has to stay the
                        // same between calls, since the string is used for nothing but its hash.
                        s = (Convert.ToInt32(this.InfoType).ToString() + "," + this.IntID.ToString() + "," + this.TemplateType.ToString());
                        break;
                    }

                case BrandedParadigmPlusDatabaseInfoType.GrilleAppQnA:
                case BrandedParadigmPlusDatabaseInfoType.WindowQnA:
                case BrandedParadigmPlusDatabaseInfoType.WrappingQnA:
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionBackendNames:
                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionBackendNames:
                    {
                        s = (Convert.ToInt32(this.InfoType).ToString() + "," + this.QuestionID.ToString() + "," + this.AnswerID.ToString());
                        break;
                    }

                case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionDisplayName:
                case BrandedParadigmPlusDatabaseInfoType.WindowDimensionDisplayName:
                case BrandedParadigmPlusDatabaseInfoType.MullValues:
                    {
                        s = (Convert.ToInt32(this.InfoType).ToString() + "," + this.AnswerID.ToString());
                        break;
                    }

                case BrandedParadigmPlusDatabaseInfoType.MullAnswers:
                    {
                        s = (Convert.ToInt32(this.InfoType).ToString() + "," + this.IntID.ToString());
                        break;
                    }

            }

            return (s.GetHashCode());
        }

        public override Boolean Equals(object obj)
        {
            Boolean blnReturn = false;

            // A null argument or an object of another class leaves the result false.
            BrandedParadigmPlusDatabaseInfo other = (obj as BrandedParadigmPlusDatabaseInfo);
            if (other != null)
            {
                // Dispatches on this entry's kind and also compares InfoType, so entries of
                // different kinds never match even when their IDs coincide; output strings and
                // AffectedDataRows never take part.
                switch (this.InfoType)
                {
                    case BrandedParadigmPlusDatabaseInfoType.Template:
                        {
                            blnReturn = (
                                         (this.InfoType == other.InfoType) &&
                                         (this.TemplateType == other.TemplateType) &&
                                         (this.IntID == other.IntID)
                                        );
                            break;
                        }

                    case BrandedParadigmPlusDatabaseInfoType.GrilleAppQnA:
                    case BrandedParadigmPlusDatabaseInfoType.WindowQnA:
                    case BrandedParadigmPlusDatabaseInfoType.WrappingQnA:
                    case BrandedParadigmPlusDatabaseInfoType.WindowDimensionBackendNames:
                    case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionBackendNames:
                        {
                            blnReturn = (
                                         (this.InfoType == other.InfoType) &&
                                         (this.QuestionID == other.QuestionID) &&
                                         (this.AnswerID == other.AnswerID)
                                        );
                            break;
                        }

                    case BrandedParadigmPlusDatabaseInfoType.WindowSetDimensionDisplayName:
                    case BrandedParadigmPlusDatabaseInfoType.WindowDimensionDisplayName:
                    case BrandedParadigmPlusDatabaseInfoType.MullValues:
                        {
                            blnReturn = (
                                         (this.InfoType == other.InfoType) &&
                                         (this.AnswerID == other.AnswerID)
                                        );
                            break;
                        }

                    case BrandedParadigmPlusDatabaseInfoType.MullAnswers:
                        {
                            blnReturn = (
                                         (this.InfoType == other.InfoType) &&
                                         (this.IntID == other.IntID)
                                        );
                            break;
                        }

                }
            }

            return (blnReturn);
        }
    }
}
