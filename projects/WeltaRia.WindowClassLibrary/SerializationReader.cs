/*
 * Reads window-class XML in which each value is the Value attribute of an element named after it,
 * with numbers parsed in the invariant culture. The typed readers all go through Text and return
 * the caller's fallback when the value is missing. ReadQuestion fills the fields that questions,
 * dimensions and mulls share. ReadDimension and ReadMull first find or create their object in the
 * given list, call ReadQuestion on it, and then read their own fields. Some fields fall back to
 * the object's current value, while others reset to a fixed default.
 */
using System;
using System.Globalization;
using System.Xml;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// Reads back the elements the window classes' GetSerialization methods write: each value stands in
    /// the Value attribute of an element named after it; an element left out keeps the default.
    /// </summary>
    internal static class SerializationReader
    {
        public static string Text(XmlNode node, string name)
        {
            XmlElement e = node[name];
            // An element without a Value attribute counts as missing, the same as an absent
            // element.
            return e == null || !e.HasAttribute("Value") ? null : e.GetAttribute("Value");
        }

        public static bool Bool(XmlNode node, string name, bool value)
        {
            string s = Text(node, name);
            // bool.Parse accepts True or False in any case; any other text throws instead of
            // falling back.
            return s == null ? value : bool.Parse(s);
        }

        public static int Int(XmlNode node, string name, int value)
        {
            string s = Text(node, name);
            return s == null ? value : int.Parse(s, CultureInfo.InvariantCulture);
        }

        public static float Float(XmlNode node, string name, float value)
        {
            string s = Text(node, name);
            return s == null ? value : float.Parse(s, CultureInfo.InvariantCulture);
        }

        public static Guid Id(XmlNode node, string name, Guid value)
        {
            string s = Text(node, name);
            // Unlike the other readers, an empty Value also falls back here, so an id written as
            // empty reads as the fallback.
            return string.IsNullOrEmpty(s) ? value : new Guid(s);
        }

        public static T Enum<T>(XmlNode node, string name, T value) where T : struct
        {
            string s = Text(node, name);
            // The enum is stored as its integer value; Enum.ToObject accepts any integer, whether
            // or not T names it.
            return s == null ? value : (T)System.Enum.ToObject(typeof(T), int.Parse(s, CultureInfo.InvariantCulture));
        }

        public static XmlNodeList Items(XmlNode node, string list, string item)
        {
            XmlElement e = node[list];
            // A missing list element gives a new document's empty child list, so callers can loop
            // without a null check.
            return e == null ? new XmlDocument().ChildNodes : e.SelectNodes(item);
        }

        /// <summary>Reads what every question, dimension and mull writes of its answer and state.</summary>
        public static void ReadQuestion(XmlNode node, Question q, AnsweredBy unanswered)
        {
            // The question's own value is kept only when the element is absent; an element present
            // without a Value attribute reads as true.
            q.ExcludeFromHash = node["excludefromhash"] != null ? Bool(node, "excludefromhash", true) : q.ExcludeFromHash;
            q.IncludeInAttributeDisplay = Bool(node, "IncludeInAttributeDisplay", false);
            q.CheckConsistency = Bool(node, "CheckConsistency", false);
            q.InconsistencyCheckLocked = Bool(node, "InconsistencyCheckLocked", false);
            q.StopType = Enum(node, "stoptype", q.StopType);
            // A missing answeredby takes the caller's unanswered value, not the question's current
            // one.
            q.AnsweredBy = Enum(node, "answeredby", unanswered);
            q.CommonLocked = Enum(node, "commonlocked", q.CommonLocked);
            q.CommonLogicValue = Enum(node, "commonlogicvalue", q.CommonLogicValue);
            q.Locked = Bool(node, "locked", false);
            q.SyncWhenStacking = Bool(node, "syncwhenstacking", true);
            q.ShowInDEC = Bool(node, "showindec", true);
            q.DisplayName = Text(node, "displayname") ?? q.DisplayName;
            q.BackendName = Text(node, "backendname") ?? q.BackendName;
            q.Visible = Bool(node, "visible", true);
            q.CurrentFloatValue = Float(node, "currentfloatvalue", q.CurrentFloatValue);
            q.CurrentStringValue = Text(node, "currentstringvalue") ?? q.CurrentStringValue;
            q.DeletesGlass = Bool(node, "deleteglass", false);
            q.CompareValueTolerance = Float(node, "CompareValueTolerance", 0.0001f);
            Guid answerID = Id(node, "currentanswerid", Guid.Empty);
            if (answerID == Guid.Empty)
            {
                q.CurrentAnswer = null;
                return;
            }
            // An ID not found among the question's answers still becomes the current answer. A new
            // Answer is built from the saved names (answername first, then
            // CurrentAnswerDisplayName), and it is not added to q.Answers.
            Answer answer = q.Answers.Find(a => a.ID == answerID);
            if (answer == null)
            {
                answer = new Answer { ID = answerID };
                answer.DisplayName = Text(node, "answername") ?? Text(node, "CurrentAnswerDisplayName");
                answer.BackendName = Text(node, "CurrentAnswerBackendName");
            }
            q.CurrentAnswer = answer;
        }

        /// <summary>Reads a dimension element into the list's dimension of that ID, adding one when the list has none.</summary>
        public static Dimension ReadDimension(XmlNode node, DimensionList dimensions, AnsweredBy unanswered)
        {
            Guid id = Id(node, "id", Guid.Empty);
            // A missing id reads as Guid.Empty, which matches a dimension whose ID is empty; if
            // there is none, a dimension with that empty ID is added.
            Dimension d = dimensions.Find(x => x.DimensionID == id);
            if (d == null)
            {
                d = new Dimension { DimensionID = id };
                dimensions.Add(d);
            }
            ReadQuestion(node, d, unanswered);
            d.Value = Float(node, "value", d.Value);
            d.MeasurementKind = Enum(node, "measurementkind", d.MeasurementKind);
            d.ShowAlternateUOM = Bool(node, "ShowAlternateUOM", false);
            return d;
        }

        /// <summary>Reads a mull element into the list's mull of that ID, adding one when the list has none.</summary>
        public static Mull ReadMull(XmlNode node, MullList mulls, AnsweredBy unanswered)
        {
            Guid id = Id(node, "mullid", Guid.Empty);
            // An empty or missing mullid never matches, so each such element adds a new mull with
            // a newly generated ID. Reading the same element twice therefore gives two mulls.
            Mull m = id == Guid.Empty ? null : mulls.Find(x => x.MullID == id);
            if (m == null)
            {
                m = new Mull { MullID = id == Guid.Empty ? Guid.NewGuid() : id };
                mulls.Add(m);
            }
            ReadQuestion(node, m, unanswered);
            m.WSID = Int(node, "wsid", m.WSID);
            m.MullValueAnsweredBy = Enum(node, "mullvalueansweredby", unanswered);
            m.MullTypeAnsweredBy = Enum(node, "mulltypeansweredby", unanswered);
            m.MullOptionAnsweredBy = Enum(node, "mulloptionansweredby", unanswered);
            m.MullMirrorAnsweredBy = Enum(node, "mullmirroransweredby", unanswered);
            m.VisualIndicator = Text(node, "visualindicator") ?? m.VisualIndicator;
            // Orientation and the start point reset to NONE_SET and 0 when missing, while Value,
            // Height and Width keep the mull's current values.
            m.Orientation = Enum(node, "mullorientation", MullOrientations.NONE_SET);
            m.MullType = Enum(node, "mulltype", m.MullType);
            m.Value = Float(node, "value", m.Value);
            m.StartX = Float(node, "startx", 0f);
            m.StartY = Float(node, "starty", 0f);
            m.Height = Float(node, "height", m.Height);
            m.Width = Float(node, "width", m.Width);
            // MullCustomAnswer is stored as an integer, and any nonzero value means true.
            m.MullCustomAnswer = Int(node, "MullCustomAnswer", 0) != 0;
            m.IsCustom = Bool(node, "customvalue", m.IsCustom);
            return m;
        }

        public static GridPositionList ReadGridPositions(XmlNode node)
        {
            GridPositionList positions = new GridPositionList();
            // Each gridposition child of gridpositions becomes one position, with a missing row or
            // col read as 0; a missing list gives an empty result.
            foreach (XmlNode p in Items(node, "gridpositions", "gridposition"))
                positions.Add(new GridPosition(Int(p, "row", 0), Int(p, "col", 0)));
            return positions;
        }
    }
}
