/*
 * Two event argument types carry drawing coordinates to event handlers. The first pairs a location
 * with its translated counterpart, and the second pairs a name with a point. Both get their values
 * from their constructors, and outside code can only read them; derived classes of the second can
 * change them through protected setters.
 */
using System;
using System.Drawing;

namespace ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl
{
    public class DrawRegionLocationEventArgs : System.EventArgs
    {
        #region Properties

        private PointF oLocation;

        private PointF oTranslatedLocation;

        #endregion

        #region Constructor

        /// <summary>
        /// Both points are stored as given, and nothing here links TranslatedLocation to Location,
        /// so the caller must compute the translation.
        /// </summary>
        public DrawRegionLocationEventArgs
            ( PointF
                    NewLocation,
                PointF
                    NewTranslatedLocation
            )
        {
            this.oLocation = NewLocation;
            this.oTranslatedLocation = NewTranslatedLocation;
        }

        #endregion

        #region

        public PointF Location
        {
            get { return this.oLocation; }
        }

        public PointF TranslatedLocation
        {
            get
            {
                return this.oTranslatedLocation;
            }
        }
        #endregion
    }

    
    public class PointMovedEventArgs : EventArgs
    {
        #region Properties

        private string sName = string.Empty;
        public string Name
        {
            get { return sName; }
            protected set
            {
                // The inequality check only skips a redundant write. A null name differs from the
                // empty default, so it is stored as null.
                if (sName != value)
                {
                    sName = value;
                }
            }
        }
        private PointF oPoint = PointF.Empty;
        public PointF Point
        {
            get { return oPoint; }
            protected set
            {
                if (oPoint != value)
                {
                    oPoint = value;
                }
            }
        }
        #endregion

        #region Constructor
        public PointMovedEventArgs(string NewName, PointF NewPoint) : base()
        {
            Name = NewName;
            Point = NewPoint;
        }
        #endregion


    }
}
