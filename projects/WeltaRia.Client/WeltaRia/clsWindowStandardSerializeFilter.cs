using TormeVex;
using System;

namespace WeltaRia
{
    /// <summary>
    /// Utility Class to support data access in the configurator
    /// </summary>
    public class clsWindowStandardSerializeFilter
    {
        //attributes
        #region Attributes
        AWindow m_oW;
        System.Collections.ArrayList m_oAL;
        /// <summary>
        /// if true the Filter method will not remove any dimensions from the window object 
        /// </summary>
        bool m_bKeepAllDimensions;
        /// <summary>
        /// IDs of the questions, dimensions and grille questions to keep. Filter removes from the
        /// window everything whose ID is not listed here and marks the kept items
        /// AnsweredBy.Standard.
        /// </summary>
        StandardGroupQuestions m_StandardGroupQuestions;
        #endregion

        #region Methods

        /// <summary>
        /// constructor. 
        /// </summary>
        /// <param name="oW">AWindow to be filtered</param>
        /// <param name="oAL">not used</param>
        /// <param name="standardGroupQuestions">this is the list of questions, dimensions, and answers tied to standard selections</param>
        public clsWindowStandardSerializeFilter(AWindow oW, System.Collections.ArrayList oAL, StandardGroupQuestions standardGroupQuestions)
        {
            m_oW = oW;
            m_oAL = oAL;
            m_StandardGroupQuestions = standardGroupQuestions;
            // This overload always filters dimensions.
            m_bKeepAllDimensions = false;
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="oW">AWindow to be filtered</param>
        /// <param name="oAL">not used</param>
        /// <param name="KeepAllDimensions">if true, the Filter method will not remove any dimensions from the window object </param>
        /// <param name="standardGroupQuestions">this is the list of questions, dimensions, and answers tied to standard selections</param>
        public clsWindowStandardSerializeFilter(AWindow oW, System.Collections.ArrayList oAL, bool KeepAllDimensions, StandardGroupQuestions standardGroupQuestions)
        {
            m_oW = oW;
            m_oAL = oAL;
            m_bKeepAllDimensions = KeepAllDimensions;
            m_StandardGroupQuestions = standardGroupQuestions;
        }

        /// <summary>
        /// This method iterates trough the window object.  It removes any dimenions, questions, etc that AreNot part of the standard selections
        /// </summary>
        public void Filter()
        {
            // Filter changes the window passed in. IDs are collected first and removed in a second
            // pass, because removing from a collection inside its own foreach throws
            // InvalidOperationException.
            System.Collections.ArrayList dimsToRemove = new System.Collections.ArrayList();
            System.Collections.ArrayList questionsToRemove = new System.Collections.ArrayList();

            //remove all of the dimension stuff
            if (m_bKeepAllDimensions == false)
            {
                foreach (Dimension dim in m_oW.Dimensions)
                {
                    // Answer lists are cleared on every dimension, kept or not.
                    dim.Answers.Clear();  //remove all possible answers

                    if (m_StandardGroupQuestions.Dimensions.Contains(dim.DimensionID))
                    {
                        dim.AnsweredBy = AnsweredBy.Standard;
                    }
                    else
                    {
                        dimsToRemove.Add(dim.DimensionID);
                    }
                }

                //finally have to iterate and remove the dims
                foreach (Guid gID in dimsToRemove)
                {
                    RemoveMeDimension(m_oW, gID);
                }
            }

            //remove all of the question stuff
            foreach (QuestionGroup oQG in m_oW.QuestionGroups)
            {
                foreach (Question oQ in oQG.Questions)
                {
                    if (m_StandardGroupQuestions.Questions.Contains(oQ.QuestionID))
                    {
                        oQ.AnsweredBy = AnsweredBy.Standard;
                    }
                    else
                    {
                        questionsToRemove.Add(oQ.QuestionID);
                    }
                }
            }

            foreach (Guid gID in questionsToRemove)
            {
                RemoveMeQuestion(m_oW, gID);
            }

            // Only the first standard grille-app entry whose ID equals the window's GAI is
            // applied. With no match, the grille-app questions are left as they are, neither
            // marked nor removed.
            if (m_oW.Grilleapp != null)
            {
                questionsToRemove = new System.Collections.ArrayList();
                foreach (StandardGrilleQuestion sgq in m_StandardGroupQuestions.GrilleAppQuestions)
                {
                    if (sgq.ID == m_oW.Grilleapp.GAI)
                    {
                        foreach (Question oQ in m_oW.Grilleapp.Questions)
                        {
                            if (sgq.Questions.Contains(oQ.QuestionID))
                            {
                                oQ.AnsweredBy = AnsweredBy.Standard;
                            }
                            else
                            {
                                questionsToRemove.Add(oQ.QuestionID);
                            }
                        }
                        foreach (Guid gID in questionsToRemove)
                        {
                            RemoveMeGrilleAppQuestion(m_oW, gID);
                        }
                        break;
                    }
                }
            }

            // Same rule for the grille pattern, matched on GPI. The trimmed pattern is what the
            // glass loop below compares against.
            if (m_oW.Grillepattern != null)
            {
                foreach (StandardGrilleQuestion sgq in m_StandardGroupQuestions.GrillePatternQuestions)
                {
                    if (sgq.ID == m_oW.Grillepattern.GPI)
                    {
                        questionsToRemove = new System.Collections.ArrayList();
                        foreach (Question oQ in m_oW.Grillepattern.Questions)
                        {
                            if (sgq.Questions.Contains(oQ.QuestionID))
                            {
                                oQ.AnsweredBy = AnsweredBy.Standard;
                            }
                            else
                            {
                                questionsToRemove.Add(oQ.QuestionID);
                            }
                        }
                        foreach (Guid gID in questionsToRemove)
                        {
                            RemoveMeGrillePatternQuestion(m_oW, gID);
                        }
                        break;
                    }
                }
            }

            // Runs after the grille pattern is trimmed, so a glass question is kept only when its
            // BackendName matches a question still left in the pattern.
            foreach (Glass g in m_oW.glass)
            {
                //this may seem unnecessary. But the later serialization of the object graph was auto serializing these to empty and we only really need to know what grille pattern was picked. 
                //Empty the glassOrderList String variable to clear answers aka DOSegments and GlassSegments and Offset
                g.DOSegments.Clear();
                g.GlassSegments.Clear();
                g.Offsets.Clear();


                //remove glazing option questions
                if (m_oW.Grillepattern != null)
                {
                    questionsToRemove = new System.Collections.ArrayList();
                    foreach (Question oQ in g.Questions)
                    {
                        bool bFound = false;
                        foreach (Question oGPQ in m_oW.Grillepattern.Questions)
                        {
                            if (oQ.BackendName == oGPQ.BackendName)
                            {
                                oQ.AnsweredBy = AnsweredBy.Standard;
                                bFound = true;
                                break;
                            }
                        }
                        if (bFound == false)
                        {
                            questionsToRemove.Add(oQ.QuestionID);
                        }
                    }
                    foreach (Guid gID in questionsToRemove)
                    {
                        RemoveGlassQuestion(g, gID);
                    }
                }
            }


            //now questions
            questionsToRemove = new System.Collections.ArrayList();
            foreach (QuestionGroup oQG in m_oW.ParentWrapping.QuestionGroups)
            {
                foreach (Question oQ in oQG.Questions)
                {
                    if (m_StandardGroupQuestions.WrapQuestions.Contains(oQ.QuestionID))
                    {
                        oQ.AnsweredBy = AnsweredBy.Standard;
                    }
                    else
                    {
                        questionsToRemove.Add(oQ.QuestionID);
                    }
                }
            }

            foreach (Guid gID in questionsToRemove)
            {
                RemoveMeWrapQuestion(m_oW.ParentWrapping, gID);
            }

            // Sub-units are filtered only after the root window, its glass and its wrapping are
            // done.
            if (m_oW.SubUnits != null && m_oW.SubUnits.Count > 0)
            {
                foreach (AWindow oWindow in m_oW.SubUnits)
                {
                    FilterSubUnits(oWindow);
                }
            }
        }

        /// <summary>
        /// This method recursively serializes the sub units like it does for the root window. 
        /// </summary>
        /// <param name="oWindow">SubUnit AWindow object</param>
        private void FilterSubUnits(AWindow oWindow)
        {
            // Sub-units get only dimension and window-question filtering, with the same keep-lists
            // as the root. Grille, glass and wrapping are handled only on the root. The recursion
            // reaches every SubUnits level.
            System.Collections.ArrayList dimsToRemove = new System.Collections.ArrayList();
            System.Collections.ArrayList questionsToRemove = new System.Collections.ArrayList();

            if (m_bKeepAllDimensions == false)
            {
                foreach (Dimension dim in oWindow.Dimensions)
                {
                    dim.Answers.Clear();  //remove all possible answers

                    if (m_StandardGroupQuestions.Dimensions.Contains(dim.DimensionID))
                    {
                        dim.AnsweredBy = AnsweredBy.Standard;
                    }
                    else
                    {
                        dimsToRemove.Add(dim.DimensionID);
                    }
                }

                //finally have to iterate and remove the dims
                foreach (Guid gID in dimsToRemove)
                {
                    RemoveMeDimension(oWindow, gID);
                }
            }

            //remove all of the question stuff
            foreach (QuestionGroup oQG in oWindow.QuestionGroups)
            {
                foreach (Question oQ in oQG.Questions)
                {
                    if (m_StandardGroupQuestions.Questions.Contains(oQ.QuestionID))
                    {
                        oQ.AnsweredBy = AnsweredBy.Standard;
                    }
                    else
                    {
                        questionsToRemove.Add(oQ.QuestionID);
                    }
                }
            }

            foreach (Guid gID in questionsToRemove)
            {
                RemoveMeQuestion(oWindow, gID);
            }

            if (oWindow.SubUnits != null && oWindow.SubUnits.Count > 0)
            {
                foreach (AWindow oWindow2 in oWindow.SubUnits)
                {
                    FilterSubUnits(oWindow2);
                }
            }
        }

        /// <summary>
        /// This one removes wrap questions
        /// </summary>
        /// <param name="wrap">the wrap object to be removed from</param>
        /// <param name="gID">the quesiton to be removed</param>
        private void RemoveMeWrapQuestion(AVSAWrapping wrap, Guid gID)
        {
            // The return right after Remove means the changed collection is never enumerated
            // again; without it the next step of the foreach would throw. Only the first question
            // with this ID is removed.
            foreach (QuestionGroup oQG in wrap.QuestionGroups)
            {
                foreach (Question oQ in oQG.Questions)
                {
                    if (oQ.QuestionID == gID)
                    {
                        oQG.Questions.Remove(oQ);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// this one removes window questions. not called if KeepAllDimensions
        /// </summary>
        /// <param name="oW">the window to be removed from</param>
        /// <param name="gID">the questionID to be removed</param>
        private void RemoveMeQuestion(AWindow oW, Guid gID)
        {
            // Called from Filter whether or not dimensions are kept. Uses the same
            // return-after-Remove pattern.
            foreach (QuestionGroup oQG in oW.QuestionGroups)
            {
                foreach (Question oQ in oQG.Questions)
                {
                    if (oQ.QuestionID == gID)
                    {
                        oQG.Questions.Remove(oQ);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// This is unique to glass.
        /// </summary>
        /// <param name="g">the glass object</param>
        /// <param name="gID">the questionID to remove</param>
        private void RemoveGlassQuestion(Glass g, Guid gID)
        {
            // Same return-after-Remove pattern; glass questions sit in a flat list, not in groups.
            foreach (Question oQ in g.Questions)
            {
                if (oQ.QuestionID == gID)
                {
                    g.Questions.Remove(oQ);
                    return;
                }
            }
        }

        /// <summary>
        /// This is unique to grilllApp
        /// </summary>
        /// <param name="oW">the window to be removed from</param>
        /// <param name="gID">the questionID to remove</param>
        private void RemoveMeGrilleAppQuestion(AWindow oW, Guid gID)
        {
            // Grilleapp must be set; Filter only calls this inside its Grilleapp check.
            foreach (Question oQ in oW.Grilleapp.Questions)
            {
                if (oQ.QuestionID == gID)
                {
                    oW.Grilleapp.Questions.Remove(oQ);
                    return;
                }
            }
        }

        /// <summary>
        /// This is unique to grillePattern
        /// </summary>
        /// <param name="oW">window to be removed from</param>
        /// <param name="gID">questionID to be removed</param>
        private void RemoveMeGrillePatternQuestion(AWindow oW, Guid gID)
        {
            // Grillepattern must be set; Filter only calls this inside its Grillepattern check.
            foreach (Question oQ in oW.Grillepattern.Questions)
            {
                if (oQ.QuestionID == gID)
                {
                    oW.Grillepattern.Questions.Remove(oQ);
                    return;
                }
            }
        }

        /// <summary>
        /// This removes dimensions
        /// </summary>
        /// <param name="oW">the window to be removed from</param>
        /// <param name="gID">the dimensionID to be removed</param>
        private void RemoveMeDimension(AWindow oW, Guid gID)
        {
            // Same return-after-Remove pattern. Only reached when dimensions are being filtered.
            foreach (Dimension oD in oW.Dimensions)
            {
                if (oD.DimensionID == gID)
                {
                    oW.Dimensions.Remove(oD);
                    return;
                }
            }
        }

        /// <summary>
        /// Returns true if the ID is contained in the list
        /// </summary>
        /// <param name="gID">an ID to compare to</param>
        /// <param name="oAL">a series of IDs to see if the ID is contained</param>
        /// <returns></returns>
        private bool HasMatch(Guid gID, System.Collections.ArrayList oAL)
        {
            bool bResult = false;

            if (oAL.Contains(gID))
            {
                bResult = true;
            }
            return bResult;
        }
        #endregion
    }
}
