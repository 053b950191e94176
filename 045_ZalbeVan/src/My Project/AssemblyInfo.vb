' The library editor forms are Friend; their test drives them directly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ZalbeVan.Tests")>
