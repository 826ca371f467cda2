/*
 * Carries the reference sphere data of a Qualify command, with the diameter and the center each
 * guarded by its own flag. CheckArguments reads comma-separated clauses of the form
 * Qualify-keyword . key ( numbers ) and sets the matching flag and values. getCommandStringT
 * writes only the parts whose flag is set. Both methods share the flags, so a flag set before
 * parsing makes the first clause of that kind fail as a duplicate.
 */
using System;
using System.Globalization;

using Vallerix.Types;

namespace Vallerix.Cmm.Server.Interface {
	//#########################################################################
	//#########################################################################
	/// <summary>
	/// QualifyCommand - is a derived class from Command.  This command
	/// carries the diameter and/or the center of the reference sphere
	/// used for the qualification.
	/// </summary>
	//#########################################################################
	//#########################################################################
	public class QualifyCommand : Command {

		/// <summary>
		/// Set by the constructor, by setHasSphereDiameter or by a parsed diameter clause. It
		/// decides whether a Sphere.Diameter part is written.
		/// </summary>
		private bool   hasSphereDiameter;
		/// <summary>
		/// Set likewise for the center. It decides whether a Sphere.Center part is written.
		/// </summary>
		private bool   hasSphereCenter;
		private double sphereDiameter;
		private double sphereCenterX;
		private double sphereCenterY;
		private double sphereCenterZ;

		public QualifyCommand(int tgNum) : 
				base(tgNum, tagIdType.CommandTag, commandNameType.Qualify) {
		}

        /// <summary>
        /// Runs the tag constructor first, then copies all six values. The two flags decide which
        /// of the values getCommandStringT writes.
        /// </summary>
        public QualifyCommand(int tgNum, 
                              bool inHasSphereDiameter, 
                              bool inHasSphereCenter,
                              double inSphereDiameter,
                              double inSphereCenterX,
                              double inSphereCenterY,
                              double inSphereCenterZ) : this(tgNum) {
		        this.hasSphereDiameter = inHasSphereDiameter;
				this.hasSphereCenter   = inHasSphereCenter;
				this.sphereDiameter    = inSphereDiameter;
				this.sphereCenterX     = inSphereCenterX;
				this.sphereCenterY     = inSphereCenterY;
				this.sphereCenterZ     = inSphereCenterZ;
		}

		~QualifyCommand() {
        }

		public void setHasSphereDiameter(bool inHasSphereDiameter) {
				this.hasSphereDiameter = inHasSphereDiameter;
		}
		public void setHasSphereCenter(bool inHasSphereCenter) {
				this.hasSphereCenter = inHasSphereCenter;
		}
		public void setSphereDiameter(double inSphereDiameter) {
				this.sphereDiameter = inSphereDiameter;
		}
		public void setSphereCenter(double inSphereCenterX,
		                            double inSphereCenterY,
                                    double inSphereCenterZ) {
				this.sphereCenterX = inSphereCenterX;
				this.sphereCenterY = inSphereCenterY;
				this.sphereCenterZ = inSphereCenterZ;
		}
        
        public bool   getHasSphereDiameter() { return this.hasSphereDiameter; }
		public bool   getHasSphereCenter()   { return this.hasSphereCenter; }
		public double getSphereDiameter()    { return this.sphereDiameter; }
		public double getSphereCenterX()     { return this.sphereCenterX; }
		public double getSphereCenterY()     { return this.sphereCenterY; }
		public double getSphereCenterZ()     { return this.sphereCenterZ; }

		/// <summary>
		/// needComma puts ", " only between written parts. With tag E1, diameter 25.4 alone gives
		/// E1 Qualify(Sphere.Diameter(25.400000)), and adding center (1, 2, 3) appends ,
		/// Sphere.Center(1.000000, 2.000000, 3.000000). With neither flag set the result is E1
		/// Qualify().
		/// </summary>
		public String getCommandStringT(String tagString) {
				bool needComma = false;
				String s = String.Format(NumberFormatInfo.InvariantInfo, 
				                         "{0} Qualify(", tagString);
				if (hasSphereDiameter) {
						if (needComma) {
								s += ", ";
								needComma = false;
						}
						s += String.Format(NumberFormatInfo.InvariantInfo, 
						                   "Sphere.Diameter({0:f6})", 
						                   sphereDiameter);
						needComma = true;
				}
				if (hasSphereCenter) {
						if (needComma) {
								s += ", ";
								needComma = false;
						}
						s += String.Format(NumberFormatInfo.InvariantInfo, 
						                   "Sphere.Center({0:f6}, {1:f6}, {2:f6})",
                                           sphereCenterX, sphereCenterY, sphereCenterZ);
						needComma = true;
				}
				return s + ")";
		}

		public override int CheckArguments(int argCount, double[] argDoubles,
		                                   Tuple<int,Type>[] argKeywords, int argSize,
										   String[] argStrings,
										   argItemType[] argTypes) {
				if (argCount <= 0) return 14;

				for (int i = 0; i < argCount; i++) {
						// Every clause needs at least six tokens from i, so a trailing comma with
						// nothing after it returns 14 here.
						if (argCount < i+6) return 14;

						// The clause must open with a Qualify keyword whose Type is featureType
						// (otherwise 71), followed by a dot (otherwise 19) and a keyword
						// (otherwise 11).
						if (argTypes[i] != argItemType.ARGKEYWORD || 
						    argKeywords[i].Item1 != (int)keywordType.Qualify || 
						    argKeywords[i].Item2 != typeof(featureType)) {
								return 71;
						}

						if (argTypes[i+1] != argItemType.ARGDOT) {
							 return 19;
						}

						if (argTypes[i+2] != argItemType.ARGKEYWORD) {
							 return 11;
						}

                        // The first keyword is already known to be Qualify. This returns 11 when
                        // the second keyword is none of Sphere_Diameter, Bore_Diameter and
                        // Sphere_Center, or when its Type is not otherKeyType.
                        if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
                                (argKeywords[i+2].Item1 != (int)otherKeyType.Sphere_Diameter && 
                                 argKeywords[i+2].Item1 != (int)otherKeyType.Bore_Diameter &&
                                 argKeywords[i+2].Item1 != (int)otherKeyType.Sphere_Center) ||
                             argKeywords[i+2].Item2 != typeof(otherKeyType)) {
                             return 11;
                        }

						// Both diameter forms take ( number ) in tokens i+3 to i+5. The center
						// takes ( number , number , number ) in tokens i+3 to i+9, which must all
						// lie inside argCount. A wrong shape returns 10.
						if (argKeywords[i+2].Item1 == (int)otherKeyType.Sphere_Diameter) {
								if (argTypes[i+3] != argItemType.ARGPARENOPN || 
								    argTypes[i+4] != argItemType.ARGDOUBLE || 
								    argTypes[i+5] != argItemType.ARGPARENCLS) {
										return 10;
								}
						}
                        if (argKeywords[i+2].Item1 == (int)otherKeyType.Bore_Diameter) {
                                if (argTypes[i+3] != argItemType.ARGPARENOPN || 
								    argTypes[i+4] != argItemType.ARGDOUBLE || 
								    argTypes[i+5] != argItemType.ARGPARENCLS) {
										return 10;
								}
						}
						if (argKeywords[i+2].Item1 == (int)otherKeyType.Sphere_Center) {
                                if ((i+9 >= argCount) ||
								    argTypes[i+3] != argItemType.ARGPARENOPN || 
								    argTypes[i+4] != argItemType.ARGDOUBLE || 
								    argTypes[i+5] != argItemType.ARGCOMMA ||
								    argTypes[i+6] != argItemType.ARGDOUBLE ||
								    argTypes[i+7] != argItemType.ARGCOMMA ||
								    argTypes[i+8] != argItemType.ARGDOUBLE ||
								    argTypes[i+9] != argItemType.ARGPARENCLS) {
										return 10;
								}
						}

						// A second diameter clause of either form returns 72, as does a second
						// center clause.
						if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
						    argKeywords[i+2].Item1 == (int)otherKeyType.Sphere_Diameter && 
						    hasSphereDiameter) {
								return 72;
						}
                        if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
						    argKeywords[i+2].Item1 == (int)otherKeyType.Bore_Diameter && 
						    hasSphereDiameter) {
								return 72;
						}
						if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
						    argKeywords[i+2].Item1 == (int)otherKeyType.Sphere_Center && 
						    hasSphereCenter) {
							return 72;
						}
						// Sphere_Diameter stores twice its value, so Sphere.Diameter(12.5) sets
						// sphereDiameter to 25.0. i then moves past the clause's six tokens.
						if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
						    argKeywords[i+2].Item1 == (int)otherKeyType.Sphere_Diameter) {
								hasSphereDiameter = true;
								this.sphereDiameter = argDoubles[i+4] * 2.0;
                                i += 6;
						}
                        else if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
						         argKeywords[i+2].Item1 == (int)otherKeyType.Bore_Diameter) {
								// Bore_Diameter stores its value unchanged and shares the diameter
								// flag with Sphere_Diameter.
								hasSphereDiameter = true;
								this.sphereDiameter = argDoubles[i+4];
                                i += 6;
						}
						else if (argKeywords[i+0].Item1 == (int)keywordType.Qualify && 
						         argKeywords[i+2].Item1 == (int)otherKeyType.Sphere_Center) {
								// The three numbers sit at i+4, i+6 and i+8, between the commas. i
								// then moves past all ten tokens.
								hasSphereCenter = true;
								this.sphereCenterX = argDoubles[i+4];
								this.sphereCenterY = argDoubles[i+6];
								this.sphereCenterZ = argDoubles[i+8];
                                i += 10;
						}
						// After a clause, i must be at the end or on a comma, which the loop's i++
						// skips. For Sphere.Diameter(12.5), Sphere.Center(1, 2, 3), with 17
						// tokens, the first clause leaves i at 6 on the comma, and the second
						// starts at 7 and leaves i at 17, equal to argCount.
						if (i != argCount && argTypes[i] != argItemType.ARGCOMMA) {
                                return 14;
						}
				}
				return 0;
		}

    } // END QualifyCommand

} // end Vallerix.Cmm.Server.Interface namespace
