namespace Meltazo.Calibration.Valrevia.Model.Session
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Test session catalogue that holds details of all sessions calibration tests are in.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class TestSessionCatalogue
    {
        /// <summary>
        /// Initialises a new instance of the <see cref="TestSessionCatalogue"/> class.
        /// </summary>
        public TestSessionCatalogue()
        {
            // Starts empty so the lookups below can run before any session is added; a null
            // assigned through the setter would make them throw.
            Sessions = new List<TestSession>();
        }

        /// <summary>
        /// Gets or sets the machine id.
        /// </summary>
        /// <value>
        /// The machine id.
        /// </value>
        public Guid MachineId { get; set; }

        /// <summary>
        /// Gets or sets the sessions.
        /// </summary>
        /// <value>
        /// The sessions.
        /// </value>
        public List<TestSession> Sessions { get; set; }

        /// <summary>
        /// Gets the session.
        /// </summary>
        /// <param name="sessionId">The session identifier.</param>
        /// <returns>returns specified session.</returns>
        public TestSession GetSession(Guid sessionId)
        {
            // Linear scan that returns the first session with a matching id, so if ids are
            // duplicated the later sessions are never found.
            foreach (var session in Sessions)
            {
                if (session.Id == sessionId)
                {
                    return session;
                }
            }

            // A missing id gives null rather than an exception, and callers have to check for it.
            return null;
        }

        /// <summary>
        /// Gets the session for test.
        /// </summary>
        /// <param name="testId">The test id.</param>
        /// <returns>Session details id provided</returns>
        public IList<TestSession> GetSessionForTest(Guid testId)
        {
            var sessionList = new List<TestSession>();
            foreach (var session in Sessions)
            {
                // A session is added once for each time the id appears in its list, so a test
                // listed twice in one session returns that session twice.
                foreach (Guid id in session.TestIds)
                {
                    if (testId == id)
                    {
                        sessionList.Add(session);
                    }
                }
            }

            // An unknown test id gives an empty list, never null.
            return sessionList;
        }

        /// <summary>
        /// Adds the test id to the session with the given id; an unknown session id is ignored
        /// silently and duplicates are not checked.
        /// </summary>
        public void ImportTestIntoSession(Guid sessionId, Guid testId)
        {
            var session = GetSession(sessionId);
            if (session != null)
            {
                session.TestIds.Add(testId);
            }
        }
    }
}
