' The palette's command code and its library lookups are Friend; their tests call them directly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("JalmeLia.Tests")>
