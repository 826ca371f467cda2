namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    using System.Collections.Generic;

    /// <summary>
    /// References Service.
    /// </summary>
    public class ReferencesService
    {
        private readonly Dictionary<string, object> m_references;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferencesService"/> class.
        /// </summary>
        public ReferencesService()
        {
            this.m_references = new Dictionary<string, object>();
        }

        /// <summary>
        /// Adds the or update reference.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="value">The value.</param>
        public void AddOrUpdateReference(string key, object value)
        {
            // Writing an existing key replaces its value; references are never removed.
            if (this.m_references.ContainsKey(key))
            {
                this.m_references[key] = value;
            }
            else
            {
                this.m_references.Add(key, value);
            }
        }

        /// <summary>
        /// Fetches the reference.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <exception cref="TamhiniException">Unable to find the reference: " + key</exception>
        /// <returns>Matching reference.</returns>
        public object FetchReference(string key)
        {
            if (this.m_references.ContainsKey(key))
            {
                return this.m_references[key];
            }

            // A missing key is an error rather than a null result.
            throw new TamhiniException("Unable to find the reference: " + key);
        }
    }
}
