using System;
using System.ComponentModel;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Combo box with enums or bool in text values (LRSed), whose values can be assigned from attributes, such as EnumVisibleAttribute
   /// </summary>
   [ToolboxItem(true)]
   [Description("Combo box filled with enum or bool values. Values can be filtered by attrubute. Text representation is LRSed.")]
   public class ComboBoxEnumC : ComboC
   {
      /// <summary>
      /// LRS
      /// </summary>
      ILRS _lrs;

      private Type _enumType;
      /// <summary>
      /// Value
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public object Value
      {
         get
         {
            // Null means nothing is selected; the item Name holds the value's ToString text,
            // parsed back here.
            if (this.SelectedItem == null) return null;
            if (_enumType == typeof(bool))
               return bool.Parse(((ComboBoxItem)this.SelectedItem).Name);
            // This throws if no type was bound, since _enumType is then null.
            return Enum.Parse(_enumType, ((ComboBoxItem)this.SelectedItem).Name);
         }
         set
         {
            // Items are matched by Name against value.ToString(); with no match the selection
            // stays as it was. A null value throws.
            foreach (ComboBoxItem item in this.Items)
            {
               if (item.Name == value.ToString())
                  this.SelectedItem = item;
            }
         }
      }
      /// <summary>
      /// Constructor
      /// </summary>
      public ComboBoxEnumC()
         : this((ILRS)null)
      {
      }
      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="Lrs">LRS with translations</param>
      public ComboBoxEnumC(ILRS Lrs)
         : base()
      {
         // The designer keeps a null LRS; at run time a null argument falls back to the shared LRS
         // instance.
         if (!DesignMode && Lrs == null) Lrs = Singleton<LRS>.Instance;
         this._lrs = Lrs;
         this.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      }

      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="EnumType">Enum, or bool type</param>
      /// <param name="Lrs">LRS with translations</param>
      /// <param name="Namespace">Namespace for translations (default is ENUMS)</param>
      public ComboBoxEnumC(Type EnumType, ILRS Lrs = null, string Namespace = "ENUMS")
         : base()
      {
         // Translations are read during BindToEnum, so the LRS has to be set before that call.
         if (!DesignMode && Lrs == null) Lrs = Singleton<LRS>.Instance;
         this._lrs = Lrs;
         this.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.BindToEnum(EnumType, Namespace);
      }
      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="EnumType">Enum only</param>
      /// <param name="Att">Attribute type</param>
      /// <param name="AttField">Custom bool field in attribute, to be tested, if to add the enum record to combo box</param>
      public ComboBoxEnumC(Type EnumType, Type Att, string AttField)
         : base()
      {
         // No LRS can be passed here; at run time the shared instance is always used.
         if (!DesignMode) this._lrs = Singleton<LRS>.Instance;
         this.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.BindToEnum(EnumType, Att, AttField);
      }
      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public override void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<ComboBoxEnumC>().Visit(this);
      }

      #region Methods
      /// <summary>
      /// Binds the combo to the enum
      /// </summary>
      /// <param name="EnumType">Type of enum</param>
      /// <param name="Namespace">Namespace for LRS</param>
      public void BindToEnum(Type EnumType, string Namespace = "ENUMS")
      {
         // Items are appended, not replaced, so binding twice lists the values twice.
         if (EnumType.IsEnum)
         {
            this._enumType = EnumType;
            foreach (var item in Enum.GetValues(EnumType))
               this.Items.Add(new ComboBoxItem(item.ToString(), _lrs.GetEnum(Namespace, EnumType, item)));
         }
         else if (EnumType == typeof(bool))
         {
            this._enumType = EnumType;
            // Bool texts always come from the "ENUMS" namespace, whatever Namespace was passed.
            this.Items.Add(new ComboBoxItem(true.ToString(), _lrs["ENUMS", "bool.True", "True"]));
            this.Items.Add(new ComboBoxItem(false.ToString(), _lrs["ENUMS", "bool.False", "False"]));
         }
         else
            throw new InvalidCastException("Given type is not enum nor bool.");
      }
      /// <summary>
      /// Binds the combo to the enum and attribute
      /// </summary>
      /// <param name="EnumType">Type of enum</param>
      /// <param name="Att">Type of attribute</param>
      /// <param name="AttField">Field in attribute determining the inclussion in items list</param>
      public void BindToEnum(Type EnumType, Type Att, string AttField)
      {
         // GetField finds only public fields, and a missing field gives null, which throws once a
         // member carries the attribute.
         System.Reflection.FieldInfo field = Att.GetField(AttField);
         if (EnumType.IsEnum)
         {
            this._enumType = EnumType;
            foreach (var item in Enum.GetValues(EnumType))
            {
               string name = item.ToString();
               object[] atts = EnumType.GetMember(name)[0].GetCustomAttributes(Att, false);
               // Members without the attribute are always left out, and only the first instance of
               // the attribute is tested.
               if (atts.Length == 0) continue;
               if ((bool)field.GetValue(atts[0]))
                  this.Items.Add(new ComboBoxItem(name, _lrs.GetEnum("ENUMS", EnumType, item)));
            }
         }
         else
            throw new InvalidCastException("Given type is not enum.");
      }
      #endregion
   }
}
