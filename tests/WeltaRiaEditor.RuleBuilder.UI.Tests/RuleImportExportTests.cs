/*
 * Checks that RuleImportExportManager writes a detail-drawing rule list to an XML file while
 * holding rule locks and releasing them afterwards, and that it refuses the export when a lock is
 * not granted. A RealProxy implements IEditorDataAccess by answering each method by name with
 * fixed data and recording every method name it is asked for. Manager loads the rules through that
 * proxy and builds the manager over the loaded top-level nodes. Each test then calls ExportRules
 * and checks the returned failure text, the file and the recorded calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Xml.Linq;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class RuleImportExportTests
    {
        /// <summary>The editor's data access for a detail drawing rule list (7) holding rule 11: the locks are granted or refused; each call is kept.</summary>
        private class DrawingRuleListDataAccess : RealProxy
        {
            /// <summary>
            /// Method names in call order with duplicates kept, so a test can count AddLock calls
            /// against RemoveLock calls.
            /// </summary>
            public readonly List<string> Calls = new List<string>();
            /// <summary>
            /// Copied into Succeeded of every AddLock answer, so setting it false makes every lock
            /// request fail.
            /// </summary>
            public bool GrantLocks = true;

            public DrawingRuleListDataAccess() : base(typeof(IEditorDataAccess)) { }

            /// <summary>
            /// Any method not named in the switch is answered with null.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Calls.Add(call.MethodName);
                object result = null;
                switch (call.MethodName)
                {
                    // Matches the rule list ID 7 that Manager passes to the manager.
                    case "GetRuleListID": result = 7; break;
                    case "GetRulesFromRuleOrRuleList":
                        // A single top-level rule (ParentID -1) with ID 11, so the loaded list
                        // holds just that rule.
                        result = new RuleDefinitionList { new RuleDefinition { RuleID = 11, ParentID = -1, RuleOrder = 1, Description = "Show the sill detail", RuleType = SimpleRuleTypes.DetailDrawing } };
                        break;
                    case "GetRuleListDetails": result = new RuleListDetails { RuleListID = 7, RuleType = SimpleRuleTypes.DetailDrawing }; break;
                    case "GetRuleSupportRecords": result = new RuleSupportRecords(); break;
                    case "GetFullRule":
                        // The cast below assumes a blank detail-drawing rule carries a
                        // DetailDrawingDrawingRuleAction. The drawing named Sill is what the
                        // export test later looks for in the written XML.
                        var rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.DetailDrawing);
                        rule.RuleID = 11;
                        rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Unit, AndedRules = new SimpleRuleList(), OrRules = new SimpleRuleList() };
                        ((DetailDrawingDrawingRuleAction)rule.ActionInformation).DetailDrawing = new DetailDrawing { ID = 4, Name = "Sill" };
                        result = rule;
                        break;
                    // When GrantLocks is false, the refusal names another user as the lock holder.
                    case "AddLock": result = new LockResult { Succeeded = GrantLocks, ID = 1, UserName = "another user" }; break;
                    case "RemoveLock": case "CheckRuleUpToDate": result = true; break;
                }
                // The call's own arguments are echoed back as its out arguments.
                return new ReturnMessage(result, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// The rule type is set before loading so the load works on detail-drawing rules, and nodes
        /// receives a copy of the loaded top-level nodes.
        /// </summary>
        private static RuleImportExportManager Manager(DrawingRuleListDataAccess dataAccess, out List<ARuleNode> nodes)
        {
            var editorDataAccess = (IEditorDataAccess)dataAccess.GetTransparentProxy();
            var rules = new RVPKRuleCollection(editorDataAccess);
            rules.PrimaryRuleTypeID = (int)SimpleRuleTypes.DetailDrawing;
            rules.LoadRulesAndGroupsFromDBNoUI();
            nodes = rules.GroupedRules.ToList();
            // Uses list ID 7, the same ID the proxy reports, and a new Guid on every call.
            return new RuleImportExportManager(rules, 7, null, Guid.NewGuid(), "tester", editorDataAccess, null);
        }

        [Fact]
        public void ADetailDrawingRuleIsExportedToAFileUnderItsLocksWhichAreReleased()
        {
            var dataAccess = new DrawingRuleListDataAccess();
            List<ARuleNode> nodes;
            var manager = Manager(dataAccess, out nodes);
            // The path lies inside a new GUID-named folder, so the export has to create that
            // folder and no file from an earlier run can satisfy the asserts.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "rules.xml");

            string failure = manager.ExportRules(nodes, file);

            // A null result means success; any failure text becomes the assertion message.
            Assert.True(failure == null, failure);
            // The default name is expected to come from the one rule's ID, 11.
            Assert.Equal("Rule11", RuleImportExportManager.GetDefaultExportFileName(nodes));

            string xml = File.ReadAllText(file);
            Assert.Contains("Sill", xml);
            // Every lock taken must be released.
            Assert.Equal(dataAccess.Calls.Count(c => c == "AddLock"), dataAccess.Calls.Count(c => c == "RemoveLock"));
            Assert.True(dataAccess.Calls.Count(c => c == "AddLock") >= 2);
        }

        [Fact]
        public void AnExportIsRefusedWhenTheRuleIsLockedByAnotherUser()
        {
            // Every lock request is refused.
            var dataAccess = new DrawingRuleListDataAccess { GrantLocks = false };
            List<ARuleNode> nodes;
            var manager = Manager(dataAccess, out nodes);
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "rules.xml");

            string failure = manager.ExportRules(nodes, file);

            Assert.NotNull(failure);
            Assert.False(File.Exists(file));
            // The full rule is never fetched, so the lock refusal stops the export before any rule
            // content is read.
            Assert.DoesNotContain("GetFullRule", dataAccess.Calls);
        }
    }
}
