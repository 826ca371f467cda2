/*
 * Declares a contract for reading, writing, listing and locating named properties under a root,
 * with string and object overloads of GetProp and SetProp; every call returns a tResponse.
 */
using System.Collections.Generic;
using System.Reflection;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Driver
{
	public interface IProperty
	{
		tResponse GetProp(string root, string name, ref string value);
		tResponse SetProp(string root, string name, string value);
		tResponse EnumAllProp(string root, string name, List<tProperty> lprops);
		tResponse EnumProp(string root, string name, List<tProperty> lprops);
		tResponse FindProp(string root, string name, ref PropertyInfo prop, ref Property obj);
		tResponse GetProp(string root, string name, ref object value);
		tResponse SetProp(string root, string name, object value);
	}
}
