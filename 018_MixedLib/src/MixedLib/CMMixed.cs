/*
 * Defines the managed side of a wrapper over native license objects: enums for reasons and
 * options, an exception that carries a reason and a numeric code, a data holder for one license
 * item, and classes that keep raw native pointers. Action classes derive from CMActionbase, which
 * holds a BackgroundWorker and a native action pointer and raises three events through protected
 * helpers. The IDisposable classes here share one sequence: Dispose calls Dispose(true), which
 * runs iDispose, then GC.SuppressFinalize. CMActionbase subclasses override Dispose(bool) to run
 * their own iDispose in a try block and the base cleanup in the finally block. Failures reach
 * event handlers as CMMixedException arguments.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using MixedLib;

namespace MixedLib
{   
    /// <summary>
    /// The explicit values 0 to 2 give each action a fixed integer that does not depend on
    /// declaration order.
    /// </summary>
    public enum EMActionType { eActivate = 0, eRepair = 1, eReturn = 2 };
    
    /// <summary>
    /// Reason codes returned by CMMixedException.GetReason. The values run without gaps from 0 to
    /// 113, and one alias at the end reuses 107.
    /// </summary>
    public enum EMExceptionReason
    {
        /// <summary>
        /// Zero is the default of the enum, so an uninitialised EMExceptionReason reads as
        /// eActivationServiceError, not as eUnknownError (40).
        /// </summary>
        eActivationServiceError                 =      0,
        eActivationServiceInstallFailed         =      1,
        eActivationServiceUnInstallFailed       =      2,
        eCommLibraryError                       =      3,
        eActivationLibraryNotFound              =      4,
        eActivationLibraryNotLoaded             =      5,
        eInstalledProductNotSupportedOnPlatform =      6,
        eActivationLibraryInitializationFailed  =      7,
        eUnableToAllocateResource               =      8,
        eApplnNotProcessedUsingPreptool         =      9,
        eActivationServiceNotInstalled          =     10,
        eNotEnoughRightsToTalkToLicenseService  =     11,
        eCommLibraryInitError                   =     12,

        /// <summary>
        /// Codes 13 to 20 form one group, with one code for each step of setting up the common
        /// handle.
        /// </summary>
        eCommonHandleOpenError                  =     13,
        eCommonHandleCloseError                 =     14,
        eCommonHandleSetCommTypeError           =     15,
        eCommonHandleSetRemoteServerError       =     16,
        eCommonHandleSetTimeoutError            =     17,
        eCommonHandleSetProxyDetailsError       =     18,
        eCommonHandleSetSSLDetailsError         =     19,
        eCommonHandleSetStatusCallbackError     =     20,

        eCommLicSpcLibraryError                 =     21,

        eCommLicSpcCreateError                  =     22,
        eCommLicSpcPopulateFromTSError          =     23,
        eCommLicSpcGetError                     =     24,
        eCommLicSpcPopulateAllFromTSError       =     25,

        eFileStreamError                        =     26,
        eFileNotFoundError                      =     27,
        eFileOpenError                          =     28,
        eInvalidFileError                       =     29,
        
        eLcInitializationError                  =     30,

        eLcInitPropertyHandleCreateError        =     31,
        eLcInitPropertyHandleSetError           =     32,

        eLcFlexInitError                        =     33,

        eLcFlexNewJobError                      =     34,
        eLcSetAttrError                         =     35,
        eLcCheckoutError                        =     36,

        eLicenseInitManagerError                =     37,
        eLicenseInitManagerCreateError          =     38,

        eLicenseInitManagerDeleteError          =     39,

        /// <summary>
        /// The general fallback reason sits in the middle of the range at 40, not at 0 or at the
        /// end, so range checks cannot treat it as a boundary.
        /// </summary>
        eUnknownError                           =     40,

        eActionBaseError                        =     41,

        eFlxActTransactionCreateError           =     42,
        eFlxActTransactionCreateRequestError    =     43,

        eFlxActTranRequestAddActionError        =     44,
        eFlxActTranRequestSetAttributeError     =     45,
        eFlxActTranRequestGetActionCountError   =     46,
        eFlxActTranReqActionSetAttributeError   =     47,
        eFlxActTranFRNotFoundError              =     48,
        eFlxActTranFRDisabledError              =     49,
        eFlxActTranFRUnTrsutedError             =     50,
        eFlxActTranFRTrustedError               =     51,

        eFlxActTransactionGetRequestError       =     52,
        eFlxActTransactionSetCommsAttributeError =     53,
        eFlxActTransactionSendError             =     54,

        eFlxActTranResponseXMLHeaderError       =     55,
        eFlxActTranResponseXMLMissingError      =     56,
        eFlxActTranResponseNotCompositeError    =     57,
        eFlxActTranResponseXMLVersionError      =     58,
        eFlxActTranResponseXMLOtherError        =     59,
        eFlxActTranResponseSignError            =     60,
        eFlxActTranResponseSignVersionError     =     61,
        eFlxActTranResponseNoRequestError       =     62,
        /// <summary>
        /// The spacing differs from its neighbours, but the value still follows 62 in sequence.
        /// </summary>
        eFlxActTranResponseNoRequestPendingError = 63,
        eFlxActTranResponseRequestUnTrustedError =  64,
        eFlxActTranResponseActionError          =    65,
        eFlxActTranResponseNotValidForThisMachineError = 66,
        eFlxActTranResponseXMLNotValidError     =    67,
        eFlxActTransactionGetCommsAttributeError =   68,
        eFlxActTranResponseFromServerError       =    69,
        eFlxActTranSendRequestToServerError      =    70,
        eFlxActTranInitiaizeCommError            =    71,
        eFlxActTranConnectToServerError          =    72,
        eFlxActTransactionDeleteStoredRequestError =  73,
        eFlxActTransactionDestroyError             =  74,

        eFlxActTranRequestGetAttributeError       =   75,
        eFlxActTransactionGetStoredRequestCountError =   76,
        eFlxActTransactionLoadStoredRequestError   =    77,
        eRecoverError                              =    78,
        eFlxActTranRequestSaveError                =    79,

        eAutomaticActivationError                  =    80,
        eFlxActTranRequestSetExistingFulfillmentDetails = 81,
        eAutomaticRepairError               =      82,
        eNoProductsToRepairError            =      83,
        eManualActivationError              =      84,

        eFlxActTranRequestGetXML            =      85,

        eFlxActTransactionGetResponseError              =     86,
        eFlxActTranResponseGetActionCountError          =    87,
        eFlxActTranResponseGetActionError               =    88,
        eFlxActTranRspActionGetResultError              =    89,
        eFlxActTransactionProcessResponse               =    90,
        eManualRepair                                   =     91,

        eInvalidOperation                               =     92,

        eEmailActivationError                           =     93,
        eEmailRepairError                               =     94,
        eEmailReturnError                               =     95,

        eActionDeniedByServer                           =     96,

        eGenerateShortCodeError                         =     97,
        eResponseProcessShortCodeError                  =     98,
        ePendingShortCodeError                          =     99,
        eLocalActivationError                           =    100,
        eTrialActivationError                           =    101,
        eEmergencyActivationError                       =    102,
        eAddedASRError                                  =    103,
        eFlxActTranRspActionActivateDeny                =    104,
        eFlxActTranRspActionReturnDeny                  =    105,
        eFlxActTranRspActionRepairDeny                  =    106,
        /// <summary>
        /// EM_RES_ALREADY_CLAIMED below has this same value, 107. A switch cannot have case labels
        /// for both names, and Enum.ToString on 107 may return either name.
        /// </summary>
        eFlxActTranRspActErrFRExists                    =    107,
        eFlxActTranRspActErrNa                          =    108,
        eFlxActTranRspActErrSkip                        =    109,
        eFlxActTranRspActErrConfig                      =    110,
        eFlxActTranRspActErr3STS                        =    111,
        eFlxActTranRspActErrNoFR                        =    112,

        /// <summary>
        /// This is the highest distinct value. A reason appended after it must take 114, or it will
        /// share a code with an existing reason.
        /// </summary>
        eFlxActCommonLicSpcProductDeleteErr              =    113,

        // The name the capture program's registration uses for an entitlement that already has a
        // fulfillment: the same reason as eFlxActTranRspActErrFRExists.
        EM_RES_ALREADY_CLAIMED = eFlxActTranRspActErrFRExists,

    };

    /// <summary>
    /// Carries an EMExceptionReason and an integer code alongside the message. The constructor is
    /// internal, so only this assembly creates instances, and callers elsewhere read the data
    /// through GetReason and GetErrorCode.
    /// </summary>
    public class CMMixedException:System.Exception
    {
        private EMExceptionReason m_Reason;
        /// <summary>
        /// Returned unchanged by GetErrorCode. Nothing in this class interprets it.
        /// </summary>
        private int m_nErrorCode;
        private unsafe Logger.ILoggerWrapper* m_logger;

        /// <summary>
        /// The message goes to System.Exception, so Message returns it. The reason and the code are
        /// set only here, and neither can change afterwards because the class has no setters.
        /// </summary>
        internal CMMixedException(EMExceptionReason reason, int errorCode, string message) : base(message)
        {
            m_Reason = reason;
            m_nErrorCode = errorCode;
        }

        /// <summary>
        /// Returns the reason passed to the constructor. The local copy changes nothing, because
        /// enums are copied by value.
        /// </summary>
        public EMExceptionReason GetReason()
        {
            EMExceptionReason retReason = m_Reason;

            return retReason;
        }

        public int GetErrorCode()
        {
            int retErrorCode = m_nErrorCode;

            return retErrorCode;
        }
    }
    /// <summary>
    /// There are no explicit values, so the levels run from eLogInformation = 0 to eLogNone = 4,
    /// and a default-initialised level is eLogInformation.
    /// </summary>
    public enum EMLoggerLevel { eLogInformation,eLogWarning,eLogError,eLogFunction,eLogNone};

    /// <summary>
    /// The only constructor is private, so no code outside this class can create an instance.
    /// </summary>
    public class CMLoggerWrapper : IDisposable
    {
       

        /// <summary>
        /// Empty body, so Dispose on this class has no effect beyond suppressing finalization.
        /// </summary>
        void iDispose()
        {
        }
        private CMLoggerWrapper()
        {
        }

        #region IDisposable Members

        /// <summary>
        /// Runs iDispose only when the flag is true. A false flag does nothing.
        /// </summary>
        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            // Stops the runtime from running a finalizer for this object, because cleanup has
            // already run.
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    public abstract partial class CMActionbase : IDisposable
    {
        #region Delegates
        /// <summary>
        /// The completion signature is a success flag plus a CMMixedException. The error events of
        /// CMLocalActivation and CMShortCode use the same shape.
        /// </summary>
        public delegate void OnAutomationActionCompleteDelegate(bool bResult, CMMixedException ex);
        public delegate void OnWorkerMethodCompleteDelegate();
        public delegate void OnWorkerMethodStartDelegate();
        #endregion

        #region Events
        /// <summary>
        /// Start and complete take no arguments. Only OnActionCompleteResult carries a result and
        /// an exception.
        /// </summary>
        public event OnWorkerMethodStartDelegate OnWorkerMethodStart;
        public event OnWorkerMethodCompleteDelegate OnWorkerMethodComplete;
        public event OnAutomationActionCompleteDelegate OnActionCompleteResult;
        #endregion

        #region Raising Events
        /// <summary>
        /// Copies the event's delegate into a local before the null check. A handler removed on
        /// another thread between the check and the call therefore cannot cause a
        /// NullReferenceException. With no subscribers this does nothing.
        /// </summary>
        protected void raise_OnWorkerMethodStart()
        {
            OnWorkerMethodStartDelegate recv = null;
            recv = OnWorkerMethodStart;
            if (recv != null)
                recv();
        }
        /// <summary>
        /// Same local-copy pattern. Handlers run synchronously on the calling thread in the order
        /// they subscribed, and an exception from one handler stops the later ones.
        /// </summary>
        protected void raise_OnWorkerMethodComplete()
        {
            OnWorkerMethodCompleteDelegate recv = null;
            recv = OnWorkerMethodComplete;
            if (recv != null)
                recv();
        }
        /// <summary>
        /// Passes both arguments unchanged to every subscriber, so a subscriber sees whatever null
        /// or non-null exception the caller supplies.
        /// </summary>
        protected void raise_OnActionCompleteResult(bool value0, CMMixedException value1)
        {
            OnAutomationActionCompleteDelegate recv = null;
            recv = OnActionCompleteResult;
            if (recv != null)
                recv(value0, value1);
        }
        #endregion

        #region Class Members
        /// <summary>
        /// Raw pointer to a native object, visible to subclasses. The garbage collector does not
        /// track what it points to, and the iDispose of this base class does not touch it.
        /// </summary>
        unsafe protected NativeLib.CActionBase * m_pActionBase;
        /// <summary>
        /// A public field, not a property, so any caller can replace it or set it to null.
        /// </summary>
        public BackgroundWorker m_pBackgroundObject;
        #endregion

        #region Methods
        /// <summary>
        /// Each concrete action class must implement all three members, because none has a body
        /// here. Only PreManualAction returns a value.
        /// </summary>
        public abstract void AutomaticAction(List<string> sIDs, string cServer);
        public abstract bool PreManualAction(List<string> sIDs, string cServer, string pFilePath);
        public abstract void ProcessManualAction(string FilePath);
        #endregion

        #region IDisposable Members
        /// <summary>
        /// Empty in the base class. Subclasses do their cleanup in their own iDispose, called from
        /// their Dispose(bool) override.
        /// </summary>
        void iDispose()
        {
        }

        /// <summary>
        /// Overrides in subclasses call base.Dispose with the same flag after their own cleanup, so
        /// this runs last.
        /// </summary>
        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        /// <summary>
        /// Not virtual. Subclasses change disposal only through Dispose(bool), so finalization is
        /// always suppressed after cleanup.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    /// <summary>
    /// Holds one license's product, fulfillment and state data as strings and flags. One
    /// constructor fills the name and version lists and the other fills the single name and
    /// version, leaving the other pair null.
    /// </summary>
    public class CMLicenseItem : IDisposable
    {
        #region Constructor
        /// <summary>
        /// Leaves every string and list null, the fulfillment type as eUnknown (0), and both flags
        /// false.
        /// </summary>
        public CMLicenseItem()
        {
        }

        /// <summary>
        /// The lists are stored by reference, not copied. Later changes the caller makes to sList
        /// or sPVersionList show through ProductNameList and ProductVersionList. ProductName and
        /// ProductVersion stay null here.
        /// </summary>
        public CMLicenseItem(List<string> sList, List<string> sPVersionList, string sPExpiryDate, string sPEntitlementID, string sFulfillmentID, string sPID, 
            string ProductIsValid, EMFulfillmentType eFulfillmentType, bool ProductIsDisabled)
        {
            m_sProductNameList		= sList;
            m_sProductVersionList   = sPVersionList;
            m_sProductExpiryDate    = sPExpiryDate;
            m_sProductID			= sPID;
            m_sProductEntitlementID = sPEntitlementID;
            m_sFulfillmentID        = sFulfillmentID;
            m_sProductIsValid		= ProductIsValid;
			m_eFulfillmentType		= eFulfillmentType;
            m_bProdIsDisabled       = ProductIsDisabled;
        }

        /// <summary>
        /// The single-value form. ProductNameList and ProductVersionList stay null, so code reading
        /// an item must check which pair was filled.
        /// </summary>
        public CMLicenseItem(string sPName,
                         string sPVersion, 
                         string sPExpiryDate,
                         string sPEntitlementID,
                         string sFulfillmentID,
						 string sPID,
						 string ProductIsValid, 
                         EMFulfillmentType eFulfillmentType,
                         bool ProductIsDisabled)
        {
            m_sProductName		 = sPName;
            m_sProductVersion    = sPVersion;
            m_sProductExpiryDate = sPExpiryDate;
            m_sProductID		 = sPID;
            m_sProductEntitlementID = sPEntitlementID;
            m_sFulfillmentID     = sFulfillmentID;
			m_sProductIsValid	 = ProductIsValid;
			m_eFulfillmentType   = eFulfillmentType;
            m_bProdIsDisabled    = ProductIsDisabled;
        }

        #endregion

        #region Members
        private string				m_sProductName; 
        private string				m_sProductVersion; 
        private string				m_sFulfillmentID;
        private string				m_sProductEntitlementID;
        private string				m_sProductExpiryDate;
        private string				m_sProductID;
        /// <summary>
        /// Validity is kept as a string, not a bool, so callers compare text.
        /// </summary>
        private string				m_sProductIsValid;
        /// <summary>
        /// No constructor sets this, so every new item starts unselected. Only the
        /// ProductIsSelected setter changes it, and iDispose leaves it as it is.
        /// </summary>
        private bool				m_bProdIsSelected;
        private List<string>		m_sProductNameList; 
        private List<string>		m_sProductVersionList;
        /// <summary>
        /// eUnknown (0) until a constructor or the setter assigns it.
        /// </summary>
        private EMFulfillmentType	m_eFulfillmentType;
        private bool m_bProdIsDisabled;
        #endregion

        #region Properties
        public string ProductName
        {
            get
            {
                string retName = m_sProductName;

                return retName;
            }
            set
            {
                m_sProductName = value;
            }
        }
        public string ProductVersion
        {
            get
            {
                string retName = m_sProductVersion;

                return retName;
            }
            set
            {
                m_sProductVersion = value;
            }
        }
        public string ProductExpiryDate
        {
            get
            {
                string retDate = m_sProductExpiryDate;

                return retDate;
            }
            set
            {
                m_sProductExpiryDate = value;
            }
        }
        public string ProductEntitlementID
        {
            get
            {
                string retEntitlementID = m_sProductEntitlementID;

                return retEntitlementID;
            }
            set
            {
                m_sProductEntitlementID = value;
            }
        }
        public string ProductID
        {
            get
            {
                string retID = m_sProductID;

                return retID;
            }
            set
            {
                m_sProductID = value;
            }
        }
        public string FulfillmentID
        {
            get
            {
                string retFID = m_sFulfillmentID;
                return retFID;
            }
            set
            {
                m_sFulfillmentID = value;
            }
        }
        public string ProductIsValid
        {
            get
            {
                string retSts = m_sProductIsValid;

                return retSts;
            }
            set
            {
                m_sProductIsValid = value;
            }
        }

        public bool ProductIsSelected
        {
            get
            {
                bool sts = m_bProdIsSelected;

                return sts;
            }
            set
            {
                m_bProdIsSelected = value;   
            }
        }

        /// <summary>
        /// Returns the stored list itself, so a caller can change its contents without going
        /// through the setter.
        /// </summary>
        public List<string> ProductNameList
        {
            get
            {
                List<string> retList = m_sProductNameList;

                return retList;
            }
            set
            {
                m_sProductNameList = value;
            }
        }

        public List<string> ProductVersionList
        {
            get
            {
                List<string> retList = m_sProductVersionList;

                return retList;
            }
            set
            {
                m_sProductVersionList = value;
            }
        }

        /// <summary>
        /// The property spells Fulfillment with a capital F in the middle. Callers must use that
        /// exact name.
        /// </summary>
        public EMFulfillmentType FulFillmentType
        {
            get
            {
                EMFulfillmentType retType = m_eFulfillmentType;

                return retType;
            }
            set
            {
                m_eFulfillmentType = value;
            }
        }

        public bool ProductIsDisabled
        {
            get
            {
                return m_bProdIsDisabled;
            }
            set
            {
                m_bProdIsDisabled = value;
            }
        } 
        #endregion

        #region IDispose

        /// <summary>
        /// Strings are reset to empty, not null, so after Dispose the string getters return ""
        /// while the list getters return null. A second Dispose gives the same state.
        /// </summary>
        private void iDispose()
        {
            m_sProductName = "";
            m_sProductVersion = "";
            m_sProductExpiryDate = "";
            m_sProductID = "";
            m_sProductEntitlementID = "";
            m_sFulfillmentID = "";
            // Goes through the property setter, which writes m_sProductIsValid, so the result
            // matches the direct field writes around it.
            ProductIsValid = "";
            m_sProductNameList = null;
            m_sProductVersionList = null;
            // Resets to the same value a default-constructed item has.
            m_eFulfillmentType = EMFulfillmentType.eUnknown;
            m_bProdIsDisabled = false;
        }

        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    /// <summary>
    /// The implicit values run from eUnknown = 0 to ePublisherOverdraft = 7. eUnknown being 0 is
    /// what default construction and CMLicenseItem.iDispose rely on.
    /// </summary>
    public enum EMFulfillmentType { eUnknown, eTrial, eTelephone, eEmergency,eServed,eServedOverdraft,ePublisher,ePublisherOverdraft };
    
    public partial class CMCommLicSpcLibrary : IDisposable
    {
        /// <summary>
        /// Raw native pointer. Native cleanup can only be reached through iDispose, and
        /// Dispose(false) skips that call.
        /// </summary>
        unsafe NativeLib.CCommLicSpcLibrary * m_pLicSpcLibrary;
        /// <summary>
        /// Logger pointer kept next to the native library pointer. Disposal does not reset it.
        /// </summary>
        unsafe private Logger.ILoggerWrapper* m_logger;
        #region IDisposable Members

        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    public partial class CMLicenseInitMgr : IDisposable
    {
        /// <summary>
        /// Native manager pointer. As in the other wrappers, it is released only through the
        /// Dispose(true) path.
        /// </summary>
        unsafe NativeLib.CLicenseInitMgr* m_pLicMgr;

        #region IDisposable Members

        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    public partial class CMCustomAttributes
    {
        /// <summary>
        /// Pointer to a native attributes object. Both constructors start it as null.
        /// </summary>
        unsafe NativeLib.CCustomAttributes * m_pCustomAttibutesObj;
        Dictionary<string, string> m_DictCustomAttributes;
        unsafe private Logger.ILoggerWrapper* m_logger;

        /// <summary>
        /// Both fields are set to null before SetAttributes runs, so the caller's dictionary is
        /// handled starting from an empty state.
        /// </summary>
        public unsafe CMCustomAttributes(Dictionary<string, string> dictCustAttributes)
        {
            // Each constructor fetches the logger first, so it is set before any other work in the
            // object.
            m_logger = NativeGlobals.GetLogger();
            m_DictCustomAttributes = null;
            m_pCustomAttibutesObj = null;
            SetAttributes(dictCustAttributes);
        }

        /// <summary>
        /// Starts with an empty dictionary rather than null, so entries can be added at once. The
        /// native pointer stays null.
        /// </summary>
        public unsafe CMCustomAttributes()
        {
            m_logger = NativeGlobals.GetLogger();
            m_DictCustomAttributes = new Dictionary<string, string>();
            m_pCustomAttibutesObj = null;
        }
    }

    public partial class CMManualRepair : CMActionbase
    {
        /// <summary>
        /// Path of the file this repair works on.
        /// </summary>
        string m_sFilePath;
        unsafe Logger.ILoggerWrapper* m_logger;

        #region IDisposable Members
        /// <summary>
        /// Marks the method as handling corrupted-state exceptions raised in it. Because of the
        /// try/finally, base.Dispose(true) runs even when iDispose throws.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    iDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                // A false flag goes straight to the base class, which then does nothing.
                base.Dispose(false);
            }
        }
        
        #endregion        
    }

    public partial class CMManualReturn : CMActionbase
    {
        /// <summary>
        /// Path of the file this return works on.
        /// </summary>
        string m_sFilePath;
        unsafe Logger.ILoggerWrapper* m_logger;

        #region IDisposable Members
        /// <summary>
        /// Same ordering as CMManualRepair: this class's iDispose runs first, then the base cleanup
        /// in the finally block.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    iDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion
    }

    public partial class CMAutomaticRepair : CMActionbase
    {
        /// <summary>
        /// Fulfillment ID and server address used by this repair.
        /// </summary>
        string m_sFulfillmentID;
        string m_sServer;
        unsafe Logger.ILoggerWrapper* m_logger;

        #region IDisposable Members
        /// <summary>
        /// Own cleanup first, then the base cleanup, which still runs if the first step throws.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    iDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion
    }

    public partial class CMAutomaticReturn : CMActionbase
    {
        /// <summary>
        /// Server address used by this return.
        /// </summary>
        string m_sServer;
        unsafe Logger.ILoggerWrapper* m_logger;

        #region IDisposable Members
        /// <summary>
        /// Same try/finally ordering as the other action classes, so the base Dispose runs even if
        /// iDispose fails.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    iDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion
    }

    public partial class CMAutomaticActivation : CMActionbase
    {
        #region Members
        String m_sEntitlementID;
        String m_sServer;
        /// <summary>
        /// Custom attributes sent with the activation, stored as string pairs.
        /// </summary>
        Dictionary<string, string> m_dictCustomAttributes;
        #endregion

        unsafe Logger.ILoggerWrapper* m_logger;

        #region IDisposable Members
        /// <summary>
        /// This iDispose runs before the base cleanup, and the finally block keeps the base step
        /// from being skipped.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    iDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion
    }
    
    public partial class CMLocalActivation : IDisposable
    {
        /// <summary>
        /// Trial flag for this activation. No shown member reads it.
        /// </summary>
        bool m_bIsTrial;
        /// <summary>
        /// Same flag-plus-exception shape as CMActionbase's completion delegate.
        /// </summary>
        public delegate void OnActivationErrorDelegate(bool bResult, CMMixedException ex);
        #region Events

        public event OnActivationErrorDelegate OnActivationError;
        #endregion
        #region Raising Events
        /// <summary>
        /// Copies the delegate to a local before the null check, so a handler removed concurrently
        /// cannot cause a NullReferenceException. Handlers run synchronously in the order they
        /// subscribed.
        /// </summary>
        protected void raise_OnActivationError(bool value0, CMMixedException value1)
        {
            OnActivationErrorDelegate recv = null;
            recv = OnActivationError;
            if (recv != null)
                recv(value0, value1);
        }
        #endregion
     
        #region IDisposable Members
        
        /// <summary>
        /// Not derived from CMActionbase, so no base cleanup follows iDispose here.
        /// </summary>
        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        /// <summary>
        /// Suppresses finalization after cleanup, as the other disposable classes do.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    public partial class CMProcessManualActivation : CMActionbase
    {
        /// <summary>
        /// File path and custom attributes used when processing a manual activation.
        /// </summary>
        string m_sFilePath;
        Dictionary<string, string> m_dictCustomAttributes;
        unsafe Logger.ILoggerWrapper* m_logger;

        #region IDisposable Members
        /// <summary>
        /// The same try/finally sequence as the other action classes.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    iDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion
    }

    public partial class CMShortCode : IDisposable
    {
        /// <summary>
        /// Native short-code object pointer. It is released only if iDispose does so on the
        /// Dispose(true) path.
        /// </summary>
        unsafe NativeLib.CShortCodeBase *m_pShortCodeObj;

        public delegate void OnShortCodeActionErrorDelegate(bool bResult, CMMixedException ex);
        #region Events

        public event OnShortCodeActionErrorDelegate OnActionError;
        #endregion
        #region Raising Events
        /// <summary>
        /// Same local-copy pattern as the other raise methods. With no subscribers the error is
        /// dropped silently.
        /// </summary>
        protected void raise_OnActionError(bool value0, CMMixedException value1)
        {
            OnShortCodeActionErrorDelegate recv = null;
            recv = OnActionError;
            if (recv != null)
                recv(value0, value1);
        }
        #endregion
       
        #region IDisposable Members
        
        /// <summary>
        /// Runs iDispose only on a true flag. The class has no base disposal to chain to.
        /// </summary>
        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                iDispose();
            }
        }

        /// <summary>
        /// The final step of the shared disposal sequence for this class: cleanup, then suppressing
        /// finalization.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
