' The tests of 001 (tests/001_els4.Tests) call the program's modules, which are Friend.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("001_els4.Tests")>
