/*
 * Holds fifteen double values in a Box and renders them as one comma-separated text record. Values
 * come in through the fifteen-argument constructor, which routes each one through its property
 * setter, or through the setters one at a time; the parameterless constructor leaves all of them
 * at 0.0. ToString writes the literal prefix OBB and then every value in the fixed order Cx, Cy,
 * Cz, Ex, Ey, Ez, Ix, Iy, Iz, Jx, Jy, Jz, Kx, Ky, Kz, so any reader of the record depends on that
 * order.
 */
using System;
using System.Globalization;

namespace Vallerix
{
    namespace Cmm
    {
        namespace Server
        {
            namespace Interface
            {
                public class Box
                {
                    /// <summary>
                    /// Backing fields for the fifteen public properties; each is exposed unchanged
                    /// by a getter and a setter, with no range or NaN check.
                    /// </summary>
                    private double _Cx;
                    private double _Cy;
                    private double _Cz;
                    private double _Ex;
                    private double _Ey;
                    private double _Ez;
                    private double _Ix;
                    private double _Iy;
                    private double _Iz;
                    private double _Jx;
                    private double _Jy;
                    private double _Jz;
                    private double _Kx;
                    private double _Ky;
                    private double _Kz;
                    public Box()
                    {
                    }
                    /// <summary>
                    /// Parameters map one to one, in order, onto the properties with the same
                    /// suffix; because all share one type, swapping two arguments silently swaps
                    /// the fields.
                    /// </summary>
                    public Box(double inCx, double inCy, double inCz, double inEx, double inEy, double inEz, double inIx, double inIy, double inIz, double inJx, double inJy, double inJz, double inKx, double inKy, double inKz)
                    {
                        this.Cx = inCx;
                        this.Cy = inCy;
                        this.Cz = inCz;
                        this.Ex = inEx;
                        this.Ey = inEy;
                        this.Ez = inEz;
                        this.Ix = inIx;
                        this.Iy = inIy;
                        this.Iz = inIz;
                        this.Jx = inJx;
                        this.Jy = inJy;
                        this.Jz = inJz;
                        this.Kx = inKx;
                        this.Ky = inKy;
                        this.Kz = inKz;
                    }
                    ~Box()
                    {
                    }
                    public double Cx { get  { return _Cx; } set { _Cx = value; } }
                    public double Cy { get  { return _Cy; } set { _Cy = value; }}
                    public double Cz { get  { return _Cz; } set { _Cz = value; }}
                    public double Ex { get  { return _Ex; } set { _Ex = value; }}
                    public double Ey { get  { return _Ey; } set { _Ey = value; }}
                    public double Ez { get  { return _Ez; } set { _Ez = value; }}
                    public double Ix { get  { return _Ix; } set { _Ix = value; }}
                    public double Iy { get  { return _Iy; } set { _Iy = value; }}
                    public double Iz { get  { return _Iz; } set { _Iz = value; }}
                    public double Jx { get  { return _Jx; } set { _Jx = value; }}
                    public double Jy { get  { return _Jy; } set { _Jy = value; }}
                    public double Jz { get  { return _Jz; } set { _Jz = value; }}
                    public double Kx { get  { return _Kx; } set { _Kx = value; }}
                    public double Ky { get  { return _Ky; } set { _Ky = value; }}
                    public double Kz { get  { return _Kz; } set { _Kz = value; }}
                    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "System.String.Format(System.String,System.Object[])")]
                    public override string ToString()
                    {
                        // Invariant formatting keeps the decimal separator a period under every
                        // machine culture; under a culture that uses a decimal comma, the numbers
                        // would otherwise mix with the field-separating commas.
                        var nfi = NumberFormatInfo.InvariantInfo;
                        // Each value gets exactly six decimals after rounding: a Box whose Cx is
                        // 1.5, whose Ey is -2.0000004 and whose other values are zero yields
                        // OBB,1.500000,0.000000,0.000000,0.000000,-2.000000,0.000000 and so on,
                        // for fifteen fields after the prefix.
                        string result = string.Format(nfi, "OBB,{0:f6},{1:f6},{2:f6},{3:f6},{4:f6},{5:f6},{6:f6},{7:f6},{8:f6},{9:f6},{10:f6},{11:f6},{12:f6},{13:f6},{14:f6}",
                            this.Cx, this.Cy, this.Cz, this.Ex, this.Ey, this.Ez, this.Ix, this.Iy, this.Iz, this.Jx, this.Jy, this.Jz, this.Kx, this.Ky, this.Kz);
                        return result;
                    }
                }
            }
        }
    }
}
