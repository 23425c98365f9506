using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
	/// <summary>
	/// One managed property: a name, a pending state, and a value or suffix used only by some of
	/// those states.
	/// </summary>
	public class SmapManagProperty
	{
		public enum SMAPManagPropStates
		{
			KeepValue, // uchovej existujici hodnotu
			SetValue, // nastav explicitni hodnotu
			Delete,
			SetByTemplate, // kopie sablony
			SetByNew, // nastavi se podle nove ulozeneho jmena
			SetByExtension,
			Increase, // Revision + nebo Version +
			ChangeValue,
			SetByTemplateFullPath
		}

		/// <summary>
		///     Identifikátor, unikátní jméno
		/// </summary>
		private readonly string sName;

		/// <summary>
		///     U stavu SetValue nebo ChangeValue definuje hodnotu vkladane managed Property, jinak ignorovano.
		/// </summary>
		private string sValue;

		/// <summary>
		///     U stavu SetByTemplate definuje suffix sablony (_tp, _cr atd.), jinak ignorovano.
		/// </summary>
		private string sSuffix;

		/// <summary>
		///     Původní hodnota, kterou převezme <see cref="SetValueByOldOne" />.
		/// </summary>
		private string sOldValue;

		/// <summary>
		///     Výchozí stav je KeepValue
		/// </summary>
		private SMAPManagPropStates eState;

		/// <summary>
		///     Vrací jméno SMAP managed property
		/// </summary>
		public string Name => SName;

		/// <summary>
		///     Vrací hodnotu SMAP managed property, podle nastaveni jejího stavu(<see cref="SmapManagProperty.State" />)
		/// </summary>
		public string Value => sValue;

		/// <summary>
		///     Vrací aktuální stav SMAP managed property
		/// </summary>
		public SMAPManagPropStates State => eState;

		/// <summary>
		///     U stavu SetByTemplate vrací sufix souboru (napr. "_tp"), jinak empty
		/// </summary>
		public string Suffix => sSuffix;

		/// <summary>
		///     Nastaví původní hodnotu, kterou použije <c>SetValueByOldOne()</c>.
		/// </summary>
		public string OldValue
		{
			// Write-only. The value is read only when SetValueByOldOne copies it into Value.
			set => sOldValue = value;
		}

		public string SName => sName;

		/// <summary>
		/// A new property starts with an empty value and the KeepValue state.
		/// </summary>
		internal SmapManagProperty(string Name)
		{
			sName = Name;
			sValue = "";
			eState = SMAPManagPropStates.KeepValue;
		}

		/// <summary>
		///     Nastaví stav na <c>KeepValue</c>, aktuální hodnota smap property se ponechá.
		/// </summary>
		public void KeepValue() => eState = SMAPManagPropStates.KeepValue;

		/// <summary>
		///     Nastaví interní EXPLICITNÍ hodnotu do sValue a nastaví stav na <c>SetValue</c>.
		/// </summary>
		public void SetValue(string Value)
		{
			sValue = Value;
			eState = SMAPManagPropStates.SetValue;
		}

		/// <summary>
		///     Nastaví interní EXPLICITNÍ hodnotu do sValue a nastaví stav na <c>ChangeValue</c>.
		/// </summary>
		public void ChangeValue(string Value)
		{
			sValue = Value;
			eState = SMAPManagPropStates.ChangeValue;
		}

		/// <summary>
		///     Nastaví stav na <c>Delete</c> s tím, že se ignoruje správnost nastavení hodnoty dané managed Property.
		/// </summary>
		public void Delete() => eState = SMAPManagPropStates.Delete;

		/// <summary>
		///     Nastaví stav na <c>SetByTemplate</c>a převezme sufix podle požadovaného souboru.
		/// </summary>
		public void SetByTemplateFileName(TemplateSuffixes eSuffix)
		{
			// The state is set before the suffix. Any suffix not listed here resets the suffix to
			// empty and does not keep an earlier one.
			eState = SMAPManagPropStates.SetByTemplate;
			switch (eSuffix)
			{
				case TemplateSuffixes.Template:
					{
						sSuffix = "_tp";
						break;
					}

				case TemplateSuffixes.Create:
					{
						sSuffix = "_cr";
						break;
					}

				case TemplateSuffixes.Import:
					{
						sSuffix = "_im";
						break;
					}

				case TemplateSuffixes.PlaceAndPlausibility:
					{
						sSuffix = "_in";
						break;
					}

				case TemplateSuffixes.SaveAs:
					{
						sSuffix = "_sa";
						break;
					}

				default:
					{
						sSuffix = string.Empty;
						break;
					}
			}
		}

		/// <summary>
		///     Nastaví stav na <c>SetByNew</c> s tím, že hodnota smap managed property je dána novým uložným názvem.
		/// </summary>
		public void SetByNewFileName() => eState = SMAPManagPropStates.SetByNew;

		/// <summary>
		///     Nastaví stav na <c>SetByExtension</c> s tím, že hodnota smap managed property se nastaví podle typu uloženého souboru.
		/// </summary>
		public void SetByExtension() => eState = SMAPManagPropStates.SetByExtension;

		/// <summary>
		///     Nastaví stav na <c>Increase</c> s tím, že hodnota smap managed property se navýší o 1 (u Revision a Version).
		/// </summary>
		public void IncreaseValue() => eState = SMAPManagPropStates.Increase;

		/// <summary>
		///     Nastaví stav hodnoty na <c>SetValue</c> s tím, že hodnota smap managed property je dána původní explicitní hodnotou <see cref="OldValue" />
		/// </summary>
		public void SetValueByOldOne()
		{
			// If OldValue was never set, the value becomes null instead of empty.
			sValue = sOldValue;
			eState = SMAPManagPropStates.SetValue;
		}

		/// <summary>
		///     Nastaví stav na <c>SetByTemplateFullPath</c> s tím, že hodnota smap managed property je dána uložným názvem template souboru.
		/// </summary>
		public void SetByTemplateFullPath() => eState = SMAPManagPropStates.SetByTemplateFullPath;
	}
}
