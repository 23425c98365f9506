using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {
        public static HighlightSets GetDocumentHighLightSets(dynamic oDoc)
        {
            try
            {
                // A non-document object makes the cast throw, so callers get null instead of an
                // exception.
                return ((SolidEdgeDocument)oDoc).HighlightSets;
            }
            catch (System.Exception)
            {
                return null;
            }
        }
        //Функция предназначена для получения свойства проверки на наличие экземпляров в составе текущего файла
        public static System.Object GetDocumentOccurrences(dynamic oDoc)
        {
            try
            { 

                // An occurrence is resolved to its own document and retried. Any other object is
                // asked for Occurrences through late binding, and anything without that member
                // ends in null.
                if (oDoc is AssemblyDocument)
                    return ((AssemblyDocument)oDoc).Occurrences;
                else if (oDoc is Occurrence)
                    return GetDocumentOccurrences(((Occurrence)oDoc).OccurrenceDocument);
                else
                    return oDoc.Occurrences;

            }
            catch
            {
                return null;
            }
        }
        //Функция предназначена для получения количества экземпляров в текущем файле
        public static int GetDocumentOccurrencesCount(dynamic oDoc)
        {
            // Returns 0 for objects that are neither an assembly nor an occurrence, and for any
            // failure, so 0 does not tell an empty assembly from an error.
            int iCount = 0;
            try
            {
                if (oDoc is AssemblyDocument)
                    iCount = (((AssemblyDocument)oDoc).Occurrences).Count;
                else if (oDoc is Occurrence)
                    iCount = Unicad.SEObjectFunctions.GetDocumentOccurrencesCount(oDoc.OccurrenceDocument);
            }
            catch
            {
            }
            return iCount;
        }
        //Функция предназначена для получения экземпляра по заданному индексу
        public static dynamic GetDocumentOccurrencesItem(dynamic oDoc, int Index)
        {
            try
            {
                // Index is passed to Item unchanged. An index out of range, or any other failure,
                // returns null.
                if (oDoc is AssemblyDocument)
                    return ((AssemblyDocument)oDoc).Occurrences.Item(Index);
                else if (oDoc is Occurrence)
                    return SEObjectFunctions.GetDocumentOccurrencesItem(oDoc.OccurrenceDocument, Index);
                else
                    return null;

            }
            catch
            {
                return null;
            }
        }
        //Функция предназначена для получения переменных связанных с документом в текущей сборке
        public static Variables GetDocumentVariables(dynamic oDoc)
        {
            try
            {
                // An occurrence is first resolved to the document it places, so its variables come
                // from that file.
                if (oDoc is Occurrence)
                    return (Variables)((SolidEdgeDocument)((Occurrence)oDoc).OccurrenceDocument).Variables;
                else
                    return (Variables)((SolidEdgeDocument)oDoc).Variables;
            }
            catch
            {
                return null;
            }
        }
        // Функция предназначена для получения переменной по имени
        public static System.Object GetVariable(Variables oVars, string sName)
        {
            try
            {
                // An unknown name or any failure of Translate returns null rather than throwing.
                return oVars.Translate(sName);
            }
            catch
            {
                return null;
            }
        }
        //Функция предназначена для получения свойства объекта
        public static System.Object GetObjectDocument(dynamic oObject)
        {
            try
            {
                // Anything that is not an occurrence is returned unchanged, so documents pass
                // straight through.
                if (oObject is Occurrence)
                    return ((Occurrence)oObject).OccurrenceDocument;
                else
                    return oObject;
            }
            catch
            {
                return null;
            }
        }
        //Функция предназначена для получения свойства объекта
        public static System.Object GetObjectTopLevelDocument(dynamic oObject)
        {
            try
            {
                // Non-occurrences are returned as they are, so a document counts as its own top
                // level.
                if (oObject is Occurrence)
                    return ((Occurrence)oObject).TopLevelDocument;
                else
                    return oObject;
            }
            catch
            {
                return null;
            }
        }
        //Функция предназначена для получения свойства объекта
        public static int GetObjectCount(dynamic oObject)
        {
            try
            {
                // The member is resolved at run time by the binder. Objects without it,
                // or with a value that cannot be converted, give 0.
                return System.Convert.ToInt32(oObject.Count);
            }
            catch
            {
                return 0;
            }
        }
        //Функция предназначена для получения свойства объекта
        public static dynamic GetObjectItem(dynamic oObject, int index)
        {
            try
            {
                // Works on any collection exposing Item. Failures return null.
                return oObject.Item(index);
            }
            catch
            {
                return null;
            }
        }
        //Функция предназначена для получения свойства объекта
        public static double GetTubeLength(dynamic oTube)
        {
            try
            {
                double GrossLength = 0;

                oTube.BendTable(ref GrossLength);

                return GrossLength;
            }
            catch (System.Exception)
            {
                // Any failure reports a length of 0.
                return 0;
            }


        }
    }
}
