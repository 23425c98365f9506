Imports AlleVia.Common.Streams

''' <summary>
''' Members are implicitly public; every implementer must supply both functions with these exact
''' signatures.
''' </summary>
Public Interface I_SQLFactory
    Function GetfirstValue(ByVal id_prop As Integer, ByVal val As Double, ByVal oper As Comparation) As Double
    Function ClauseToStr(ByVal ID As Integer, ByVal q As FilterClause) As String

End Interface
