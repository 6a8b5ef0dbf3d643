' The part's tests reach the engine's Friend modules (the data globals the host's calls set up).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("084_RaltaTra.Tests")>
