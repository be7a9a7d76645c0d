namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>
        /// The unit's operation, as its parametric drawing reads it: the "Operation" parameter
        /// (and DrawingInfo.Operation) take the answer to the unit's hinging.
        /// </summary>
        public virtual void GetOperationParameters(AWindow window, ref DrawingInformation drawingInfo)
        {
            if (drawingInfo.Parameters == null)
                drawingInfo.Parameters = new ParametricParameterList();
            QuestionGroup unit = window.QuestionGroups["Unit"];
            Question hinging = unit == null ? null : unit.Questions["Hinging"];
            if (hinging == null || hinging.CurrentAnswer == null)
                return;
            drawingInfo.Operation = hinging.CurrentAnswerBackendName;
            if (drawingInfo.Parameters["Operation"] == null)
                drawingInfo.Parameters.Add("Operation", drawingInfo.Operation);
            else
                drawingInfo.Parameters.SetValue("Operation", drawingInfo.Operation);
        }

        /// <summary>Whether an entry door's glass image is drawn behind its slab, which the PK's generated glass image location rules set.</summary>
        public virtual bool DrawGlassImageBehindSlab(AWindow SourceWindow)
        {
            return false;
        }

        /// <summary>Whether the unit is drawn; a PK's drawing restricts it.</summary>
        public virtual bool ValidForDrawing(AWindow window)
        {
            return true;
        }
    }
}
