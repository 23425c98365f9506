Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Controls
End Namespace
