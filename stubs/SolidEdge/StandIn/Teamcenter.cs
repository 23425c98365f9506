// Stand-in for Solid Edge's Teamcenter object (Application.SolidEdgeTCE, Framework SolidEdgeTCE), which 008's
// Teamcenter file manager reaches. The stand-in is never connected to a Teamcenter server: it reports
// Teamcenter mode off, refuses to switch it on, and every server call fails.
using System;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class TeamcenterObject : SolidEdgeTCE
    {
        private static Exception NotConnected() { return new COMException("Solid Edge is not connected to a Teamcenter server."); }

        public void GetTeamCenterMode(out bool Mode) { Mode = false; }
        /// <summary>
        /// Passing false is accepted and does nothing here; only true throws.
        /// </summary>
        public void SetTeamCenterMode(bool Mode) { if (Mode) throw NotConnected(); }
        public void ValidateLogin(string User, string Password, string Group, string Role, string Url) { throw NotConnected(); }
        public void GetTeamcenterVersion(ref string Version, ref string FullVersion) { throw NotConnected(); }
        public void GetPDMCachePath(out string CachePath) { throw NotConnected(); }
        public void GetDocumentUID(string FileName, out string ItemID, out string RevID) { throw NotConnected(); }
        public int IsTeamCenterFileCheckedOut(string FileName) { throw NotConnected(); }
        public void AssignItemID(string ItemType, ref string ItemID, ref string RevID) { throw NotConnected(); }
        public void AssignItemIDAndRevUsingPatterns(string ItemType, string ItemIDPattern, string RevIDPattern, ref string ItemID, ref string RevID) { throw NotConnected(); }
        public void GetItemIDAndRevisionPatterns(string ItemType, ref object ItemIDPatterns, ref object RevIDPatterns) { throw NotConnected(); }
        public void GetItemTypesInfo(ref string ItemTypes, ref string DisplayNames) { throw NotConnected(); }
        public void GetMFKAttributesForGivenItemType(string ItemType, ref object Attributes) { throw NotConnected(); }
        public void ValidateKeyProperties(ref object Properties, string RevID, string ItemType, ref object Result) { throw NotConnected(); }
        public void MapMFKAttributtesToFileProperties(string FileName, ref Array Attributes, ref object FileProperties) { throw NotConnected(); }
        public void GetStorageNameForProperties(string FileName, ref object Names) { throw NotConnected(); }
        public void GetSEECOrTCPreferenceValues(ref object Values) { throw NotConnected(); }
        public void PutItemTypeAsCustomProp(string FileName, string ItemType) { throw NotConnected(); }
        public void CheckInDocumentsToTeamCenterServer(ref Array Files, bool OnlyUpload) { throw NotConnected(); }
        public void CheckOutDocumentsFromTeamCenterServer(string ItemID, string RevID, bool OnlyDownload, object Files = null, DocumentDownloadLevel Level = default(DocumentDownloadLevel)) { throw NotConnected(); }
        public void CheckOutDocumentsFromTeamCenterServerUsingKeyProperties(ref object Attributes, string ItemType, string RevID, bool OnlyDownload) { throw NotConnected(); }
        public void DeleteFilesFromCache(ref Array Files) { throw NotConnected(); }
        public void GetErrorMessages(ref object Messages, ref object Status, ref object All) { throw NotConnected(); }
        public void DoesTeamCenterFileExists(string ItemID, string RevID, ref bool Exists) { throw NotConnected(); }
        public void DoesTeamCenterFileExistsUsingKeyProperties(string ItemType, ref object Attributes, string RevID, ref bool Exists) { throw NotConnected(); }
    }
}
