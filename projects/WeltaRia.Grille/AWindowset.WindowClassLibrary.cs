/*
 * Declares the window set's virtual hooks for vertical mulls, facing, stacking and grid settings,
 * and its text. In this base class the mull setters change nothing and every serialization gives
 * an empty string, so real results come only from a subclass that overrides them.
 */
using System;
using System.Xml;
using TormeVex;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    /// <summary>The window set's mulling and serialization members that WeltaRia.WindowClassLibrary's Windowset overrides.</summary>
    public partial class AWindowset
    {
        /// <summary>
        /// The four overloads take a mull ID and type, and sometimes a value or answer and a mirror
        /// flag; none of them changes any mull here.
        /// </summary>
        public virtual void SetVerticalMull(Guid MullID, float Value, MullTypes MullType, bool Mirror)
        {
        }

        public virtual void SetVerticalMull(Guid MullID, Answer answer, MullTypes MullType, bool Mirror)
        {
        }

        public virtual void SetVerticalMull(Guid MullID, MullTypes MullType)
        {
        }

        public virtual void SetVerticalMull(Guid MullID, MullTypes MullType, bool Mirror)
        {
        }

        /// <summary>
        /// Facing and who answered it are stored together, and the result is always true.
        /// </summary>
        public virtual bool SetFacingAndFacingAnsweredBy(FacingTypes facingType, AnsweredBy answeredBy)
        {
            Facing = facingType;
            FacingAnsweredBy = answeredBy;
            return true;
        }

        public virtual bool CenterStacked { get; set; }

        public virtual Range StackRange { get; set; }

        public virtual bool ShowStartXInDec { get; set; }

        public virtual bool ShowStartYInDec { get; set; }

        public virtual StackingTypes StackingType { get; set; }

        public virtual GridPositionList GridPositions { get; set; }

        /// <summary>
        /// CalculateWindowSetStandardHashCode hashes the group ID joined with this text, so with
        /// this empty base every set in one group hashes alike.
        /// </summary>
        public virtual string GetStandardSerialization()
        {
            return string.Empty;
        }

        public virtual string GetSerialization(bool forHashCode)
        {
            return string.Empty;
        }

        public virtual string GetSerialization(bool forHashCode, bool UseBoneyardMatching, int iMatchingLevel, bool BoneyardIncludeMulls)
        {
            return string.Empty;
        }

        public virtual string GetSerialization(PKSerializationParams SerParams)
        {
            return string.Empty;
        }

        public virtual void GetSerialization(PKSerializationParams SerParams, XmlWriter myXmlTextWriter)
        {
        }
    }
}
