using System;

namespace Vallerix.Math
{
    /// <summary>
    /// 3x3 matrix; Vrc is row r, column c.
    /// </summary>
    [Serializable]
    public struct Matrix3x3
    {
        public double V00, V01, V02;
        public double V10, V11, V12;
        public double V20, V21, V22;
    }
}
