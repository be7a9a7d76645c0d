/*
 * Checks the database-info key type in three ways: equality and hashing, the XML that
 * GetSerialization writes, and how ProcessSerialization merges a parsed node into a version
 * container. Xml writes one info to a string and Node parses it back, so each test reads the
 * result as attributes. The info type decides which ID and output-text attributes are written. The
 * container's context decides whether a new entry is added or an existing one is filled.
 */
using System;
using System.Text;
using System.Xml;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.WebCommon.Tests
{
    public class BrandedParadigmPlusDatabaseInfoTests
    {
        /// <summary>
        /// forOutput goes straight to GetSerialization; the window case below shows that false
        /// leaves out the question-group text.
        /// </summary>
        private static string Xml(BrandedParadigmPlusDatabaseInfo info, bool forOutput)
        {
            StringBuilder sb = new StringBuilder();
            // Disposing the writer at the end of the using flushes it into sb before sb is read.
            using (XmlWriter w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true }))
                info.GetSerialization(w, forOutput);
            return sb.ToString();
        }

        private static XmlNode Node(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.DocumentElement;
        }

        [Fact]
        public void EqualityAndHashUseOnlyTheKeyFieldsOfTheType()
        {
            Guid q = Guid.NewGuid(), a = Guid.NewGuid();
            BrandedParadigmPlusDatabaseInfo x = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WindowQnA, q, a);
            BrandedParadigmPlusDatabaseInfo y = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WindowQnA, q, a);
            // Output text and IntID differ between x and y, yet equality and hash must match, so
            // neither field may take part in either.
            y.AnswerOutput = "other text";
            y.IntID = 9;
            Assert.Equal(x, y);
            Assert.Equal(x.GetHashCode(), y.GetHashCode());

            // Changing the type, the answer GUID or the first integer key each breaks equality on
            // its own.
            Assert.NotEqual(x, new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WrappingQnA, q, a));
            Assert.NotEqual(x, new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WindowQnA, q, Guid.Empty));
            Assert.NotEqual(new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.Template, 1, 5),
                            new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.Template, 2, 5));

            // A default-constructed info does not equal even itself, so lookups that rely on
            // Equals will never match it.
            BrandedParadigmPlusDatabaseInfo none = new BrandedParadigmPlusDatabaseInfo();
            Assert.False(none.Equals(none));
        }

        [Fact]
        public void SerializationWritesTheTypesKeysAndOutputTextWhereItBelongs()
        {
            Guid q = Guid.NewGuid(), a = Guid.NewGuid();
            // For GrilleAppQnA, only the question ID and question text are written; the empty
            // answer, the group text and the answer text are all left out.
            BrandedParadigmPlusDatabaseInfo qna = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.GrilleAppQnA, q, Guid.Empty);
            qna.QuestionGroupOutput = "Group";
            qna.QuestionOutput = "Question";
            qna.AnswerOutput = "Answer";
            XmlNode n = Node(Xml(qna, true));
            Assert.Equal(q.ToString(), n.Attributes["QuestionID"].Value);
            Assert.Null(n.Attributes["AnswerID"]);
            Assert.Null(n.Attributes["QG"]);
            Assert.Equal("Question", n.Attributes["Q"].Value);
            Assert.Null(n.Attributes["A"]);

            // WindowQnA writes the group and answer text when forOutput is true; with false the
            // group text is dropped.
            BrandedParadigmPlusDatabaseInfo window = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WindowQnA, q, a);
            window.QuestionGroupOutput = "Group";
            window.AnswerOutput = "Answer";
            n = Node(Xml(window, true));
            Assert.Equal("Group", n.Attributes["QG"].Value);
            Assert.Equal("Answer", n.Attributes["A"].Value);
            Assert.Null(Node(Xml(window, false)).Attributes["QG"]);

            // MullValues takes one GUID, which is written as AnswerID, and its question text is
            // not written.
            BrandedParadigmPlusDatabaseInfo mull = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.MullValues, a);
            mull.QuestionOutput = "Question";
            n = Node(Xml(mull, true));
            Assert.Equal(a.ToString(), n.Attributes["AnswerID"].Value);
            Assert.Null(n.Attributes["Q"]);
        }

        [Fact]
        public void ProcessSerialization_AddsInTheWebServiceAndFillsTheLocalEntryOtherwise()
        {
            Guid q = Guid.NewGuid(), a = Guid.NewGuid();
            BrandedParadigmPlusDatabaseInfo sent = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WindowQnA, q, a);
            sent.QuestionGroupOutput = "G";
            sent.QuestionOutput = "Q";
            sent.AnswerOutput = "A";
            XmlNode node = Node(Xml(sent, true));

            // In the WebService context the node becomes a new flat entry equal by key to the sent
            // one, but its AnswerOutput stays null.
            BrandParadigmPlusVersionDatabaseInfo web = new BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionDatabaseInfoContext.WebService);
            BrandedParadigmPlusDatabaseInfo.ProcessSerialization(node, web);
            Assert.Single(web.DatabaseInfosFlat);
            Assert.Equal(sent, web.DatabaseInfosFlat[0]);
            Assert.Null(web.DatabaseInfosFlat[0].AnswerOutput);

            // In the AllTablesLocal context, an entry already keyed by the same type and GUIDs
            // receives all three output texts, and no flat entry is added.
            BrandParadigmPlusVersionDatabaseInfo local = new BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal);
            BrandedParadigmPlusDatabaseInfo mine = new BrandedParadigmPlusDatabaseInfo(BrandedParadigmPlusDatabaseInfoType.WindowQnA, q, a);
            // The dictionary maps the info to itself, so the update made through the stored value
            // shows on mine.
            local.DatabaseInfos[mine] = mine;
            BrandedParadigmPlusDatabaseInfo.ProcessSerialization(node, local);
            Assert.Equal("G", mine.QuestionGroupOutput);
            Assert.Equal("Q", mine.QuestionOutput);
            Assert.Equal("A", mine.AnswerOutput);
            Assert.Empty(local.DatabaseInfosFlat);
        }
    }
}
