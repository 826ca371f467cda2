/*
 * Represents a tool Id property: the id text plus a flag that adds a "Found" prefix when the
 * property is written out as text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    public class OnePropertyId : OneProperty
    {
        private String idString;
        private bool isFound;

        public OnePropertyId(List<String> inName)
            : base(inName)
        {
            idString = null;
        }

        public OnePropertyId(List<String> inName, bool inIsFound, String inIdString)
            : this(inName)
        {
            isFound = inIsFound;
            idString = inIdString;
        }
        
        ~OnePropertyId()
        {
            idString = null;
        }

        public void setIsFound(bool inIsFound) { isFound = inIsFound; }
        public void setIdString(String inIdString) { idString = inIdString; }

        public bool getIsFound() { return isFound; }
        public String getIdString() { return idString; }

        /// <summary>
        /// Example: isFound true and idString "T1" give FoundTool.Id("T1"). A null idString formats
        /// as empty, giving Tool.Id(""). Quotes inside idString are not escaped.
        /// </summary>
        public override String ToString()
        {
            return String.Format(CultureInfo.InvariantCulture, "{0}Tool.Id({1}{2}{3})", isFound ? "Found" : "", '"', idString, '"');
        }       
    }
}
