/*
 * Reads and writes common properties of Solid Edge COM objects through late binding, so one helper
 * serves any object that exposes a property of that name. Most helpers catch every exception and
 * return a fallback ("", 0, false or null) instead of throwing. SetObjectName, GetFeatureProfile
 * and GetModel have no catch, so their failures reach the caller.
 */
using System;

namespace AlleVia.SMAP.Base.Unicad;
public partial class SEObjectFunctions
{
	public static string GetObjectName(object? oSEObject)
	{
		try
		{
			dynamic obj = oSEObject;
			return obj.Name;
		}
		catch (Exception ex)
		{
		}
		return "";
	}

	/// <summary>
	/// Unlike the guarded helpers, a null object or a missing Name property throws here.
	/// </summary>
	public static void SetObjectName(object? oSEObject, string sName)
	{
		dynamic obj = oSEObject;
		obj.Name = sName;
	}

	public static int GetStatusOfDimension(object? oSEObject)
	{
		try
		{
			dynamic obj = oSEObject;
			return obj.StatusOfDimension;
		}
		catch (Exception ex)
		{
		}
		return 0;
	}

	public static int GetObjectStatus(object? oSEObject)
	{
		try
		{
			dynamic obj = oSEObject;
			return obj.Status;
		}
		catch (Exception ex)
		{
		}
		return 0;
	}

	public static string GetObjectDisplayName(object? oSEObject)
	{
		try
		{
			dynamic obj = oSEObject;
			return obj.DisplayName;
		}
		catch (Exception ex)
		{
		}
		return "";
	}

	public static bool GetObjectDirty(object? oSEObject)
	{
		try
		{
			dynamic obj = oSEObject;
			return obj.Dirty;
		}
		catch (Exception ex)
		{
		}
		return false;
	}

	public static void SetObjectDirty(object? oSEObject, bool Value)
	{
		try
		{
			dynamic obj = oSEObject;
			obj.Dirty = Value;
		}
		catch (Exception ex)
		{
		}
	}

	public static object? GetObjectParent(object oSEObject)
	{
		try
		{
			dynamic obj = oSEObject;
			dynamic parent = obj.Parent;
			// For a 3D sketch, the parent's grandparent is returned rather than the sketch.
			if (parent is global::SolidEdge.Part.Interop.Sketch3D)
			{
				return parent.Parent.Parent;
			}
			return obj.Parent;
		}
		catch (Exception ex)
		{
		}
		return null;
	}

	public static string GetObjectFullName(object oSEObject)
	{
		try
		{
			// Occurrences report their path through OccurrenceFileName rather than FullName or
			// FileName.
			if (oSEObject is global::SolidEdge.Assembly.Interop.Occurrence)
			{
				global::SolidEdge.Assembly.Interop.Occurrence occurrence = (global::SolidEdge.Assembly.Interop.Occurrence)oSEObject;
				return occurrence.OccurrenceFileName;
			}
			dynamic obj = oSEObject;
			int objectType = GetObjectType(obj);
			switch (objectType)
			{
			// Objects whose GetObjectType code matches one of these three values are read through
			// FileName without trying FullName.
			case 1752082343:
			case 96955616:
			case -1871757644:
				return obj.FileName;
			default:
				try
				{
					return obj.FullName;
				}
				catch (Exception ex)
				{
					// If FullName fails, FileName is tried; if that also throws, the outer catch
					// returns "".
					return obj.FileName;
				}
			}
		}
		catch (Exception ex2)
		{
		}
		return "";
	}

	public static global::SolidEdge.Part.Interop.Profile GetFeatureProfile(object oFeature)
	{
		dynamic obj = oFeature;
		return obj.Profile;
	}

	public static global::SolidEdge.Part.Interop.Model GetModel(object oFeature)
	{
		dynamic obj = oFeature;
		return obj.Parent;
	}
}
