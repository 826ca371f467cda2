/*
 * Coordinates two machine acceptance tests, an ISO 10360 test and a ZRZ test, behind one server
 * interface. Each test's notifications (abort, completion, status) are re-raised through this
 * class's own events, and each test's requests to the machine (moves, point measurements, user
 * prompts, move-buffer locking, user enabling) go out through this class's Func events, whose
 * return codes flow back to the test. Both tests share one calibration server, which receives
 * their tool changes and sends compensated points to both. Two in-progress flags, set when a test
 * is executed and cleared by its completion or abort event, decide which test i_Abort reaches.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface;
using System.Diagnostics;
using Vallerix.Cmm.Server.Calibration;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class MeasurementServer : IMeasurementServer
    {
        private IISO10360Test m_ISO10360Test;
        private IZRZTest m_ZRZTest;
        private ICalibrationServer m_CalibrationServer;
        /// <summary>
        /// Set by i_ExecuteISO10360Test and cleared only by the ISO test's aborted or executed
        /// event; i_Abort checks it before the ZRZ flag, so if both are true the ISO test is the
        /// one aborted.
        /// </summary>
        private bool m_ISO10360TestInProgress;
        private bool m_ZRZTestInProgress;

        #region Events
        /// <summary>
        /// Raised by either test's abort, so a subscriber can tell the tests apart only from the
        /// status value.
        /// </summary>
        public event Action<CMM_ABORT_STATUS> o_Aborted;

        public event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test;

        public event Action<ISO10360_STATUS> o_ISO10360TestStatus;

        public event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest;

        public event Action<ZRZ_STATUS> o_ZRZTestStatus;

        /// <summary>
        /// Shared by both tests; when several handlers are attached, the caller receives the value
        /// of the last handler invoked, as with any multicast Func delegate.
        /// </summary>
        public event Func<string, int> o_RequestUserInput;

        /// <summary>
        /// Requests a move for the given tag; the handler's return code goes straight back to the
        /// requesting test, and with no subscriber the test gets CMM_COMMUNICATION_ERROR.
        /// </summary>
        public event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;

        public event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;

        public event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;

        public event Func<bool, bool, RETURN_CODE> o_EnableUser;
        #endregion

        /// <summary>
        /// Builds its own concrete tests and a fresh calibration server that is not shared with any
        /// other component.
        /// </summary>
        public MeasurementServer()
            :this(new ISO10360Test(), new ZRZTest(), new Vallerix.Cmm.Server.Calibration.CalibrationServer())
        {
        }


        /// <summary>
        /// Lets the caller supply the calibration server so tool settings and compensated points go
        /// through an instance it also uses elsewhere.
        /// </summary>
        public MeasurementServer(ICalibrationServer calibrationServer)
            :this(new ISO10360Test(), new ZRZTest(), calibrationServer)
        {
        }


        /// <summary>
        /// All three arguments are dereferenced while subscribing, so a null argument throws here
        /// rather than being tolerated later.
        /// </summary>
        public MeasurementServer(IISO10360Test isoTest, IZRZTest zrzTest, ICalibrationServer calibrationServer)
        {
            m_ISO10360Test = isoTest;
            m_ZRZTest = zrzTest;
            m_CalibrationServer = calibrationServer;

            #region ISO-Test
            m_ISO10360Test.o_Aborted += m_ISO10360Test_o_Aborted;
            m_ISO10360Test.o_ExecutedISO10360Test += m_ISO10360Test_o_ExecutedISO10360;
            m_ISO10360Test.o_IsoTestStatus += m_ISO10360Test_o_IsoTestStatus;
            m_ISO10360Test.o_RequestUserInput += m_ISO10360Test_o_RequestUserInput;
            m_ISO10360Test.o_GoTo += m_ISO10360Test_o_GoTo;
            m_ISO10360Test.o_PtMeas += m_ISO10360Test_o_PtMeas;
            m_ISO10360Test.o_EnableUser+=m_ISO10360Test_o_EnableUser;
            m_ISO10360Test.o_SetMovesBufferLocked+=m_ISO10360Test_o_SetMovesBufferLocked;
            // Both tests set the tool on the same calibration server, so the last tool set by
            // either test is the one in effect there.
            m_ISO10360Test.o_SetTool += m_CalibrationServer.i_SetTool;
            // The calibration server's compensated points go to both tests, including points
            // produced for the other test.
            m_CalibrationServer.o_CompensatedPoints += m_ISO10360Test.i_CompensatedPoints;
            #endregion

            #region ZRZ-Test
            m_ZRZTest.o_Aborted += m_ZRZTest_o_Aborted;
            m_ZRZTest.o_ExecutedZRZTest += m_ZRZTest_o_ExecutedZRZ;
            m_ZRZTest.o_ZRZTestStatus += m_ZRZTest_o_IsoTestStatus;
            m_ZRZTest.o_RequestUserInput += m_ZRZTest_o_RequestUserInput;
            m_ZRZTest.o_GoTo += m_ZRZTest_o_GoTo;
            m_ZRZTest.o_PtMeas += m_ZRZTest_o_PtMeas;
            m_ZRZTest.o_EnableUser += m_ZRZTest_o_EnableUser;
            m_ZRZTest.o_SetMovesBufferLocked += m_ZRZTest_o_SetMovesBufferLocked;
            m_ZRZTest.o_SetTool += m_CalibrationServer.i_SetTool;
            m_CalibrationServer.o_CompensatedPoints += m_ZRZTest.i_CompensatedPoints;
            #endregion
        }

        #region IMeasurementServer Members

        /// <summary>
        /// Starts the ISO test first, then the ZRZ test; i_Stop keeps the same order.
        /// </summary>
        public void i_Start()
        {
            if (m_ISO10360Test != null)
            {
                m_ISO10360Test.i_Start();
            }

            if (m_ZRZTest != null)
            {
                m_ZRZTest.i_Start();
            }
        }

        public void i_Stop()
        {
            if (m_ISO10360Test != null)
            {
                m_ISO10360Test.i_Stop();
            }

            if (m_ZRZTest != null)
            {
                m_ZRZTest.i_Stop();
            }
        }

        /// <summary>
        /// Returns CMM_NO_ERROR without calling either test when neither flag is set; a set flag
        /// with a missing test gives CMM_COMMUNICATION_ERROR.
        /// </summary>
        public RETURN_CODE i_Abort()
        {
            if (m_ISO10360TestInProgress)
            {
                if (m_ISO10360Test == null)
                    return RETURN_CODE.CMM_COMMUNICATION_ERROR;
                else
                    return m_ISO10360Test.i_Abort();
            }
            else if (m_ZRZTestInProgress)
            {
                if (m_ZRZTest == null)
                    return RETURN_CODE.CMM_COMMUNICATION_ERROR;
                else
                    return m_ZRZTest.i_Abort();
            }
            else
                return RETURN_CODE.CMM_NO_ERROR;
        }

        /// <summary>
        /// Clears the flag before notifying, so an i_Abort issued after this point no longer
        /// targets the aborted test.
        /// </summary>
        void m_ISO10360Test_o_Aborted(CMM_ABORT_STATUS status)
        {
            m_ISO10360TestInProgress = false;
            if (o_Aborted != null)
                o_Aborted(status);
        }

        /// <summary>
        /// The flag is raised before the call, so an i_Abort made while i_ExecuteISO10360 is
        /// running reaches this test; the returned code is only the start result, and the outcome
        /// arrives later through o_ExecutedISO10360Test.
        /// </summary>
        public ISO10360_RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config, tTool tool, tCmcPosition currpos)
        {
            if (m_ISO10360Test == null)
                return ISO10360_RETURN_CODE.ISO10360_COMP_NOT_AVAILABLE;
            m_ISO10360TestInProgress = true;
            return m_ISO10360Test.i_ExecuteISO10360(config, tool, currpos);
        }

        /// <summary>
        /// Completion ends the in-progress state before subscribers see the result.
        /// </summary>
        void m_ISO10360Test_o_ExecutedISO10360(ISO10360_RETURN_CODE status, tISO10360Result result)
        {
            m_ISO10360TestInProgress = false;
            if (o_ExecutedISO10360Test != null)
                o_ExecutedISO10360Test(status, result);
        }

        void m_ISO10360Test_o_IsoTestStatus(ISO10360_STATUS status)
        {
            if (o_ISO10360TestStatus != null)
                o_ISO10360TestStatus(status);
        }

        /// <summary>
        /// With no subscriber the test receives -1 as the user's answer.
        /// </summary>
        int m_ISO10360Test_o_RequestUserInput(string msg)
        {
            if(o_RequestUserInput!=null)
                return o_RequestUserInput(msg);
            return -1;
        }

        /// <summary>
        /// Like the other outgoing requests, this reports CMM_COMMUNICATION_ERROR to the test when
        /// nobody handles it.
        /// </summary>
        RETURN_CODE m_ISO10360Test_o_SetMovesBufferLocked(bool value)
        {
            if (o_SetMovesBufferLocked != null)
                return o_SetMovesBufferLocked(value);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        RETURN_CODE m_ISO10360Test_o_EnableUser(bool value, bool force)
        {
            if (o_EnableUser != null)
                return o_EnableUser(value, force);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        RETURN_CODE m_ISO10360Test_o_PtMeas(int tag, tCmcPosition pt)
        {
            if (o_PtMeas != null)
                return o_PtMeas(tag, pt);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        RETURN_CODE m_ISO10360Test_o_GoTo(int tag, tCmcPosition pt)
        {
            if (o_GoTo != null)
                return o_GoTo(tag, pt);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        void m_ZRZTest_o_Aborted(CMM_ABORT_STATUS status)
        {
            m_ZRZTestInProgress = false;
            if (o_Aborted != null)
                o_Aborted(status);
        }

        /// <summary>
        /// Same pattern as the ISO test: ZRZ_COMP_NOT_AVAILABLE when no test exists, otherwise the
        /// flag is raised and the start result is returned.
        /// </summary>
        public ZRZ_RETURN_CODE i_ExecuteZRZTest(tZRZConfig config, tTool tool, tCmcPosition currpos)
        {
            if (m_ZRZTest == null)
                return ZRZ_RETURN_CODE.ZRZ_COMP_NOT_AVAILABLE;
            m_ZRZTestInProgress = true;
            return m_ZRZTest.i_ExecuteZRZ(config, tool, currpos);
        }

        void m_ZRZTest_o_ExecutedZRZ(ZRZ_RETURN_CODE status, tZRZResult result)
        {
            m_ZRZTestInProgress = false;
            if (o_ExecutedZRZTest != null)
                o_ExecutedZRZTest(status, result);
        }

        /// <summary>
        /// Relays ZRZ status to o_ZRZTestStatus, not to the ISO status event.
        /// </summary>
        void m_ZRZTest_o_IsoTestStatus(ZRZ_STATUS status)
        {
            if (o_ZRZTestStatus != null)
                o_ZRZTestStatus(status);
        }

        /// <summary>
        /// Uses the same shared prompt event and -1 default as the ISO test.
        /// </summary>
        int m_ZRZTest_o_RequestUserInput(string msg)
        {
            if (o_RequestUserInput != null)
                return o_RequestUserInput(msg);
            return -1;
        }

        RETURN_CODE m_ZRZTest_o_SetMovesBufferLocked(bool value)
        {
            if (o_SetMovesBufferLocked != null)
                return o_SetMovesBufferLocked(value);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        RETURN_CODE m_ZRZTest_o_EnableUser(bool value, bool force)
        {
            if (o_EnableUser != null)
                return o_EnableUser(value, force);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        RETURN_CODE m_ZRZTest_o_PtMeas(int tag, tCmcPosition pt)
        {
            if (o_PtMeas != null)
                return o_PtMeas(tag, pt);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        RETURN_CODE m_ZRZTest_o_GoTo(int tag, tCmcPosition pt)
        {
            if (o_GoTo != null)
                return o_GoTo(tag, pt);
            return RETURN_CODE.CMM_COMMUNICATION_ERROR;
        }

        #endregion

        #region trace
        /// <summary>
        /// Assembly name and version are read once, when the class is first used, and tag every
        /// trace entry.
        /// </summary>
        public static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        public static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public static int baseId = 100000;
        /// <summary>
        /// Prefixes the message with the namespace and method name and logs it at Verbose level
        /// under the fixed event id baseId.
        /// </summary>
        public static void trace(bool time, string method, string problem)
        {
            string msg = "Vallerix.Cmm.Server.ISO10360Test." + method + ": " + problem;
            Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, msg);
        }
        #endregion
    }
}
