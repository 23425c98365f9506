using System;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// Class of a property. Characteristics lie below STANDARD; file properties have their ids
	/// offset by their class (STANDARD 300 + FILE_ID, CAD 350 + CAD_ID, CUSTOM from 400); classes
	/// from ObjectCommon on (the file properties and the internal ones) are common to every
	/// category. Grids look their styles up by the member names.
	/// </summary>
	public enum PROP_CLASS
	{
		PROP_NONE = 0,
		SMAP = 100,
		SMAPINT = 101,
		SMAPVAR = 102,
		VARIABLE = 103,
		PROP_PARM = 104,
		PC_INTEGER = 105,
		PC_DOUBLE = 106,
		TEXT = 107,
		COMBO = 108,
		DATE = 109,
		PROP_MEMO = 110,
		PROP_LARGE_TEXT = 111,
		PROP_MEMO_SINGLE_LINE = 112,
		PROP_CLASS_HEX = 113,
		PROP_CLASS_AUTOINT = 114,
		PROP_CLASS_AUTODIST = 115,
		SMAP_DOCUMENT_TIME = 124,
		PROP_SAP = 116,
		PROP_DEF = 117,
		PROP_ULIMIT = 118,
		PROP_MLIMIT = 119,
		SMAP_limit = 120,
		SMAP_Ref = 121,
		SMAP_sel = 122,
		SMAP_table = 123,
		PROP_DESCR = 150,
		PROP_PATH = 151,
		PROP_INTEGERVAL = 152,
		BC = 200,
		PIPING = 250,
		PROP_FLTVAL = 290,
		PROP_DATETIMEVAL = 291,
		PROP_ENUMVAL = 292,
		PROP_LANG = 293,
		PROP_LINK_STRING = 294,
		ObjectCommon = 299,
		STANDARD = 300,
		CAD = 350,
		CUSTOM = 400,
		VIRTUAL = 450,
		PROJECT = 500,
		PROCESS = 550,
		PROP_C = 700,
		TAB_C = 701,
		GRID_C = 702,
		SMAP_PROP_CLASS_ATTRIBUTE = 710,
		SMAP_PROP_CLASS_PUBLIC_PROPERTY = 711,
		SMAP_PROP_CLASS_VIRTUAL_PROPERTY = 712,
		SMAP_PROP_CLASS_TEMP_PUBLIC = 713,
		PROPERTY = 720,
		CONST_VALUE = 721,
		GROUP_DECLARATION = 722,
		PROP_NAME = 741,
		PROP_FILE_NAME = 742,
		PC_SMAP_GENERAL = 1001,
		PC_SMAP_TIMESTAMP = 1002,
		PC_MANAG_SMAP = 1003,
		PC_TAG = 1004
	}

	[Flags]
	public enum PROP_FLAG
	{
		ALT = 1,
		INV = 2
	}

	/// <summary>Unit classes; -1, 0, LENTEXT and UC_USER hold text values (SQLFactory).</summary>
	public enum UNIT_CLASS
	{
		UC_UNDEFINED = -1,
		uccNone = 0,
		LENTEXT = 1,
		uccDistance = 2,
		uccAngle = 3,
		uccSurfaceArea = 4,
		uccMass = 5,
		uccOther = 6,
		COUNTER = 7,
		U_DATE = 8,
		BOOLEAN = 9,
		UNIT_CLASS_ENUM = 10,
		DocNumProcess = 11,
		UC_USER = 127
	}

	public enum UNIT
	{
		UNKNOWN_UNIT = -1,
		NONE = 0,
		STANDARD = 1,
		MM = 2,
		INCH = 3,
		INCH_GER = 4,
		RADIAN = 5,
		DEGREE = 6,
		DEGREE_GER = 7,
		PIECE = 8,
		USER_UNIT = 9
	}

	/// <summary>The value is the index into the norm names of General.NormToString.</summary>
	public enum NORM_ID
	{
		EMPTY = 0,
		ANSI, DIN, JIS, UNI, GB, GOST, BS, CSN, ISO, EN, NF, IS, OENORM, SN, PN, STN, UNE, MSZ, CSA, KS, CNS, AS
	}

	public enum CATALOG_ID
	{
		Main = 0,
		PIPING = 9
	}

	/// <summary>CAD (project information) properties; ids 1..4 follow the old file ids.</summary>
	public enum CAD_ID
	{
		CID_NONE = 0,
		MATERIAL = 1,
		CID_DOCNUM_CAD = 2,
		CID_DES_REVIS = 3,
		CID_PROJECT = 4,
		CID_PART_NUM1 = 5,
		CID_NAME1 = 6,
		CID_DESC_1 = 7,
		CID_DESC_2 = 8,
		CID_DESC_3 = 9,
		CID_STATUS = 10,
		CID_VENDORPART_NUM = 11,
		CID_STOCK_NUM = 12,
		CID_MANUFACTURER = 13,
		CID_DESIGNER = 14,
		FILENAME = 15,
		CAD_ID_DESCRIPTION = 16,
		CAD_ID_QTY = 17,
		CAD_ID_OCC_DES1 = 18,
		CAD_ID_REFERENCED_FILE = 19,
		CAD_ID_IdNumber = 20,
		CAD_ID_ObjectUID = 21,
		siCADCertifiedModelingName = 22,
		siCADBillOfMaterialsDescription = 23,
		siCADSummaryInformationComments = 24,
		stdUgItemID1 = 25,
		stdUgItemID2 = 26,
		stdUgItemID3 = 27,
		CAD_ID_RevisionNumber = 28
	}

	/// <summary>CAD systems; 0..5 index CadServer's CAD names.</summary>
	public enum CAD_TYPE
	{
		UCCT_EMPTY = 0,
		UCCT_SOLIDEDGE = 1,
		UCCT_SOLIDWORKS = 4,
		CAD_INVENTOR = 5,
		AUTOCAD = 6,
		CAD_TYPE_NX = 7,
		CAD_PSPICE = 8,
		SPI_PLANCADX = 9,
		CADCENTER = 10,
		ASY = 11,
		BENT = 12,
		FEATURE = 13
	}

	/// <summary>File (summary information) properties; ids 1..8 follow the old file ids.</summary>
	public enum FILE_ID
	{
		AUTHOR = 1,
		siFileSummKeywords = 3,
		siFileSummSubject = 4,
		siFileSummTitle = 5,
		COMPANY = 7,
		siFileSummArchitectName = 8,
		siFileSummCreatorName = 9,
		siFileSummProducer = 10,
		siFileName = 11
	}

	public enum GUID_TYPE
	{
		CATEGORY = 0,
		CHARACTERISTIC = 1,
		PART = 2,
		DOCUMENT = 3,
		PROPERTY = 4
	}

	/// <summary>Value types, numbered as the OLE variant types.</summary>
	public enum VAR_TYPE
	{
		VT_I4 = 3,
		VT_R4 = 4,
		VT_DATE = 7,
		VT_BSTR = 8,
		BOOLEAN = 11
	}

	public enum STREAM_TYPE
	{
		NONE = 0,
		SINGLE_STREAM = 1,
		MULTI = 2,
		STREAM_TYPE_COMPANION = 3
	}

	public enum MULTI_VAL_CLASS
	{
		MULTIVAL_FORCE_OFF = 0,
		MULTIVAL_COMBO = 2,
		MULTIVAL_DATE = 3,
		DOUBLESTR = 4
	}

	public enum VAL_FORMAT
	{
		GENERAL = 0,
		STRING = 1,
		VF_DECIMAL = 2,
		VF_SUFFIXED = 3,
		VAL_FORMAT_BOOL = 4,
		EXPRESION_TEXT = 5
	}
}
