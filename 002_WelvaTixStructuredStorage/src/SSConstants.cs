/*
 * Property identifiers are grouped by property set into five static classes, each mapping a
 * property name to its integer key. The same number recurs across classes, so an id only
 * identifies a property together with the set it belongs to.
 */
namespace WelvaTix.StructuredStorage
{
    /// <summary>
    /// The same number names different properties in different classes: 2 is Title here but
    /// Category in DocumentSummaryInfoIds, so a lookup must pair each id with its set.
    /// </summary>
    public static class SummaryInfoIds
    {
        /// <summary>
        /// These are mutable static fields rather than const, so they cannot serve as switch case
        /// labels and are read at run time.
        /// </summary>
        public static int Title = 2;
        public static int Subject = 3;
        public static int Author = 4;
        public static int Keywords = 5;
        public static int Comments = 6;
        public static int Template = 7;
        public static int LastAuthor = 8;
        public static int RevNumber = 9;
        public static int EditTime = 10;
        public static int LastPrinted = 11;
        public static int Created = 12;
        public static int LastSaved = 13;
        public static int PageCount = 14;
        public static int WordCount = 15;
        public static int CharCount = 16;
        public static int Thumbnail = 17;
        public static int AppName = 18;
        public static int Security = 19;
    }

    public static class DocumentSummaryInfoIds
    {
        public static int Category = 2;
        public static int PresFormat = 3;
        public static int ByteCount = 4;
        public static int LineCount = 5;
        public static int ParCount = 6;
        public static int SlideCount = 7;
        public static int NoteCount = 8;
        public static int HiddenCount = 9;
        public static int MMClipCount = 10;
        public static int Scale = 11;
        public static int HeadingPair = 12;
        public static int DocParts = 13;
        public static int Manager = 14;
        public static int Company = 15;
        public static int LinksDirty = 16;
    }

    public static class ExtendedSummaryInfoIds
    {
        /// <summary>
        /// Unlike SummaryInfoIds and DocumentSummaryInfoIds, these ids are not contiguous (2, then
        /// 6 to 9, then 14), so they cannot be looped over as a range.
        /// </summary>
        public static int NameOfSavingApplication = 2;
        public static int DocumentID = 6;
        public static int Status = 7;
        public static int Username = 8;
        public static int CreationLocale = 9;
        public static int Hardware = 14; 
    }

    public static class ProjectInfoIds
    {
        public static int DocumentNumber = 2;
        public static int Revision = 3;
        public static int ProjectName = 4;
    }

    public static class MechanicalModelingIds
    {
        public static int Material = 3;
    }
}
