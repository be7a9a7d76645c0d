/*
 * Tests how AddFormBusinessLogic handles quick codes, favorites and product tree images, using a
 * data access built from a RealProxy over IAppDataAccess. The proxy returns real data for four
 * members and defaults for all others. Logic() wraps that proxy in MultiBrandDataAccess, and each
 * test gets a fresh instance. A normal quick code goes through three calls in order:
 * PerformQuickCode classifies it, ApplyLayoutQuestionsForNormalQuickCode loads and answers its
 * window set, and ApplyQuickCode puts that set into the group. The other tests check the refusal
 * paths and the order in which a tree node lists its images.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TormeVex;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The quick codes, favorites and product tree images the configuration session (WeltaRia.BusinessLogic) takes from the add form logic.</summary>
    public class AddFormBusinessLogicQuickCodeTests
    {
        /// <summary>Brand 3's data access: window set 5 (two or three wide), the window set images of tree node 9.</summary>
        private class BrandThree : RealProxy
        {
            /// <summary>
            /// Passing IAppDataAccess lets GetTransparentProxy be cast to that interface, and every
            /// call made through it arrives in Invoke.
            /// </summary>
            public BrandThree() : base(typeof(IAppDataAccess))
            {
            }

            /// <summary>
            /// Each call is answered by its method name alone, and property reads arrive as their
            /// get_ accessor names. Arguments are read only where a case needs them.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                object value = null;
                switch (call.MethodName)
                {
                    case "get_CurrentBrandID":
                        value = 3;
                        break;
                    case "GetWindowSet":
                        // Only window set 5 exists. Any other ID gets null, which is why the
                        // refusal test's WSID 6 is refused.
                        value = (int)call.Args[0] == 5 ? WindowSetFive() : null;
                        break;
                    case "GetWindowSetImages":
                        // Tree node 9 gets one image, for brand 3's window set 5. Every other node
                        // gets an empty list rather than null.
                        value = (int)call.Args[0] == 9 ? new WindowSetImagesList { new WindowSetImages { BrandID = 3, WindowSetID = 5 } } : new WindowSetImagesList();
                        break;
                    default:
                        // Every other member returns its return type's default:
                        // Activator.CreateInstance gives zero or false for value types, and
                        // reference and void members get null.
                        var type = ((MethodInfo)call.MethodBase).ReturnType;
                        value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                        break;
                }
                // No out arguments are returned (null with count 0), so members with out or ref
                // parameters cannot be served by this proxy.
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }

            /// <summary>
            /// A new set with new Guids is built on every call, so answering its question in one
            /// test cannot leak into another. Its number-wide question offers 2 and 3, and a code
            /// asking for 4 matches neither.
            /// </summary>
            private static Windowset WindowSetFive()
            {
                var set = new Windowset { WSID = 5 };
                var numberWide = new Question { LayoutQuestionType = LayoutQuestionTypes.NumberWide, QuestionID = Guid.NewGuid() };
                numberWide.Answers.Add(new Answer { ID = Guid.NewGuid(), FloatValue = 2 });
                numberWide.Answers.Add(new Answer { ID = Guid.NewGuid(), FloatValue = 3 });
                set.LayoutQuestions.Add(numberWide);
                return set;
            }
        }

        private static AddFormBusinessLogic Logic()
        {
            // A new proxy and logic per call means no cached window set or answer survives between
            // tests.
            return new AddFormBusinessLogic(new MultiBrandDataAccess((IAppDataAccess)new BrandThree().GetTransparentProxy()), null, true);
        }

        [Fact]
        public void ANormalQuickCodeAddsItsWindowSetAnsweredAsWideAsTheCodeSays()
        {
            var logic = Logic();
            // Brand 3 and WSID 5 match what the proxy serves, and NumberWide 3 equals the
            // FloatValue of the second answer.
            var code = new QuickCode { BrandID = 3, WSID = 5, NumberWide = 3, QuickCodeType = QuickCodeTypes.QuickCode };
            AWindowGroup group = new WindowGroup();

            // The group is passed by ref because the logic may replace it. The replaced out value
            // is checked below.
            Assert.Equal(PerformQuickCodeResult.NormalQuickCode, logic.PerformQuickCode(code, ref group, out var replaced));
            var windowset = logic.ApplyLayoutQuestionsForNormalQuickCode(code, out var standards);
            logic.ApplyQuickCode(code, ref group, windowset, out var newGroup);

            Assert.False(replaced);
            Assert.False(newGroup);
            var numberWide = windowset.LayoutQuestions[0];
            // The answer whose FloatValue equals the code's NumberWide is chosen: 3 selects the
            // second answer, and it is recorded as answered by Standard.
            Assert.Equal(3f, numberWide.CurrentAnswer.FloatValue);
            Assert.Equal(AnsweredBy.Standard, numberWide.AnsweredBy);
            // The group holds exactly the instance returned by
            // ApplyLayoutQuestionsForNormalQuickCode, not a copy.
            Assert.Equal(new AWindowset[] { windowset }, group.WindowSets);
            Assert.Empty(standards);
        }

        [Fact]
        public void CodesAndFavoritesTheBrandCannotMakeAreRefused()
        {
            var logic = Logic();
            AWindowGroup group = new WindowGroup();

            // Brand 4 is refused even though window set 5 exists, because the proxy reports 3 as
            // the current brand. WSID 6 is refused because GetWindowSet returns null for it.
            Assert.Equal(PerformQuickCodeResult.InvalidQuickCode, logic.PerformQuickCode(new QuickCode { BrandID = 4, WSID = 5 }, ref group, out _));
            Assert.Equal(PerformQuickCodeResult.InvalidQuickCode, logic.PerformQuickCode(new QuickCode { BrandID = 3, WSID = 6 }, ref group, out _));
            // NumberWide 4 matches neither answer, 2 nor 3, so no window set is produced.
            Assert.Null(logic.ApplyLayoutQuestionsForNormalQuickCode(new QuickCode { BrandID = 3, WSID = 5, NumberWide = 4 }, out _));
            Assert.Null(logic.RetrieveChosenWindowsetObject(5, 4, group, false, false));
            var message = string.Empty;
            // A favorite that carries only its brand makes the conversion return true, which this
            // test counts among the refusals. The message is passed by ref so the logic can write
            // into it.
            Assert.True(logic.ConvertMyFavoriteToWindowGroup(new Favorite { BrandID = 3 }, ref group, ref message, null));
        }

        [Fact]
        public void ATreeNodeOffersItsBrandsWindowSetsThenTheQuickCodesPlacedOnIt()
        {
            // An empty tree node list is enough here, because the images come from the proxy and
            // from the quick code list.
            var tree = ProductTreeInfo.CreateForMainConfiguratorDecMode(new TreeNodeList(), null);
            var onNode = new QuickCode { BrandID = 3, TreeID = 9 };
            var elsewhere = new QuickCode { BrandID = 3, TreeID = 8 };

            // Both codes belong to brand 3, but only the first sits on node 9. The one on node 8
            // must be filtered out.
            var images = Logic().GetProductTreeImagesForTreeNode(new TreeNodeData { BrandID = 3, ID = 9 }, tree, new List<QuickCode> { onNode, elsewhere }).ToList();

            // Window set images come first, followed by quick codes whose TreeID matches the
            // node's ID.
            Assert.Equal(new[] { ProductTreeImageType.WindowSet, ProductTreeImageType.Quickcode }, images.Select(i => i.Type).ToArray());
            Assert.Equal(5, ((WindowSetImages)images[0]).WindowSetID);
            // The tree entry wraps the same QuickCode instance that was passed in.
            Assert.Same(onNode, ((QuickCodeInTree)images[1]).QuickCode);
        }
    }
}
