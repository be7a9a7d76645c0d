namespace ZALDETIA.AutoloaderLib.sSecureService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.1432")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum ReturnCodes {
        
        /// <remarks/>
        BadUserNameOrPassword,
        
        /// <remarks/>
        NetworkProblems,
        
        /// <remarks/>
        InvalidSessionID,
        
        /// <remarks/>
        BadUserID,
        
        /// <remarks/>
        Success,
        
        /// <remarks/>
        SystemClosed,
        
        /// <remarks/>
        UserLocked,
        
        /// <remarks/>
        SystemError,
        
        /// <remarks/>
        QuoteExpired,
        
        /// <remarks/>
        QuoteInvalid,
        
        /// <remarks/>
        ServerError,
        
        /// <remarks/>
        DataConcurrencyError,
        
        /// <remarks/>
        DBNull,
        
        /// <remarks/>
        AccessServerDatabaseError,
        
        /// <remarks/>
        InvalidDirectory,
        
        /// <remarks/>
        InvalidFile,
        
        /// <remarks/>
        QuoteLocked,
        
        /// <remarks/>
        UserNotFound,
        
        /// <remarks/>
        Canceled,
    }
}
