' The library's tests reach its Friend helpers (StringCodec, UniqueNameGenerator).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VisualCronAPI.Tests")>
