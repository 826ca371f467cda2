namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Keywords that the commands look for among the parsed arguments. Each carries the number
    /// of the keyword enum that the parser takes it from, so it compares with the parsed value.
    /// </summary>
    public enum keywordType
    {
        A = targetPosType.A,
        B = targetPosType.B,
        C = targetPosType.C,
        R = targetPosType.R,
        X = targetPosType.X,
        Y = targetPosType.Y,
        Z = targetPosType.Z,
        IJK = targetPosType.IJK,
        ER = otherKeyType.ER,
        Q = otherKeyType.Q,
        TOOL = otherKeyType.Tool,
        // Qualify reads "Sphere.Diameter(...)", so its keyword is the sphere feature.
        Qualify = featureType.Sphere,
        // Property names, as SetProp marks them.
        Properties = otherKeyType.KeywordAt,
    }
}
