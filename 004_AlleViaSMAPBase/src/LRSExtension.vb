' Adapts an ILRS resource store to the ILRSx interface by forwarding lookups, enum translations,
' saving and the language setting to the instance passed to the constructor. Recipe merging and
' language-symbol conversion bypass that instance and use the shared Recipe.DefaultRecipe and
' LocalLRS members instead. The wrapped instance is the only state held here. The Language setter
' adds change detection and raises LanguageChanged, so a language changed directly on the base
' raises no event here.
Imports AlleVia.SMAP.Base.LocalLRS
Imports AlleVia.Common.LangResImpl
Public Class LRSExtension
    Implements AlleVia.Common.UserInterfaces.Controls.ILRSx

    ''' <summary>
    ''' Assigned only in the constructor and used by every forwarding member; a Nothing base is not
    ''' rejected, so those members would then throw NullReferenceException when called.
    ''' </summary>
    Private _lrs As AlleVia.Common.ILRS

    Public Sub New(ByVal Base As AlleVia.Common.ILRS)
        _lrs = Base
        ' Reset has an empty body, so this call currently has no effect; any logic added to Reset
        ' runs after _lrs is assigned.
        Call Reset()
    End Sub

    Public Sub Reset() Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Reset
    End Sub

    Public Sub AddRecipe(ByVal R As Recipe) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.AddRecipe
        ' Merges into the shared default recipe rather than into _lrs, so the addition is visible
        ' to every user of Recipe.DefaultRecipe, not just this wrapper.
        Recipe.DefaultRecipe.MergeWith(R)
    End Sub

    Public Sub AddRecipe(ByVal R As String) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.AddRecipe
        ' Parses the string with Recipe.Load, then merges the result through the Recipe overload.
        AddRecipe(Recipe.Load(R))
    End Sub

    Public Function LangToSymbol(ByVal lng As Common.Language) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.LangToSymbol
        ' Symbol conversion, in both directions, uses LocalLRS shared helpers, not the wrapped
        ' instance.
        Return LocalLRS.LangToSymbol(lng)
    End Function

    Public Function LangFromSymbol(ByVal lngsym As String) As AlleVia.Common.Language Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.LangFromSymbol
        Return LocalLRS.LangFromSymbol(lngsym)
    End Function

    Public Overridable Function GetEnum(ByVal [NameSpace] As String, ByVal EnumType As System.Type, ByVal EnumValue As Object) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetEnum
        Return _lrs.GetEnum([NameSpace], EnumType, EnumValue)
    End Function

    Public Overridable Property SAVEMODE As Boolean Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.SAVEMODE
        Get
            Return _lrs.SAVEMODE
        End Get
        Set(ByVal Value As Boolean)
            _lrs.SAVEMODE = Value
        End Set
    End Property

    Public Overridable Sub Save() Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Save
        ' Equivalent to calling Save(True) on the base.
        _lrs.Save(True)
    End Sub

    Public Overridable Sub Save(ByVal DebugOnly As Boolean) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Save
        _lrs.Save(DebugOnly)
    End Sub

    Public ReadOnly Property Item(ByVal [Namespace] As String, ByVal Key As String, ByVal [Default] As String) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Item
        Get
            Return _lrs([Namespace], Key, [Default])
        End Get
    End Property

    Public Sub AddProvider(ByVal p As AlleVia.Common.LangResImpl.ILRSProvider, ByVal r As Recipe) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.AddProvider
        _lrs.AddProvider(p, r)
    End Sub

    Function GetEnum(Of E)(ByVal value As E) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetEnum
        Return _lrs.GetEnum(Of E)(value)
    End Function

    Function GetEnum(Of E)(ByVal ns As String, ByVal value As E) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetEnum
        Return _lrs.GetEnum(Of E)(ns, value)
    End Function

    Function GetEnumTranslations(Of TEnum)(ByVal ns As String, ByVal value As TEnum) As System.Collections.Generic.IDictionary(Of Common.Language, String) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetEnumTranslations
        Return _lrs.GetEnumTranslations(Of TEnum)(ns, value)
    End Function

    Function GetStrUncoded(ns As String, id As String, ByVal [property] As String, ByVal defaultValue As String, ByVal lng As Common.Language) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetStrUncoded
        ' The key is the id and property joined by a dot, so id "btnOk" with property "Text" is
        ' looked up as "btnOk.Text" in namespace ns for the given language.
        Return _lrs(ns, id & "." & [property], defaultValue, lng)
    End Function

    Function [GetTranslations](ns As String, ByVal key As String, defaultValue As String) As System.Collections.Generic.IDictionary(Of Common.Language, String) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetTranslations
        Return _lrs.GetTranslations(ns, key, defaultValue)
    End Function

    Function GetTranslations(ByVal key As String) As System.Collections.Generic.IDictionary(Of Common.Language, String) Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.GetTranslations
        Return _lrs.GetTranslations(key)
    End Function

    Public Property Language As Common.Language Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Language
        Get
            Return _lrs.Language
        End Get
        Set(value As Common.Language)
            ' The old value must be compared before assignment overwrites it; setting the current
            ' language again raises no event.
            Dim b As Boolean = _lrs.Language <> value
            _lrs.Language = value
            ' Raised after the base has been updated, so handlers reading Language see the new
            ' value.
            If b Then OnLanguageChanged(EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property Item(ns As String, key As String, defaultValue As String, lang As Common.Language) As String Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Item
        Get
            Return _lrs(ns, key, defaultValue, lang)
        End Get
    End Property

    Public ReadOnly Property Item(key As String, defaultValue As String, lang As Common.Language) As String _
        Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Item
        Get
            Return _lrs(key, defaultValue, lang)
        End Get
    End Property

    Public ReadOnly Property Item(ns As String, key As String, [property] As String, defaultValue As String) As String _
        Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Item
        Get
            Return _lrs(ns, key, [property], defaultValue)
        End Get
    End Property

    Public ReadOnly Property Item(key As String, defaultValue As String) As String _
        Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.Item
        Get
            Return _lrs(key, defaultValue)
        End Get
    End Property

    Public Event LanguageChanged As EventHandler Implements AlleVia.Common.UserInterfaces.Controls.ILRSx.LanguageChanged

    ''' <summary>
    ''' Protected Friend lets subclasses and code in this assembly raise LanguageChanged; when no
    ''' handlers are attached, RaiseEvent does nothing.
    ''' </summary>
    Protected Friend Sub OnLanguageChanged(ByVal E As EventArgs)
        RaiseEvent LanguageChanged(Me, E)
    End Sub
End Class
