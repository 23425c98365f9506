using System;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP
{
    partial class Catalogue
    {
        partial void Setup() => Template(Settings.StandardFolder = Folder);

        /// <summary>The category Fasteners\Pins with a Length characteristic, from a part file of its own.</summary>
        public Category Pins()
        {
            string std = PartFile("pin c.par");
            Info(@"Fasteners\Pins", "Length", "8").Write(std);
            return Synchronized(std);
        }

        /// <summary>The category Fasteners\Pins of two parts of one part file, whose files are not generated yet.</summary>
        public Category TwoPins()
        {
            Language l = Settings.DefaultLanguage;
            string mother = PartFile("pins.par");
            SMAPInfo si = Info(STREAM_TYPE.MULTI, @"Fasteners\Pins");
            for (int i = 0; i < 2; i++)
            {
                si.ms.LD(l, i).strPartName = si.ms.LD(l, i).strPartFileName = "pin " + i;
                si.ms.SD(i).nPriority = 1;
            }
            si.Write(mother);
            return Synchronized(mother);
        }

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
