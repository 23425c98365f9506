' Adds a Clone overload that takes PROP_CLASS values, alongside ICloneable.Clone.
Imports AlleVia.Common.Streams

Public Interface I_FilterCloneable
    Inherits ICloneable

    Overloads Function Clone(ByVal types() As PROP_CLASS) As Object
End Interface
