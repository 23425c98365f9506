/*
 * Keeps CatNode values in a DictionaryBase under upper-cased string keys, so the indexer, Add,
 * Contains and Remove treat "abc" and "ABC" as the same entry; Keys returns the upper-cased forms,
 * and a null key throws NullReferenceException at ToUpper.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls
{
    public class CatHT : DictionaryBase
    {
        public CatNode this[string key]
        {
            get { return (CatNode)Dictionary[key.ToUpper()]; }
            set { Dictionary[key.ToUpper()] = value; }
        }
        public ICollection Keys { get { return Dictionary.Keys; } }
        public ICollection Values { get { return Dictionary.Values; } }
        public void Add(string key, CatNode value)
        {
            Dictionary.Add(key.ToUpper(), value);
        }
        public bool Contains(string key)
        {
            return Dictionary.Contains(key.ToUpper());
        }
        public void Remove(string key)
        {
            Dictionary.Remove(key.ToUpper());
        }
    }
}
