namespace AlleVia.StdParts.QuickDBLoader
{
	/// <summary>
	/// Exit codes of the load form (language, catalogue, norms) and of the argument checks.
	/// </summary>
	internal enum ID_QDBLOADER_CLASS_START_ERROR_DETAILS
	{
		NEW_DB_CREATED = 1,
		LANGUAGE_PARSE = -1,
		LANGUAGE_VALUE = -2,
		CATALOGUE_VALUE = -3,
		NORM_VALUE = -4,
		REQUIRED_ARGS_MISSING = -5,
		APPLICATION_ERROR = -6,
		GENERIC_ERROR = -7
	}

	/// <summary>
	/// The catalogue argument; each picks its scatalog ids from Constants.
	/// </summary>
	internal enum CATALOGUES
	{
		ALL,
		MACHINERY,
		PIPING
	}
}
