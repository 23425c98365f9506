namespace AlleVia.Common
{
	/// <summary>
	/// How a component's texts are localized (LangRes.SetLRSable and the LRSable properties of the controls).
	/// The designers spell the options many ways; the spellings that leave a text alone share the value No,
	/// every other option localizes it.
	/// </summary>
	public enum LRSOption
	{
		Default, Yes, True, On, Enabled, Normal, Localizable, Localized, LRSable,
		Controls, Form, Both, All, AllContext, Lrs_All, Text, Lrs_Text, loText, LRSSetText, SET_LRS_text, _ControlText,
		LRSSetToolTip, LRSSetEnabled, loChildren, LRSRecurse, LRSNotRecurse, Recursive, Deep, Include, Inherit, Parent, Control,
		Properties, FullNameResString, NameOnly, LRSoDefault, Dynamic, Static, locked, Hard, editable, Auto, AutoSet,
		AutoSize, Size, SizeOnly, FontName, Position, ContentAlignment, R, Other, Custom, ClassLabel, ClassColorInfo,
		LRSableInacReadOnly, LocalizingAndMultiLineWithScrollBars, Don_t_Store, Cosmetic, After, Translable,
		StringsAsFunctionKey, Persistent, Pastable, DataSource,
		No = -1, False = No, Off = No, Disabled = No, None = No, _None = No, Lrs_None = No, loNone = No, NO_LRS = No,
		Unlrsable = No, NotLRSable = No, Skip = No, LRSoIgnore = No, Exclude = No
	}
}
