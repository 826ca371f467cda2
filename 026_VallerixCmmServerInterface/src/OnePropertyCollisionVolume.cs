/*
 * Represents a tool collision volume as a count plus an array of Box values. ToString writes each
 * box as an "OBB" entry of fifteen numbers inside a "Tool.CollisionVolume(...)" wrapper.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    public class OnePropertyCollisionVolume : OneProperty
    {
        /// <summary>
        /// Kept separately from the array length. ToString loops up to this count, so it must not
        /// exceed boxes.Length, and boxes must be non-null when the count is above 0.
        /// </summary>
        private int numberBoxes;
        private Box[] boxes;

        public OnePropertyCollisionVolume(List<String> inName)
            : base(inName)
        {
        }

        public OnePropertyCollisionVolume(List<String> inName, int inNumberBoxes, Box[] inBoxes)
            : this(inName)
        {
            numberBoxes = inNumberBoxes;
            boxes = inBoxes;
        }
        
        ~OnePropertyCollisionVolume()
        {
            boxes = null;
        }

        public void setNumberBoxes(int inNumberBoxes) { numberBoxes = inNumberBoxes; }
        public void setBoxes(Box[] inBoxes) { boxes = inBoxes; }

        public int getNumberBoxes() { return numberBoxes; }
        public Box[] getBoxes() { return boxes; }

        /// <summary>
        /// With a count of 0, the output is "Tool.CollisionVolume()". Boxes are separated by ", ",
        /// and each box's fifteen values are joined by bare commas, in the order Cx through Kz,
        /// with six decimals in invariant culture.
        /// </summary>
        public override String ToString()
        {
            String s = String.Format(CultureInfo.InvariantCulture, "Tool.CollisionVolume(");

            for (int i = 0; i < numberBoxes; i++)
            {
                if (i > 0)
                {
                    s += ", ";
                }
                Box box = boxes[i];
                s += String.Format(CultureInfo.InvariantCulture, "OBB,{0:f6},{1:f6},{2:f6},{3:f6},{4:f6},{5:f6},{6:f6},{7:f6},{8:f6},{9:f6},{10:f6},{11:f6},{12:f6},{13:f6},{14:f6}", 
                               box.Cx, box.Cy, box.Cz, box.Ex, box.Ey, box.Ez,
                               box.Ix, box.Iy, box.Iz, box.Jx, box.Jy, box.Jz, box.Kx, box.Ky, box.Kz);
            }
            s += ")";

            return s;
        }       
    }
}
