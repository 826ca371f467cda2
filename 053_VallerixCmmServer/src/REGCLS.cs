/*
 * COM class-registration flags; SINGLEUSE is zero, meaning no bits set.
 */
using System;

namespace Vallerix.Cmm.Server
{
	[Flags]
	internal enum REGCLS : uint
	{
		SINGLEUSE = 0 ,
		MULTIPLEUSE = 1,
		MULTI_SEPARATE = 2,
		SUSPENDED = 4,
		SURROGATE = 8
	}
}
