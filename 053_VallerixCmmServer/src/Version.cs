/*
 * Holds two string constants identifying the build, kept as text.
 */
using System;

using System.Drawing.Design;
using System.Windows.Forms;

namespace Vallerix.Cmm.Server
{
    class Version
    {
        public const String APP_SVN_REV =  "3942";
        public const String APP_BUILD_DATE_TIME = "1622185206";
    }

}
