/*
 * Rule action that carries a detail drawing plus model, image and 3D settings, and its rule type
 * is always DetailDrawing. Copy and DeepCopy are identical: each calls the base version and then
 * copies every field through the properties. In both cases the DetailDrawing object ends up shared
 * with the source.
 */
using System;

namespace WeltaRiaEditor
{
    public class DetailDrawingDrawingRuleAction : ADrawingRuleAction
    {
        public override DrawingRuleTypes DrawingRuleType
        {
            get { return DrawingRuleTypes.DetailDrawing; }
        }

        private DetailDrawing m_oDetailDrawing = new DetailDrawing();

        public DetailDrawing DetailDrawing
        {
            get
            {
                return m_oDetailDrawing;
            }
            set
            {
                if (m_oDetailDrawing != value)
                {
                    m_oDetailDrawing = value;
                    // Notifies only on a real change of reference; ImageName, Is3D, IsWeb3D and
                    // RunParametric are auto-properties and raise nothing when set.
                    OnPropertyChanged("DetailDrawing");
                }
            }
        }

        public string ImageName { get; set; }

        public Boolean Is3D { get; set; }

        public Boolean IsWeb3D { get; set; }

        public Boolean RunParametric { get; set; }

        private string m_strEDMLModelName;

        public string EDMLModelName
        {
            get
            {
                return m_strEDMLModelName;
            }
            set
            {
                if (m_strEDMLModelName != value)
                {
                    m_strEDMLModelName = value;
                    OnPropertyChanged("EDMLModelName");
                }
            }
        }

        public DetailDrawingDrawingRuleAction() : base()
        {
        }

        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);

            // The as cast yields null when SourceObject is some other ActionInformation, and the
            // next line then throws a NullReferenceException, so callers must pass a
            // DetailDrawingDrawingRuleAction.
            DetailDrawingDrawingRuleAction oDetailDrawingDrawingRuleAction = (SourceObject as DetailDrawingDrawingRuleAction);

            // Setting through the property means the DetailDrawing and EDMLModelName notifications
            // fire only when the source values differ from this object's current ones.
            this.DetailDrawing = oDetailDrawingDrawingRuleAction.DetailDrawing;

            this.EDMLModelName = oDetailDrawingDrawingRuleAction.EDMLModelName;

            this.ImageName = oDetailDrawingDrawingRuleAction.ImageName;

            this.Is3D = oDetailDrawingDrawingRuleAction.Is3D;

            this.RunParametric = oDetailDrawingDrawingRuleAction.RunParametric;

            this.IsWeb3D = oDetailDrawingDrawingRuleAction.IsWeb3D;
        }

        public override void Copy(ActionInformation SourceObject)
        {
            base.Copy(SourceObject);

            DetailDrawingDrawingRuleAction oDetailDrawingDrawingRuleAction = (SourceObject as DetailDrawingDrawingRuleAction);

            this.DetailDrawing = oDetailDrawingDrawingRuleAction.DetailDrawing;

            this.EDMLModelName = oDetailDrawingDrawingRuleAction.EDMLModelName;

            this.ImageName = oDetailDrawingDrawingRuleAction.ImageName;

            this.Is3D = oDetailDrawingDrawingRuleAction.Is3D;

            this.RunParametric = oDetailDrawingDrawingRuleAction.RunParametric;

            this.IsWeb3D = oDetailDrawingDrawingRuleAction.IsWeb3D;
        }
    }
}
