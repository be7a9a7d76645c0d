/*
 * Carries parameters for a quote display hook. The application object and quote go to the base
 * class, and the instance adds a settable callback plus five untyped extra-data slots. Every
 * property is a plain get/set over a private field with no checks, so whatever a caller stores,
 * null included, is handed back unchanged.
 */
using System;
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
   public class DisplayQuoteInfo : BaseQuoteProgrammingPointParams
    {

       #region Constructor

       public DisplayQuoteInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        { 
        }

       #endregion

       #region Type Definitions
       /// <summary>
       /// Signature used by SetNoteCallBack: one untyped argument in, one untyped result out, so
       /// caller and callee must agree on the real types and cast.
       /// </summary>
       public delegate object DisplayQuoteCallBackFunction(object Param);

       #endregion

       #region Private Variables

       private DisplayQuoteCallBackFunction m_dSetNoteCallBack;
       private object m_oExtraData1;
       private object m_oExtraData2;
       private object m_oExtraData3;
       private object m_oExtraData4;
       private object m_oExtraData5;

       #endregion

       #region Properties

       public DisplayQuoteCallBackFunction SetNoteCallBack
       {
           get { return m_dSetNoteCallBack; }
           set { m_dSetNoteCallBack = value; }
       }

        public object ExtraData1
        {
            get { return m_oExtraData1; }
            set { m_oExtraData1 = value; }
        }

        public object ExtraData2
        {
            get { return m_oExtraData2; }
            set { m_oExtraData2 = value; }
        }

        public object ExtraData3
        {
            get { return m_oExtraData3; }
            set { m_oExtraData3 = value; }
        }

        public object ExtraData4
        {
            get { return m_oExtraData4; }
            set { m_oExtraData4 = value; }
        }

        public object ExtraData5
        {
            get { return m_oExtraData5; }
            set { m_oExtraData5 = value; }
        }
        #endregion
    }
}
