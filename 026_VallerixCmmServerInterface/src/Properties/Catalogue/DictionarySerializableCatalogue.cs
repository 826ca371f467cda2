/*
 * Keeps a string-keyed dictionary whose removals also remove the object with the same key that
 * Kbase.Base.Find returns, when there is one.
 */
using System.Collections.Generic;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue
{
    public class DictionarySerializableCatalogue<TValue> : DictionarySerializable<string, TValue>
    {
        public override void Clear()
        {
            foreach (string k in Keys)
            {
                IKbase o = Kbase.Base.Find(k, (string)null);
                if (o != null)
                {
                    o.Remove();
                }
            }
            // The keys are walked before base.Clear runs, because they are gone afterwards.
            base.Clear();
        }
        public override bool Remove(string key)
        {
            bool r = base.Remove(key);
            // The lookup runs only when the key was present, so removing an unknown key touches
            // nothing.
            if (r)
            {
                IKbase o = Kbase.Base.Find(key, (string)null);
                if (o != null)
                {
                    o.Remove();
                }
            }
            return r;
        }
    }
}
