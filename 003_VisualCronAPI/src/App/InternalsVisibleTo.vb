' The library's tests reach its Friend helpers (StringCodec, UniqueNameGenerator); the service
' frames its messages with the same serializer and GZip codec (MessageSerializer, StringCodec).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VisualCronAPI.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VisualCronService")>
