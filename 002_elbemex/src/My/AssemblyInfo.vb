' The line server's jobs behind its licence check are run by its test project.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("002_elbemex.Tests")>
