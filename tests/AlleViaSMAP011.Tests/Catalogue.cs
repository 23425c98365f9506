using System;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP
{
    partial class Catalogue
    {
        partial void Setup() => Template(Settings.StandardFolder = Folder);

        /// <summary>Parts data of one part of a category with one length characteristic.</summary>
        public static SMAPInfo Info(string catPath, string charName, string value)
        {
            Language l = Settings.DefaultLanguage;
            SMAPInfo si = Info(STREAM_TYPE.SINGLE_STREAM, catPath);
            si.stream.SH.dtPartDate = DateTime.Today;
            si.stream.LH(l).strCatSpec = "DIN 7";
            si.ss.LD(l).strPartName = charName + " " + value;
            si.ss.SD.nPriority = 1;
            Characteristic(si, charName, value);
            return si;
        }
    }
}
