/*
 * Reads, computes and stores physical properties (volume, area, mass, centres, inertia data) of
 * Solid Edge documents. The public overrides pick a target, either the active document or the
 * document that owns a selection-set item, and pass it to private helpers. The getter helper
 * prefers user-defined properties when the document has them; otherwise it asks the indexed model
 * for computed values. The helpers here swallow exceptions from document calls, so a failure
 * leaves the ref outputs holding whatever the caller passed in. A process killer, a localized
 * unauthorized-access message and a unit-code mapper complete the class part.
 */
using AlleVia.Base;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.Windows.Forms;
namespace AlleVia.SMAP.Base.Cad
{
	public partial class SolidEdge : BaseCad
	{
		/// <summary>
		/// Fills the ref outputs for one model of oDoc. If the owning document cannot be resolved,
		/// it returns without touching any output.
		/// </summary>
		private void locGetPhProps(object oDoc, int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref Array aCenterOfGravity, ref Array aCenterOfVolume, ref Array aGlobalMomentsofInertia, Array aPrincipalMomentsofInertia, ref Array aPrincipalAxes, ref Array aRadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			dynamic document = null;
			try
			{
				// oDoc may be a document or an object inside one, so the owning document is looked
				// up. An exception here leaves document null.
				document = Unicad.SEObjectFunctions.GetObjectDocument(oDoc);
			}
			catch (Exception)
			{
			}
			if (document != null)
			{
				// User-defined values override computed ones. On this path Density, Accuracy,
				// Status and RelativeAccuracyAchieved keep their incoming values.
				if (locHasUserDefinedPhProps(oDoc))
				{
					locGetUserPhProps(oDoc, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration);
					return;
				}
				try
				{
					// Weldment models use a signature with no density or accuracy outputs, so
					// those two keep the caller's values for weldments.
					if (document is WeldmentDocument)
					{
						((WeldmentDocument)document).WeldmentModels.Item(IndexModel).GetPhysicalProperties(ref Status, ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, ref aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, ref RelativeAccuracyAchieved);
					}
					else
					{
						// Dispatch is dynamic, so this works for any document type exposing
						// Models.Item(...).GetPhysicalProperties with this signature.
						document.Models.Item(IndexModel).GetPhysicalProperties(out Status, out Density, out Accuracy, out Volume, out Area, out Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, ref aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration, out RelativeAccuracyAchieved);
					}
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Copies the user-defined property set of the document that owns oDoc into the outputs. If
		/// resolution or the call fails, the outputs stay unchanged.
		/// </summary>
		private void locGetUserPhProps(object oDoc, ref double Volume, ref double Area, ref double Mass, ref Array aCenterOfGravity, ref Array aCenterOfVolume, ref Array aGlobalMomentsofInertia, Array aPrincipalMomentsofInertia, ref Array aPrincipalAxes, ref Array aRadiiOfGyration)
		{
			dynamic document = null;
			try
			{
				document = Unicad.SEObjectFunctions.GetObjectDocument(oDoc);
			}
			catch (Exception)
			{
			}
			if (document != null)
			{
				try
				{
					document.GetUserPhysicalProperties(out Volume, out Area, out Mass, out aCenterOfGravity, out aCenterOfVolume, out aGlobalMomentsofInertia, out aPrincipalMomentsofInertia, out aPrincipalAxes, out aRadiiOfGyration);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Unlike the getters, this calls PutUserPhysicalProperties directly on oDoc without
		/// resolving an owning document. A null oDoc does nothing.
		/// </summary>
		private void locPutUserPhProps(object oDoc, double Volume, double Area, double Mass, Array aCenterOfGravity, Array aCenterOfVolume, Array aGlobalMomentsofInertia, Array aPrincipalMomentsofInertia, Array aPrincipalAxes, Array aRadiiOfGyration)
		{
			if (oDoc != null)
			{
				dynamic obj = oDoc;
				try
				{
					obj.PutUserPhysicalProperties(ref Volume, ref Area, ref Mass, ref aCenterOfGravity, ref aCenterOfVolume, ref aGlobalMomentsofInertia, ref aPrincipalMomentsofInertia, ref aPrincipalAxes, ref aRadiiOfGyration);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Computes properties for a model of the active document. The trailing 0.0 is the
		/// bead-density argument that ActDocComputePhPropsW sets.
		/// </summary>
		public override void ActDocComputePhProps(int IndexModel, double Density, double Accuracy, ref double Volume, ref double Area, ref double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsofInertia, Array PrincipalMomentsofInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			locComputePhProps(oUnicad.ActiveDocument, IndexModel, Density, Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, ref PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status, 0.0);
		}

		/// <summary>
		/// Resolves the selection-set item at SelSetINdex in the active document to its document
		/// before computing. If the cast, lookup or resolution throws, nothing is computed.
		/// </summary>
		public override void SelectSetComputePHProps(int SelSetINdex, int IndexModel, double Density, double Accuracy, double Volume, double Area, double Mass, Array CenterOfGravity, Array CenterOfVolume, Array GlobalMomentsofInertia, Array PrincipalMomentsofInertia, Array PrincipalAxes, Array RadiiOfGyration, double RelativeAccuracyAchieved, int status)
		{
			object document = null;
			try
			{
				document = Unicad.SEObjectFunctions.GetObjectDocument(((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Item(SelSetINdex));
			}
			catch (Exception)
			{
			}
			if (document != null)
			{
				locComputePhProps(document, IndexModel, Density, Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, ref PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref status, 0.0);
			}
		}

		/// <summary>
		/// Same as ActDocComputePhProps, but forwards BeadDensity instead of 0.0 and indexes a
		/// weldment model.
		/// </summary>
		public override void ActDocComputePhPropsW(int IndexWeldmentModel, double Density, double Accuracy, double BeadDensity, ref double Volume, ref double Area, ref double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsofInertia, ref Array PrincipalMomentsofInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			locComputePhProps(oUnicad.ActiveDocument, IndexWeldmentModel, Density, Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, ref PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status, BeadDensity);
		}

		/// <summary>
		/// Reads properties for the document owning a selection-set item. A failed lookup leaves
		/// every output at its input value.
		/// </summary>
		public override void SelectSetDocGetPhProps(int SelSetINdex, int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsofInertia, Array PrincipalMomentsofInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			object document = null;
			try
			{
				document = Unicad.SEObjectFunctions.GetObjectDocument(((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oUnicad.ActiveDocument).SelectSet.Item(SelSetINdex));
			}
			catch (Exception)
			{
			}
			if (document != null)
			{
				locGetPhProps(document, IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
			}
		}

		/// <summary>
		/// Full property read for the active document, through the same user-defined-first path as
		/// the selection-set version.
		/// </summary>
		public override void ActDocGetPhProps(int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsofInertia, Array PrincipalMomentsofInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			locGetPhProps(oUnicad.ActiveDocument, IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
		}

		/// <summary>
		/// Short form returning only volume, area and mass. IndexModel defaults to 1, the first
		/// model.
		/// </summary>
		public override void ActDocGetPhProps(ref double Volume, ref double Area, ref double Mass, int IndexModel = 1)
		{
			locGetPhProps(oUnicad.ActiveDocument, ref Volume, ref Area, ref Mass, IndexModel);
		}

		/// <summary>
		/// Writes a user-defined property set onto the active document object itself.
		/// </summary>
		public override void ActDocPutUserPhProps(double Volume, double Area, double Mass, Array CenterOfGravity, Array CenterOfVolume, Array GlobalMomentsofInertia, Array PrincipalMomentsofInertia, Array PrincipalAxes, Array RadiiOfGyration)
		{
			locPutUserPhProps(oUnicad.ActiveDocument, Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsofInertia, PrincipalMomentsofInertia, PrincipalAxes, RadiiOfGyration);
		}

		/// <summary>
		/// Terminates every running process named DesMgr.
		/// </summary>
		private void KillIcnt()
		{
			try
			{
				Process[] processesByName = Process.GetProcessesByName("DesMgr");
				// An empty result skips the loop. Any exception, such as a process that already
				// exited or access being denied, ends the loop silently and leaves the remaining
				// processes running.
				if (processesByName != null && processesByName.Length != 0)
				{
					for (int i = 0; i <= checked(processesByName.Length - 1); i = checked(i + 1))
					{
						processesByName[i].Kill();
					}
				}
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Builds the message as: localized access text, a space, the file name, CRLF, then the
		/// localized contact text. It is shown in an exclamation box titled with the localized
		/// error string.
		/// </summary>
		private void ErrorUnauth(string file)
		{
			string text = LocalLRS.GetStr("strUnauthorizedAccess");
			text = text + " " + file + "\r\n";
			text += LocalLRS.GetStr("strUnauthContact");
			MsgBox.Create().Show(text, MessageBoxIcon.Exclamation, LocalLRS.GetStr("strError"));
		}

		/// <summary>
		/// Maps a ConversionUnits value to an integer code by its numeric value. For example, value
		/// 5 returns 56 and value 0 returns 13.
		/// </summary>
		private int CUnitEnum(ConversionUnits eUnit)
		{
			switch ((int)eUnit)
			{
			case 1:
				return 2;
			case 0:
				return 13;
			case 2:
				return 16;
			case 3:
				return 1;
			case 4:
				return 3;
			case 5:
				return 56;
			// Any unlisted value falls back to 1, the same code returned for value 3.
			default:
				return 1;
			}
		}
	}
}
