namespace AlleVia.SMAP.Document
{
    /// <summary>Generating mode of GenerateOptions.</summary>
    public enum GEN_MODE
    {
        STD
    }

    /// <summary>The workflow function a set of managed properties is prepared for.</summary>
    public enum FunctionTypes
    {
        None,
        NewDoc,
        AddDoc,
        CopyDoc,
        ImportDoc,
        SaveAs,
        InvalidateDoc,
        PlaceAndCopyDoc,
        PlausibilityCheck,
        ReregisterDoc,
        RevisionDoc,
        VersionDoc,
        SyncRevision,
        CheckOut,
        SubmitART,
        SubmitVIS,
        Freeze,
        Approve,
        Reject,
        VIEWERS
    }

    /// <summary>The template kind whose file suffix (_tp, _cr, _im, _in, _sa) ParentDoc takes.</summary>
    public enum TemplateSuffixes
    {
        None,
        Template,
        Create,
        Import,
        PlaceAndPlausibility,
        SaveAs
    }

    /// <summary>Virtual properties, as offsets from Cache.StdProperties.VirtualStartPos (4, 5, 6: the file times LoadVirtualProps stores).</summary>
    public enum VIRTUAL_ID
    {
        CREATION = 4,
        MODIFICATION = 5,
        CHECKIN = 6
    }
}

namespace AlleVia.SMAP.ISMAP3D
{
    /// <summary>What a document is generated for (SmapManagProperties.GeneratorPurpose).</summary>
    public enum Gen_Purpose
    {
        Unknown,
        NewDoc,
        CopyDoc,
        ImportDoc,
        SaveAs,
        InvalidateDoc,
        PlaceAndCopyDoc,
        PlausibilityCheck,
        ReregisterDoc,
        RevisionDoc,
        VersionDoc
    }
}

namespace AlleVia.SMAP.GUIDS
{
    /// <summary>Process properties, numbered as DataGuide's ProcessGUIDs; the name's first three letters give way to "prp" for its text.</summary>
    public enum PROCESS_ID
    {
        PIDNone,
        PID1,
        PID2,
        PID3,
        PID4,
        PID5,
        PID6
    }
}

namespace AlleVia.dDebug
{
    /// <summary>The classes DebugDisplay counts; no caller names one yet.</summary>
    public enum ClassType
    {
    }
}
